using System;
using System.Security.Cryptography;

namespace Talmezo.Common.Licencing
{
    /// <summary>
    /// An implementation of RSA encryption for arbitrary length data using public and private keys.
    /// </summary>
    public class RSAArbitraryKeyLength
    {
        /// <summary>
        /// The length of the keys in bits.
        /// </summary>
        private int keyLengthInBits;

        /// <summary>
        /// The public exponent for encrypting and decrypting data.
        /// </summary>
        private BigInteger publicExponent;

        /// <summary>
        /// The private exponent for encrypting and decrypting data.
        /// </summary>
        private BigInteger privateExponent;

        /// <summary>
        /// The prime product.  This allows you to encrypt and decrypt data larger than this number.
        /// </summary>
        private BigInteger primeProduct;

        /// <summary>
        /// Initialises a new instance of the <see cref="Talmezo.Common.Licencing.RSAArbitraryKeyLength"/> class.
        /// </summary>
        public RSAArbitraryKeyLength(int keyLengthInBits, byte[] publicExponent, byte[] privateExponent, byte[] primeProduct)
        {
            // Any exponent or modulus passed as null stays null. The matching operations then
            // throw until GenerateKeyPair sets all three.
            this.keyLengthInBits = keyLengthInBits;

            if (publicExponent != null)
            {
                this.publicExponent = new BigInteger(publicExponent);
            }
            if (privateExponent != null)
            {
                this.privateExponent = new BigInteger(privateExponent);
            }
            if (primeProduct != null)
            {
                this.primeProduct = new BigInteger(primeProduct);
            }
        }

        /// <summary>
        /// Gets the length of the keys, in bits.
        /// </summary>
        /// <value>The length of the key.</value>
        public int KeyLengthInBits
        {
            get
            {
                return keyLengthInBits;
            }
        }

        /// <summary>
        /// Encrypts the specified data to encrypt.
        /// </summary>
        /// <param name="dataToEncrypt">The data to encrypt.</param>
        public byte[] EncryptUsingPrivateKey(byte[] dataToEncrypt)
        {
            // The bytes are read as one big integer. It must be smaller than the prime product, or
            // the result comes back reduced modulo it.
            BigInteger numberToEncrypt = new BigInteger(dataToEncrypt);
            BigInteger encryptedNumber = EncryptUsingPrivateKey(numberToEncrypt);
            return encryptedNumber.GetBytes();
        }

        /// <summary>
        /// Encrypts the specified data to encrypt.
        /// </summary>
        /// <param name="dataToEncrypt">The data to encrypt.</param>
        public byte[] EncryptUsingPublicKey(byte[] dataToEncrypt)
        {
            return EncryptUsingPublicKey(new BigInteger(dataToEncrypt)).GetBytes();
        }

        /// <summary>
        /// Decrypts the specified data to decrypt.
        /// </summary>
        /// <param name="dataToDecrypt">The data to decrypt.</param>
        public byte[] DecryptUsingPrivateKey(byte[] dataToDecrypt)
        {
            return DecryptUsingPrivateKey(new BigInteger(dataToDecrypt)).GetBytes();
        }

        /// <summary>
        /// Decrypts the specified data to decrypt using the public key.
        /// </summary>
        /// <param name="dataToDecrypt">The data to decrypt.</param>
        public byte[] DecryptUsingPublicKey(byte[] dataToDecrypt)
        {
            BigInteger numberToDecrypt = new BigInteger(dataToDecrypt);
            BigInteger decryptedNumber = DecryptUsingPublicKey(numberToDecrypt);
            return decryptedNumber.GetBytes();
        }

        /// <summary>
        /// Encrypts the specified data to encrypt.
        /// </summary>
        /// <param name="dataToEncrypt">The data to encrypt as a number.</param>
        public BigInteger EncryptUsingPrivateKey(BigInteger dataToEncrypt)
        {
            // Private-key operations need both the private exponent and the modulus.
            if (privateExponent == null)
            {
                throw new ArgumentNullException("Instance was created with no private key.");
            }
            if (primeProduct == null)
            {
                throw new ArgumentNullException("Instance was created with no prime product.");
            }
            // Raw RSA with no padding: data^d mod n. Encrypting and decrypting with the same key
            // are the same calculation.
            return dataToEncrypt.ModuloPower(privateExponent, primeProduct);
        }

        /// <summary>
        /// Decrypts the specified data to decrypt.
        /// </summary>
        /// <param name="dataToDecrypt">The data to decrypt as a number.</param>
        public BigInteger DecryptUsingPrivateKey(BigInteger dataToDecrypt)
        {
            if (privateExponent == null)
            {
                throw new ArgumentNullException("Instance was created with no private key.");
            }
            if (primeProduct == null)
            {
                throw new ArgumentNullException("Instance was created with no prime product.");
            }
            // Same operation as EncryptUsingPrivateKey. Data passed through the public-key
            // operation returns to its starting value after this one, and the reverse also holds.
            return dataToDecrypt.ModuloPower(privateExponent, primeProduct);
        }

        /// <summary>
        /// Encrypts the specified data to encrypt.
        /// </summary>
        /// <param name="dataToEncrypt">The data to encrypt as a number.</param>
        public BigInteger EncryptUsingPublicKey(BigInteger dataToEncrypt)
        {
            if (publicExponent == null)
            {
                throw new ArgumentNullException("Instance was created with no public key.");
            }
            if (primeProduct == null)
            {
                throw new ArgumentNullException("Instance was created with no prime product.");
            }
            // data^e mod n. This is undone by the private-key operation.
            return dataToEncrypt.ModuloPower(publicExponent, primeProduct);
        }

        /// <summary>
        /// Decrypts the specified data to decrypt using the public key.
        /// </summary>
        /// <param name="dataToDecrypt">The data to decrypt as a number.</param>
        public BigInteger DecryptUsingPublicKey(BigInteger dataToDecrypt)
        {
            if (publicExponent == null)
            {
                throw new ArgumentNullException("Instance was created with no public key.");
            }
            if (primeProduct == null)
            {
                throw new ArgumentNullException("Instance was created with no prime product.");
            }
            return dataToDecrypt.ModuloPower(publicExponent, primeProduct);
        }

        /// <summary>
        /// Generates new values for the public exponent, private exponent and prime product.
        /// </summary>
        public void GenerateKeyPair()
        {
            // The prime bit lengths add up to the key length. For 1024 bits, both primes are 512
            // bits. For an odd length such as 1023, they are 511 and 512.
            int halfKeyLength = keyLengthInBits / 2;
            Random randomNumberSource = new CryptoRandom();

            // 3. Select 2 large primes p and q
            BigInteger prime1, prime2;
            // The primes must differ. If p equals q, then n = p², L is not the correct totient,
            // and decryption would fail.
            do
            {
                // 1000 is the confidence value passed to the probable-prime test.
                prime1 = BigInteger.GetPseudoPrime(halfKeyLength, 1000, randomNumberSource);
                prime2 = BigInteger.GetPseudoPrime(keyLengthInBits - halfKeyLength, 1000, randomNumberSource);
            }
            while (prime1 == prime2);

            // 4. Compute n = p*q
            BigInteger n = prime1 * prime2;

            // 5. Compute L = (p - 1)(q - 1)
            BigInteger L = (prime1 - 1) * (prime2 - 1);

            // 6. Select a random value, 1 < e < L, such that gcd (e, L) = 1
            BigInteger e = L.GetCoprime(keyLengthInBits, randomNumberSource);

            // 7. Compute d such that d*e % L = 1
            BigInteger d = e.GetModuloInverse(L);

            // All three values are set together at the end, so a failure part way through leaves
            // the earlier key unchanged.
            primeProduct = n;
            publicExponent = e;
            privateExponent = d;
        }

        /// <summary>
        /// Gets the public key.
        /// </summary>
        /// <value>The public key.</value>
        public BigInteger PublicExponent
        {
            get
            {
                return publicExponent;
            }
        }

        /// <summary>
        /// Gets the private key.
        /// </summary>
        /// <value>The private key.</value>
        public BigInteger PrivateExponent
        {
            get
            {
                return privateExponent;
            }
        }

        /// <summary>
        /// Gets the prime product.
        /// </summary>
        /// <value>The prime product.</value>
        public BigInteger PrimeProduct
        {
            get
            {
                return primeProduct;
            }
        }

        /// <summary>
        /// A random number source backed by a cryptographic random number generator.
        /// </summary>
        private sealed class CryptoRandom : Random
        {
            private readonly RandomNumberGenerator generator = RandomNumberGenerator.Create();

            protected override double Sample()
            {
                byte[] buffer = new byte[8];
                generator.GetBytes(buffer);
                // Keeps the top 53 bits and divides by 2^53, giving a uniform double in [0, 1) at
                // full double precision.
                return (BitConverter.ToUInt64(buffer, 0) >> 11) / (double)(1UL << 53);
            }

            public override int Next()
            {
                // Always below int.MaxValue, because Sample never returns 1.0.
                return (int)(Sample() * int.MaxValue);
            }

            public override void NextBytes(byte[] buffer)
            {
                generator.GetBytes(buffer);
            }
        }
    }
}
