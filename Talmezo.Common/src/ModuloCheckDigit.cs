/*
 * Computes and checks a single check character for codes written in an alphabet given as a string,
 * where each character's index is its value and the string's length is the modulus N.
 * GetCheckDigit weights a bare code and returns the character to put in front of it. IsValid takes
 * that prefixed code and accepts it when the weighted total is a multiple of N. Both methods
 * double alternate characters, offset by one position, so the prepended character shifts the
 * doubling back onto the same characters of the code.
 */
namespace Talmezo.Common
{
    using System;

    public static class ModuloCheckDigit
    {
        #region - Fields -

        /// <summary>
        /// Sample alphabets for the characterValuesByPosition argument; a character's value is its
        /// position in the string, and the alphabet's length is the modulus.
        /// </summary>
        public const String Base8Characters = "01234567";

        public const String Base10Characters = "0123456789";

        public const String Base16Characters = "0123456789ABCDEF";

        public const String Base24Characters = "2346789BCDFGHJKMPQRTVWXY";

        public const String Base27Characters = "02346789ABCDFGHJKLMPQRTVWXY";

        public const String Base36Characters = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
        #endregion

        #region - Methods -

        /// <summary>
        /// Determines whether the specified code with check digit prefix is valid.
        /// </summary>
        /// <param name="codeWithCheckDigitPrefix">The code with check digit prefix.</param>
        /// <param name="characterValuesByPosition">The character values by position.</param>
        /// <returns>
        ///   <c>true</c> if the specified code with check digit prefix is valid; otherwise, <c>false</c>.
        /// </returns>
        public static bool IsValid(String codeWithCheckDigitPrefix, String characterValuesByPosition)
        {
            if (string.IsNullOrEmpty(characterValuesByPosition))
            {
                throw new ArgumentNullException("characterValuesByPosition", 
                                                "Argument 'characterValuesByPosition' cannot be null or empty.");
            }
            // A null or empty code is reported as invalid rather than throwing, while
            // GetCheckDigit treats a null code as empty.
            if (string.IsNullOrEmpty(codeWithCheckDigitPrefix))
            {
                return false;
            }
            int total = 0;
            int currentCharacterValue;
            int numberOfCharactersInCharacterString = characterValuesByPosition.Length;
            for (int i = 0; i < codeWithCheckDigitPrefix.Length; i++)
            {
                // A character absent from the alphabet gets -1 from IndexOf and enters the total
                // as -1.
                currentCharacterValue = characterValuesByPosition.IndexOf(
                                                               codeWithCheckDigitPrefix.Substring(i, 1));
                // Index 0 holds the check character, so the doubled characters sit at odd indexes
                // here and at even indexes in GetCheckDigit.
                if (i % 2 > 0)
                {
                    currentCharacterValue *= 2;
                    total += (currentCharacterValue % numberOfCharactersInCharacterString);
                    // A doubled value adds its remainder mod N, plus one when it exceeds N; in
                    // base 10 a 7 doubles to 14 and adds 4 + 1 = 5.
                    if (currentCharacterValue > numberOfCharactersInCharacterString)
                    {
                        total++;
                    }
                }
                else
                {
                    total += currentCharacterValue;
                }
            }
            // Example in base 10: "612" totals 6 + (1 doubled to 2) + 2 = 10, a multiple of 10, so
            // it is valid.
            return ((total % numberOfCharactersInCharacterString) == 0);
        }

        /// <summary>
        /// Gets the check digit.
        /// </summary>
        /// <param name="codeWithoutCheckDigitPrefix">The code without check digit prefix.</param>
        /// <param name="characterValuesByPosition">The character values by position.</param>
        public static Char GetCheckDigit(String codeWithoutCheckDigitPrefix, String characterValuesByPosition)
        {
            if (string.IsNullOrEmpty(characterValuesByPosition))
            {
                throw new ArgumentNullException("characterValuesByPosition", 
                                                "Argument 'characterValuesByPosition' cannot be null or empty.");
            }
            if (codeWithoutCheckDigitPrefix == null)
            {
                codeWithoutCheckDigitPrefix = "";
            }
            int total = 0;
            int currentCharacterValue;
            int numberOfCharactersInCharacterString = characterValuesByPosition.Length;

            for (int i = 0; i < codeWithoutCheckDigitPrefix.Length; i++)
            {
                currentCharacterValue = characterValuesByPosition.IndexOf(
                                                               codeWithoutCheckDigitPrefix.Substring(i, 1));
                if (i % 2 == 0)
                {
                    currentCharacterValue *= 2;
                    total += (currentCharacterValue % numberOfCharactersInCharacterString);
                    if (currentCharacterValue > numberOfCharactersInCharacterString)
                    {
                        total++;
                    }
                }
                else
                {
                    total += currentCharacterValue;
                }
            }
            // The check character is the value that lifts the total to the next multiple of N; the
            // outer modulo turns a remainder of 0 into index 0 instead of N. For "12" in base 10
            // the total is 2 + 2 = 4, giving index 6 and the prefixed code "612".
            return characterValuesByPosition.Substring((numberOfCharactersInCharacterString - 
                                                      (total % numberOfCharactersInCharacterString)) % numberOfCharactersInCharacterString, 1).ToCharArray()[0];
        }
        #endregion
    }
}
