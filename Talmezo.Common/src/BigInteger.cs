namespace Talmezo.Common
{
    using System;
    using System.Text;
    using Talmezo.Common.Properties;

    /// <summary>
    /// An unsigned arbitrary-precision integer for the licencing code's RSA calculations, held in
    /// a <see cref="System.Numerics.BigInteger"/>.
    /// </summary>
    public class BigInteger
    {
        #region - Fields -

        private readonly System.Numerics.BigInteger value;
        #endregion

        #region - Constructors -

        private BigInteger(System.Numerics.BigInteger value)
        {
            this.value = value;
        }

        /// <summary>
        /// Initialises a new instance from an unsigned big-endian number.
        /// </summary>
        /// <param name="data">The bytes of the number, most significant first.</param>
        public BigInteger(byte[] data)
        {
            byte[] littleEndian = new byte[data.Length + 1];
            for (int i = 0; i < data.Length; i++)
            {
                littleEndian[i] = data[data.Length - 1 - i];
            }
            value = new System.Numerics.BigInteger(littleEndian);
        }

        /// <summary>
        /// Initialises a new instance from a number written with the alphabet's characters as
        /// digits, in base alphabet.Length.
        /// </summary>
        /// <param name="value">The number's digits.</param>
        /// <param name="alphabet">The characters of the digits, from zero up.</param>
        public BigInteger(string value, string alphabet)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            if (value.Length == 0)
            {
                throw new ArgumentOutOfRangeException("value");
            }
            foreach (char digit in value)
            {
                int digitValue = alphabet.IndexOf(digit);
                if (digitValue < 0)
                {
                    throw new ArgumentOutOfRangeException("value", Resources.InvalidStringInConstructor);
                }
                this.value = this.value * alphabet.Length + digitValue;
            }
        }
        #endregion

        #region - Operators -

        public static implicit operator BigInteger(int value)
        {
            return new BigInteger(new System.Numerics.BigInteger(value));
        }

        public static BigInteger operator *(BigInteger left, BigInteger right)
        {
            return new BigInteger(left.value * right.value);
        }

        public static BigInteger operator -(BigInteger left, BigInteger right)
        {
            return new BigInteger(left.value - right.value);
        }

        public static bool operator ==(BigInteger left, BigInteger right)
        {
            if (ReferenceEquals(left, null) || ReferenceEquals(right, null))
            {
                return ReferenceEquals(left, right);
            }
            return left.value == right.value;
        }

        public static bool operator !=(BigInteger left, BigInteger right)
        {
            return !(left == right);
        }
        #endregion

        #region - Methods -

        public override bool Equals(object obj)
        {
            return this == (obj as BigInteger);
        }

        public override int GetHashCode()
        {
            return value.GetHashCode();
        }

        /// <summary>
        /// Gets the number as unsigned big-endian bytes, without leading zero bytes.
        /// </summary>
        public byte[] GetBytes()
        {
            byte[] littleEndian = value.ToByteArray();
            int length = littleEndian.Length;
            while (length > 1 && littleEndian[length - 1] == 0)
            {
                length--;
            }
            byte[] bigEndian = new byte[length];
            for (int i = 0; i < length; i++)
            {
                bigEndian[i] = littleEndian[length - 1 - i];
            }
            return bigEndian;
        }

        /// <summary>
        /// Writes the number in base alphabet.Length with the alphabet's characters as digits.
        /// </summary>
        /// <param name="alphabet">The characters of the digits, from zero up.</param>
        public string ToString(string alphabet)
        {
            StringBuilder digits = new StringBuilder();
            System.Numerics.BigInteger remaining = value;
            do
            {
                digits.Insert(0, alphabet[(int)(remaining % alphabet.Length)]);
                remaining /= alphabet.Length;
            }
            while (remaining > 0);
            return digits.ToString();
        }

        /// <summary>
        /// Returns this number to the power of the exponent, modulo the modulus.
        /// </summary>
        public BigInteger ModuloPower(BigInteger exponent, BigInteger modulus)
        {
            if (exponent.value.Sign < 0)
            {
                throw new ArgumentException(Resources.PositiveExponentsOnly, "exponent");
            }
            return new BigInteger(System.Numerics.BigInteger.ModPow(value, exponent.value, modulus.value));
        }

        /// <summary>
        /// Returns the number that, multiplied by this one, gives 1 modulo the modulus.
        /// </summary>
        /// <exception cref="ArithmeticException">There is no such number.</exception>
        public BigInteger GetModuloInverse(BigInteger modulus)
        {
            // Extended Euclid: keeps oldCoefficient * value = oldRemainder (mod modulus).
            System.Numerics.BigInteger oldRemainder = modulus.value, remainder = value % modulus.value;
            System.Numerics.BigInteger oldCoefficient = 0, coefficient = 1;
            while (remainder != 0)
            {
                System.Numerics.BigInteger quotient = oldRemainder / remainder;
                System.Numerics.BigInteger next = oldRemainder - quotient * remainder;
                oldRemainder = remainder;
                remainder = next;
                next = oldCoefficient - quotient * coefficient;
                oldCoefficient = coefficient;
                coefficient = next;
            }
            if (oldRemainder != 1)
            {
                throw new ArithmeticException(Resources.NoInverse);
            }
            return new BigInteger(((oldCoefficient % modulus.value) + modulus.value) % modulus.value);
        }

        /// <summary>
        /// Returns a random number of the given number of bits that has no common divisor with
        /// this one but 1.
        /// </summary>
        public BigInteger GetCoprime(int bits, Random random)
        {
            System.Numerics.BigInteger candidate;
            do
            {
                candidate = GetRandom(bits, random);
            }
            while (System.Numerics.BigInteger.GreatestCommonDivisor(candidate, value) != 1);
            return new BigInteger(candidate);
        }

        /// <summary>
        /// Returns a random odd number of exactly the given number of bits that passes the given
        /// number of rounds of the Miller-Rabin probable-prime test.
        /// </summary>
        public static BigInteger GetPseudoPrime(int bits, int confidence, Random random)
        {
            System.Numerics.BigInteger candidate;
            do
            {
                candidate = GetRandom(bits, random) | 1;
            }
            while (!IsProbablePrime(candidate, confidence, random));
            return new BigInteger(candidate);
        }

        private static System.Numerics.BigInteger GetRandom(int bits, Random random)
        {
            byte[] data = new byte[(bits + 7) / 8 + 1];
            random.NextBytes(data);
            data[data.Length - 1] = 0;
            System.Numerics.BigInteger number = new System.Numerics.BigInteger(data);
            number &= (System.Numerics.BigInteger.One << bits) - 1;
            return number | (System.Numerics.BigInteger.One << (bits - 1));
        }

        private static bool IsProbablePrime(System.Numerics.BigInteger candidate, int rounds, Random random)
        {
            if (candidate < 4)
            {
                return candidate > 1;
            }
            foreach (int smallPrime in new int[] { 3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37 })
            {
                if (candidate % smallPrime == 0)
                {
                    return candidate == smallPrime;
                }
            }
            // candidate - 1 = oddPart * 2^twos
            System.Numerics.BigInteger oddPart = candidate - 1;
            int twos = 0;
            while (oddPart.IsEven)
            {
                oddPart >>= 1;
                twos++;
            }
            int bits = (candidate.ToByteArray().Length - 1) * 8;
            for (int round = 0; round < rounds; round++)
            {
                System.Numerics.BigInteger witness = GetRandom(Math.Max(bits, 2), random) % (candidate - 3) + 2;
                System.Numerics.BigInteger x = System.Numerics.BigInteger.ModPow(witness, oddPart, candidate);
                if (x == 1 || x == candidate - 1)
                {
                    continue;
                }
                bool composite = true;
                for (int i = 1; i < twos && composite; i++)
                {
                    x = System.Numerics.BigInteger.ModPow(x, 2, candidate);
                    composite = x != candidate - 1;
                }
                if (composite)
                {
                    return false;
                }
            }
            return true;
        }
        #endregion
    }
}
