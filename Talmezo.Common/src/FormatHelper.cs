namespace Talmezo.Common
{
    using System;
    using System.Text;

    /// <summary>
    /// Provides helper methods to convert various object types 
    /// </summary>
    public sealed class FormatHelper
    {
        #region - Constructor -
        /// <summary>
        /// Initializes a new instance of the <see cref="FormatHelper"/> class. Cannot be inherited.
        /// </summary>
        private FormatHelper()
        {

        }
        #endregion

        #region - Methods -

        /// <summary>
        /// Converts a byte array to a string listing each byte value.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <returns>The byte values separated by commas and enclosed in braces.</returns>
        public static string ToDetailedString(Byte[] array)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append("{");
            for (int i = 0; i < array.Length; i++)
            {
                // The separator goes before every element except the first, so {1, 2, 3} has no
                // trailing comma and an empty array gives "{}".
                if (i > 0) 
                {
                    builder.Append(", ");
                }
                builder.Append(array[i]);
            }
            builder.Append("}");
            // A null array fails at array.Length before anything is returned.
            return builder.ToString();
        } 
        #endregion
    }
}
