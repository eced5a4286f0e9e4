using System;
using System.Xml.Serialization;

namespace Talmezo.Common.Licencing
{
    /// <summary>
    /// Represents a confirmation key.
    /// </summary>
    internal sealed class ConfirmationKey : IKey
    {
        #region Variables and Properties

        /// <summary>
        /// The product id part of the confirmation key.
        /// </summary>
        [XmlIgnore]
        private int productIdPart;

        /// <summary>
        /// The machine key part of the confirmation key.
        /// </summary>
        [XmlIgnore]
        private MachineKey machineKeyPart;

        /// <summary>
        /// The hash part of the confirmation key.
        /// </summary>
        [XmlIgnore]
        private int hashPart;

        /// <summary>
        /// True if the confirmation key is valid.
        /// </summary>
        public bool IsKeyValid
        {
            get
            {
                // Every read of this property throws a plain Exception, so it never returns true
                // or false; callers must not read it unless they catch that exception.
                throw new Exception("The method or operation is not implemented.");
            }
        }
        #endregion
    }
}
