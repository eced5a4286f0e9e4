/*
 * Serializable ApplicationException raised for key problems; each of its constructors passes its
 * arguments straight to the base class.
 */
using System;
using System.Runtime.Serialization;

namespace Talmezo.Common.Licencing
{
    [Serializable]
    public class KeyException : ApplicationException
    {
        public KeyException()
            : base() { }

        public KeyException(string message)
            : base(message) { }

        public KeyException(string message, Exception innerException)
            : base(message, innerException) { }

        /// <summary>
        /// Deserialization constructor, used when the exception is rebuilt from serialized data.
        /// </summary>
        public KeyException(SerializationInfo info, StreamingContext context)
            : base(info, context) { }
    }
}
