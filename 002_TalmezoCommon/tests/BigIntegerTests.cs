namespace Talmezo.Common.Tests
{
    using System;
    using Xunit;

    public class BigIntegerTests
    {
        private const string Alphabet = "02346789ABCDFGHJKLMPQRTVWXY";

        [Fact]
        public void BytesAndAlphabetTextRoundTrip()
        {
            byte[] data = { 0x9C, 0x01, 0x00, 0xFF, 0x42 };
            BigInteger number = new BigInteger(data);
            Assert.Equal(data, number.GetBytes());
            Assert.Equal(new byte[] { 0x01, 0x02 }, new BigInteger(new byte[] { 0, 0, 0x01, 0x02 }).GetBytes());

            string text = number.ToString(Alphabet);
            Assert.Equal(number, new BigInteger(text, Alphabet));
            Assert.Equal("1010", new BigInteger(new byte[] { 10 }).ToString("01"));
            Assert.Equal("0", new BigInteger(new byte[] { 0 }).ToString(Alphabet));
        }

        [Fact]
        public void BadStringsThrowTheExceptionsTheLicenceManagerCatches()
        {
            Assert.Throws<ArgumentNullException>(() => new BigInteger(null, Alphabet));
            Assert.Throws<ArgumentOutOfRangeException>(() => new BigInteger("", Alphabet));
            ArgumentOutOfRangeException ex = Assert.Throws<ArgumentOutOfRangeException>(() => new BigInteger("2E4", Alphabet));
            Assert.Contains("Invalid character in string passed to constructor of BigInteger.", ex.Message);
        }

        [Fact]
        public void ModularArithmeticOnKnownNumbers()
        {
            BigInteger four = 4;
            Assert.Equal((BigInteger)445, four.ModuloPower(13, 497));
            Assert.Equal((BigInteger)4, ((BigInteger)3).GetModuloInverse(11));
            Assert.Equal((BigInteger)12, (BigInteger)3 * 4);
            Assert.Equal((BigInteger)9, (BigInteger)10 - 1);
            ArithmeticException ex = Assert.Throws<ArithmeticException>(() => ((BigInteger)6).GetModuloInverse(9));
            Assert.Equal("Number has no inverse.", ex.Message);
        }

        [Fact]
        public void NullComparisonsAndEquality()
        {
            BigInteger missing = null;
            Assert.True(missing == null);
            Assert.False((BigInteger)5 == null);
            Assert.True((BigInteger)5 != 6);
            Assert.True(((BigInteger)5).Equals((BigInteger)5));
            Assert.Equal(((BigInteger)5).GetHashCode(), ((BigInteger)5).GetHashCode());
        }

        [Fact]
        public void PseudoPrimesAndCoprimesHaveTheAskedBitLength()
        {
            Random random = new Random(7);
            for (int i = 0; i < 20; i++)
            {
                BigInteger prime = BigInteger.GetPseudoPrime(16, 10, random);
                int value = ToInt(prime);
                Assert.InRange(value, 1 << 15, (1 << 16) - 1);
                for (int divisor = 2; divisor * divisor <= value; divisor++)
                {
                    Assert.NotEqual(0, value % divisor);
                }
            }
            BigInteger coprime = ((BigInteger)360).GetCoprime(12, random);
            int c = ToInt(coprime);
            Assert.InRange(c, 1 << 11, (1 << 12) - 1);
            Assert.True(c % 2 != 0 && c % 3 != 0 && c % 5 != 0);
        }

        private static int ToInt(BigInteger number)
        {
            int value = 0;
            foreach (byte b in number.GetBytes())
            {
                value = value * 256 + b;
            }
            return value;
        }
    }
}
