/*
 * Tests the licencing code: RSA round trips and prime generation, signed-string keys that verify
 * only against their own data, the nag screen shown on a failed check, product-key section errors,
 * and the activation wizard. WhenShown lets a test act on a modal form that the code under test
 * opens later. Its timer must be started on the thread that then enters the modal loop, because it
 * ticks only while that loop pumps messages. Parallel runs are turned off because the tests search
 * Application.OpenForms.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Talmezo.Common.Licencing.UI;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Talmezo.Common.Licencing.Tests
{
    public class LicencingTests
    {
        /// <summary>
        /// The characters a generated key must consist of. It is also the check-digit alphabet for
        /// product-key sections.
        /// </summary>
        private const string Alphabet = "02346789ABCDFGHJKLMPQRTVWXY";

        /// <summary>
        /// Runs the action on the first open form of type T once the modal loop shows it.
        /// </summary>
        internal static void WhenShown<T>(Action<T> action) where T : Form
        {
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
            timer.Interval = 50;
            timer.Tick += (s, e) =>
            {
                T form = Application.OpenForms.OfType<T>().FirstOrDefault();
                if (form != null && form.Visible)
                {
                    // The timer is stopped before the action runs, so the action runs only once
                    // even if it opens further loops.
                    timer.Stop();
                    action(form);
                }
            };
            timer.Start();
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // Searches all descendants and takes the first match. A missing name throws
            // IndexOutOfRangeException.
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void RsaKeyPairTurnsDataBackInBothDirections()
        {
            RSAArbitraryKeyLength rsa = new RSAArbitraryKeyLength(64, null, null, null);
            rsa.GenerateKeyPair();
            byte[] data = { 0x12, 0x34, 0x56, 0x78 };

            // Decrypting with the opposite key restores the data in both directions.
            Assert.Equal(data, rsa.DecryptUsingPublicKey(rsa.EncryptUsingPrivateKey(data)));
            Assert.Equal(data, rsa.DecryptUsingPrivateKey(rsa.EncryptUsingPublicKey(data)));
            Assert.NotEqual(data, rsa.EncryptUsingPrivateKey(data));

            // With no private exponent, encrypting with the private key throws
            // ArgumentNullException. With no prime product, public-key encryption throws it too.
            RSAArbitraryKeyLength publicOnly = new RSAArbitraryKeyLength(64, rsa.PublicExponent.GetBytes(), null, rsa.PrimeProduct.GetBytes());
            Assert.Throws<ArgumentNullException>(() => publicOnly.EncryptUsingPrivateKey(data));
            RSAArbitraryKeyLength noProduct = new RSAArbitraryKeyLength(64, rsa.PublicExponent.GetBytes(), rsa.PrivateExponent.GetBytes(), null);
            Assert.Throws<ArgumentNullException>(() => noProduct.EncryptUsingPublicKey(data));

            // The key's primes come from GetPseudoPrime, which gives a prime of the asked bit length.
            byte[] prime = BigInteger.GetPseudoPrime(16, 10, new Random(7)).GetBytes();
            // Rebuilds the prime from its two big-endian bytes; for example, 0x80 and 0x01 give
            // 32769.
            int value = prime[0] << 8 | prime[1];
            // GetBytes drops leading zero bytes, so two bytes together with the top-bit check
            // below confirm exactly 16 bits.
            Assert.Equal(2, prime.Length);
            Assert.True(value >= 1 << 15);
            // Trial division up to the square root proves the value really is prime.
            for (int divisor = 2; divisor * divisor <= value; divisor++)
            {
                Assert.NotEqual(0, value % divisor);
            }
        }

        private static SignedStringLicenceManager NewManager(RSAArbitraryKeyLength rsa, string dataToSign, string key)
        {
            SignedStringLicenceManager manager = new SignedStringLicenceManager();
            // With UI disallowed, a failing check shows no nag screen, so these tests never block.
            manager.IsUIAllowed = false;
            manager.SecurityKeySizeInBits = rsa.KeyLengthInBits;
            manager.PublicExponent = rsa.PublicExponent.GetBytes();
            manager.PublicPrimeProduct = rsa.PrimeProduct.GetBytes();
            manager.DataToSign = dataToSign;
            manager.LicenceKey = key;
            return manager;
        }

        [Fact]
        public void SignedStringKeyVerifiesOnlyForItsOwnData()
        {
            // The key pair is made here and kept nowhere.
            RSAArbitraryKeyLength rsa = new RSAArbitraryKeyLength(256, null, null, null);
            rsa.GenerateKeyPair();
            string key = NewManager(rsa, "Talmezo/Test/Customer1", null).GenerateLicenceKey(rsa.PrivateExponent.GetBytes());
            // Every character of a generated key comes from Alphabet.
            Assert.True(key.All(c => Alphabet.IndexOf(c) >= 0));

            SignedStringLicenceManager valid = NewManager(rsa, "Talmezo/Test/Customer1", key);
            Assert.True(valid.IsActivated);
            Assert.Equal(LicenceLevels.Full, valid.LicenceLevel);

            SignedStringLicenceManager other = NewManager(rsa, "Talmezo/Test/Customer2", key);
            Assert.False(other.IsActivated);
            Assert.Equal(LicenceLevels.None, other.LicenceLevel);
            // The licence counts as checked even when verification failed.
            Assert.True(other.IsLicencingChecked);

            // Empty, null and "ABC1" keys throw KeyException from CheckLicencing instead of simply
            // leaving the licence unactivated.
            Assert.Throws<KeyException>(() => NewManager(rsa, "x", "").CheckLicencing());
            Assert.Throws<KeyException>(() => NewManager(rsa, "x", null).CheckLicencing());
            Assert.Throws<KeyException>(() => NewManager(rsa, "x", "ABC1").CheckLicencing());
        }

        [Fact]
        public void FailingCheckShowsTheNagScreenWithACountDown()
        {
            RSAArbitraryKeyLength rsa = new RSAArbitraryKeyLength(256, null, null, null);
            rsa.GenerateKeyPair();
            // The key uses only Alphabet characters but is no signature for this data, so with UI
            // allowed the failed check shows the nag screen.
            SignedStringLicenceManager manager = NewManager(rsa, "Talmezo/Test/Customer1", "2346789ABCD");
            manager.IsUIAllowed = true;
            manager.ProductName = "Test Product";
            manager.MoreInfoUrl = "http://example.invalid/licence";

            string message = null, link = null, countingText = null, doneText = null;
            bool countingEnabled = true;
            // Registered before CheckLicencing so that the timer ticks inside the nag screen's
            // modal loop.
            WhenShown<SimpleLicenceWarning>(form =>
            {
                message = Find<Label>(form, "messageLabel").Text;
                link = Find<LinkLabel>(form, "moreInfoLinkLabel").Text;
                Button button = Find<Button>(form, "continueButton");
                countingEnabled = button.Enabled;
                countingText = button.Text;
                // Polls every 100 ms until the count-down enables Continue, then records its text
                // and clicks it, which ends the modal loop.
                System.Windows.Forms.Timer wait = new System.Windows.Forms.Timer();
                wait.Interval = 100;
                wait.Tick += (s, e) =>
                {
                    if (button.Enabled)
                    {
                        wait.Stop();
                        doneText = button.Text;
                        button.PerformClick();
                    }
                };
                wait.Start();
            });
            manager.CheckLicencing();

            Assert.Contains("Test Product", message);
            Assert.Contains("Talmezo/Test/Customer1", message);
            Assert.Equal("http://example.invalid/licence", link);
            Assert.False(countingEnabled);
            // While counting down, the button text is "Continue" followed by a single digit in
            // brackets.
            Assert.Matches(@"^Continue \(\d\)$", countingText);
            Assert.Equal("Continue", doneText);
            Assert.False(manager.IsActivated);
            Assert.Equal(LicenceLevels.None, manager.LicenceLevel);
        }

        private static string Section(string four)
        {
            // Prepends the check digit of the four characters, giving a five-character section.
            return ModuloCheckDigit.GetCheckDigit(four, Alphabet) + four;
        }

        [Fact]
        public void ProductKeyControlFindsTheFirstError()
        {
            ProductKeyControl control = new ProductKeyControl();
            string good = Section("BG9V");
            string[] sections = { good, Section("3RTJ"), Section("XBY7"), Section("HL23"), Section("Q68G") };

            control.Text = string.Join("-", sections.Take(4));
            Assert.Equal(ProductKeyControl.KeyErrors.NotEnoughSections, control.CheckKeyForError());
            control.Text = string.Join("-", sections) + "-" + good;
            Assert.Equal(ProductKeyControl.KeyErrors.TooManySections, control.CheckKeyForError());
            // The third section gets an extra "2", so it is the first section in error.
            control.Text = string.Join("-", sections.Take(2)) + "-" + good + "2-" + string.Join("-", sections.Skip(3));
            Assert.Equal(ProductKeyControl.KeyErrors.Section3Error, control.CheckKeyForError());
            // Swaps the first character, the check digit, for a different Alphabet character, so
            // only the fifth section fails its check.
            string badDigit = (good[0] == '2' ? '3' : '2') + good.Substring(1);
            control.Text = string.Join("-", sections.Take(4)) + "-" + badDigit;
            Assert.Equal(ProductKeyControl.KeyErrors.Section5Error, control.CheckKeyForError());
            // Lower case and surrounding spaces cause no section error. The key gets as far as the
            // signature check, which these made-up sections fail.
            control.Text = " " + string.Join("-", sections).ToLower() + " ";
            Assert.Equal(ProductKeyControl.KeyErrors.SignatureError, control.CheckKeyForError());
        }

        [Fact]
        public void WizardNextLeadsToTheProductKeyPageAndPreviousBack()
        {
            // The wizard is shown modelessly, so its buttons can be clicked directly from the
            // test.
            using (RequiresActivation wizard = new RequiresActivation("Activate me."))
            {
                wizard.Show();
                Control method = Find<Control>(wizard, "activationMethod");
                Control productKey = Find<Control>(wizard, "enterProductKey");
                Button next = Find<Button>(wizard, "nextButton");
                Button previous = Find<Button>(wizard, "previousButton");
                Assert.True(method.Visible);
                Assert.False(productKey.Visible);
                Assert.False(previous.Enabled);
                Assert.Equal("Activate me.", Find<Label>(wizard, "requiresActivationLabel").Text);

                // Next moves to the product-key page, enables Previous and leaves Next disabled
                // there.
                next.PerformClick();
                Assert.False(method.Visible);
                Assert.True(productKey.Visible);
                Assert.True(previous.Enabled);
                Assert.False(next.Enabled);
                Assert.False(string.IsNullOrEmpty(Find<Label>(wizard, "message").Text));

                previous.PerformClick();
                Assert.True(method.Visible);
                Assert.False(productKey.Visible);
                wizard.Close();
            }
        }

        /// <summary>
        /// Exposes the protected ActivateForFirstTime so the test can call it.
        /// </summary>
        private class TestDesktopManager : DesktopAppLicenceManager
        {
            public void Activate()
            {
                ActivateForFirstTime();
            }
        }

        [Fact]
        public void ActivateForFirstTimeShowsTheWizard()
        {
            string caption = null;
            // Registered before Activate so that Cancel is clicked from within the wizard's modal
            // loop.
            WhenShown<RequiresActivation>(wizard =>
            {
                caption = Find<Label>(wizard, "requiresActivationLabel").Text;
                Find<Button>(wizard, "cancelButton").PerformClick();
            });
            TestDesktopManager manager = new TestDesktopManager();
            manager.Activate();
            Assert.Equal("This software requires activation before you can use it.", caption);
            Assert.Equal(caption, manager.MessageForActivation);
            // Cancelling the wizard leaves licencing unchecked.
            Assert.False(manager.IsLicencingChecked);
        }
    }
}
