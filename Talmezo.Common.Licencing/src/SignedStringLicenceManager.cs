using System;
using System.Text;
using System.Security.Cryptography;

namespace Talmezo.Common.Licencing
{
	/// <summary>
	/// Manages in-product licensing by checking a signed-string signed by the software company.
	/// </summary>
	public class SignedStringLicenceManager : LicenceManagerBase
	{
		// Public key data. 
		private byte[] publicExponent;
		private byte[] publicPrimeProduct;
		private int securityKeySizeInBits;

		// The information to sign. Should equal something like "Talmezo/SoftwareName/Customer1".
		private string dataToSign;
		// The key data. Should equal something like "42KHG3-489L82-458K98-492-J48-24J89FH-38038234FH-3GJ2D".
		private string key;

		/// <summary>
		/// Generates a key based on the dataToSign.
		/// </summary>
		/// <param name="base27PrivateExponent">The private exponent (of the public key supplied). It is encoded as base 27. </param>
		/// <returns>The generated key.</returns>
		public string GenerateLicenceKey(byte[] base27PrivateExponent)
		{
			RSAArbitraryKeyLength rsa = new RSAArbitraryKeyLength(securityKeySizeInBits, null, base27PrivateExponent, publicPrimeProduct);
			byte[] messageHashed = GetHash(dataToSign);
			byte[] signedHash = rsa.EncryptUsingPrivateKey(messageHashed);
			return new BigInteger(signedHash).ToString("02346789ABCDFGHJKLMPQRTVWXY");
		}

		/// <summary>
		/// Checks the licence. Should be rewritten in every subclass.
		/// </summary>
		public override void CheckLicencing()
		{
			bool isValid = false;
			BigInteger licenceKey;

			// set up RSA
			RSAArbitraryKeyLength rsa = 
				new RSAArbitraryKeyLength(securityKeySizeInBits, publicExponent, null, publicPrimeProduct);
			// hash the message
			byte[] messageHashed = GetHash(dataToSign);

			try
			{
				// convert key to a big int
				licenceKey = new BigInteger(key, "02346789ABCDFGHJKLMPQRTVWXY");
			}
			catch (ArgumentNullException ex)
			{
				// invalid licence key - not alphanumeric chars
				throw new KeyException("Invalid key.", ex);
			}
			catch (ArgumentOutOfRangeException ex)
			{
				// invalid licence key - no key
				throw new KeyException("Invalid key.", ex);
			}

			byte[] decryptedSignedHash = rsa.DecryptUsingPublicKey(licenceKey.GetBytes());

			isValid = true;
			for (int i = 0; i < messageHashed.Length; i++)
			{
				// if we run out of decrypted bytes, return false
				if (i >= decryptedSignedHash.Length)
				{
					isValid = false;
					break;
				}

				if (messageHashed[i] != decryptedSignedHash[i])
				{
					// break from loop if we find a different byte
					isValid = false;
					break;
				}
			}

			this.IsLicencingChecked = true;
			this.IsActivated = isValid;

			if (isValid)
			{
				// we are done
				this.LicenceLevel = LicenceLevels.Full;
				return;
			}

			// show nag screen unless UI is disabled
			if (this.IsUIAllowed)
			{
				UI.SimpleLicenceWarning slw = new Talmezo.Common.Licencing.UI.SimpleLicenceWarning();
				slw.LicencedProductName = this.ProductName;
				slw.SignedData = this.dataToSign;
				slw.MoreInfoUrl = this.MoreInfoUrl;
				slw.ShowDialog();
			}

			this.LicenceLevel = LicenceLevels.None;
		}

		/// <summary>
		/// Returns a hash of the input.
		/// </summary>
		/// <param name="dataToHash">The data in which to generate the hash.</param>
		/// <returns>The hash.</returns>
		private byte[] GetHash(string dataToHash)
		{
			// convert to bytes
			byte[] dataBytes = System.Text.Encoding.Unicode.GetBytes(dataToHash);

			// hash the data
			HashAlgorithm hash1 = new SHA1CryptoServiceProvider();
			return hash1.ComputeHash(dataBytes);
		}

		/// <summary>
		/// Gets or sets the data that the key was generated from.
		/// </summary>
		public string DataToSign
		{
			get
			{
				return dataToSign;
			}
			set
			{
				dataToSign = value;
			}
		}

		/// <summary>
		/// Gets or sets the licence key.
		/// </summary>
		public string LicenceKey
		{
			get
			{
				return key;
			}
			set
			{
				key = value;
			}
		}

		/// <summary>
		/// Gets or sets the public exponent, used in validating the licence key.
		/// </summary>
		public byte[] PublicExponent
		{
			get
			{
				return publicExponent;
			}
			set
			{
				publicExponent = value;
			}
		}

		/// <summary>
		/// Gets or sets the product of the public prime numbers.
		/// </summary>
		public byte[] PublicPrimeProduct
		{
			get
			{
				return publicPrimeProduct;
			}
			set
			{
				publicPrimeProduct = value;
			}
		}

		/// <summary>
		/// Gets or sets the security key length in bits.
		/// </summary>
		public int SecurityKeySizeInBits
		{
			get
			{
				return securityKeySizeInBits;
			}
			set
			{
				securityKeySizeInBits = value;
			}
		}
	}
}
