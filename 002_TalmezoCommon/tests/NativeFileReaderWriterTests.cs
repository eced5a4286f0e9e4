namespace Talmezo.Common.Tests
{
    using System.IO;
    using Xunit;

    /// <summary>
    /// Off Windows the kernel32 calls run through the stand-in in stubs/Win32Native.
    /// </summary>
    public class NativeFileReaderWriterTests
    {
        [Fact]
        public void BlockWrittenAtAnOffsetReadsBack()
        {
            string path = Path.GetTempFileName();
            NativeFileReaderWriter file = new NativeFileReaderWriter(path, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite);
            Assert.Equal(0, file.Length);
            Assert.Equal(4, file.Write(8, new byte[] { 1, 2, 3, 4 }, 4));
            Assert.Equal(12, file.Length);
            Assert.Equal(2, file.Write(12, new byte[] { 5, 6 }, 2));
            Assert.Equal(14, file.Length);

            byte[] block = new byte[4];
            Assert.Equal(4, file.ReadInto(8, block, 4));
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, block);
            byte[] tail = new byte[6];
            Assert.Equal(4, file.ReadInto(10, tail, 6));
            Assert.Equal(new byte[] { 3, 4, 5, 6, 0, 0 }, tail);

            file.Close();
            file.Dispose();
            Assert.Throws<System.ObjectDisposedException>(() => file.Write(0, new byte[] { 9 }, 1));
            Assert.Equal(new byte[] { 0, 0, 0, 0, 0, 0, 0, 0, 1, 2, 3, 4, 5, 6 }, File.ReadAllBytes(path));
            File.Delete(path);
        }
    }
}
