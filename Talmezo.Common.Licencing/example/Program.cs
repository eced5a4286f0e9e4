using System;
using System.Windows.Forms;

namespace Talmezo.Common.Licencing.Example
{
    /// <summary>
    /// Checks the key typed on the command line (/key:KEY /data:DATA) against a public key made at
    /// start, so any key typed brings up the nag screen; /activate shows the activation wizard.
    /// </summary>
    internal static class Program
    {
        private class ExampleLicenceManager : DesktopAppLicenceManager
        {
            public void Activate()
            {
                ActivateForFirstTime();
            }
        }

        [STAThread]
        private static void Main(string[] args)
        {
            CmdLineDictionary switches = new CmdLineDictionary(args);
            if (switches.ContainsKey("activate"))
            {
                new ExampleLicenceManager().Activate();
                return;
            }

            RSAArbitraryKeyLength rsa = new RSAArbitraryKeyLength(256, null, null, null);
            rsa.GenerateKeyPair();
            SignedStringLicenceManager manager = new SignedStringLicenceManager();
            manager.ProductName = "Licencing Example";
            manager.MoreInfoUrl = "http://localhost/licence";
            manager.SecurityKeySizeInBits = rsa.KeyLengthInBits;
            manager.PublicExponent = rsa.PublicExponent.GetBytes();
            manager.PublicPrimeProduct = rsa.PrimeProduct.GetBytes();
            manager.DataToSign = switches["data"];
            manager.LicenceKey = switches["key"];
            try
            {
                Console.WriteLine("IsActivated: {0}, LicenceLevel: {1}", manager.IsActivated, manager.LicenceLevel);
            }
            catch (KeyException ex)
            {
                Console.WriteLine(ex.Message);
            }
        }
    }
}
