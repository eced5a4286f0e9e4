/*
 * TextBox for product keys, forced to upper case in bold Verdana. CheckKeyForError splits the text
 * at dashes and requires exactly five groups. It then checks each group in turn, then the
 * signature, and returns the first KeyErrors value that applies.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace Talmezo.Common.Licencing.UI
{
    class ProductKeyControl : TextBox
    {
        /// <summary>
        /// Section errors are 10 plus the one-based group number, so a bad third group gives
        /// Section3Error (13).
        /// </summary>
        public enum KeyErrors
        {
            None = 0,
            NotEnoughSections = 1,
            TooManySections = 2,
            Section1Error = 11,
            Section2Error = 12,
            Section3Error = 13,
            Section4Error = 14,
            Section5Error = 15,
            SignatureError = 20
        }

        private System.ComponentModel.IContainer components;

        public ProductKeyControl()
            : base()
        {
            InitializeComponent();
            Font = new Font("Verdana", 9, FontStyle.Bold);
            CharacterCasing = CharacterCasing.Upper;
        }

        public KeyErrors CheckKeyForError()
        {
            // Trim removes only outer whitespace; spaces inside the key remain and make a group
            // fail its length check.
            string keyText = Text.ToUpper().Trim();
            string[] keySections = keyText.Split(new char[] { '-' });
            // Examples: "" splits into one empty group, giving NotEnoughSections; a trailing dash
            // adds an empty sixth group, giving TooManySections.
            int numberOfSections = keySections.Length;
            if (numberOfSections < 5)
            {
                return KeyErrors.NotEnoughSections;
            }
            if (numberOfSections > 5)
            {
                return KeyErrors.TooManySections;
            }
            if (!IsSectionValid(keySections[0]))
            {
                return KeyErrors.Section1Error;
            }
            if (!IsSectionValid(keySections[1]))
            {
                return KeyErrors.Section2Error;
            }
            if (!IsSectionValid(keySections[2]))
            {
                return KeyErrors.Section3Error;
            }
            if (!IsSectionValid(keySections[3]))
            {
                return KeyErrors.Section4Error;
            }
            if (!IsSectionValid(keySections[4]))
            {
                return KeyErrors.Section5Error;
            }
            if (!IsSignatureValid(keySections))
            {
                return KeyErrors.SignatureError;
            }
            return KeyErrors.None;
        }

        protected bool IsSectionValid(string section)
        {
            // The length test comes first, so ModuloCheckDigit only ever sees five-character
            // groups.
            if (section.Length != 5)
            {
                return false;
            }
            // Each group must pass the check-digit test over this character set, which leaves out,
            // among others, 1, 5, E, I, O and S.
            return ModuloCheckDigit.IsValid(section, "02346789ABCDFGHJKLMPQRTVWXY");
        }

        protected bool IsSignatureValid(string[] keySections)
        {
            return false;
        }

        #region Component Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
    }
}
