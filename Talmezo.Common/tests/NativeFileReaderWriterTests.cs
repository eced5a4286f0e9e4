/*
 * Exercises NativeFileReaderWriter's positioned reads and writes against a temporary file. It
 * checks the byte counts returned, the Length property after each step, and how failing or
 * post-dispose calls throw. The first test builds a file with zero-filled gaps and compares the
 * final bytes on disk. The second opens one temp file read-only and then write-only, so that each
 * opposite operation fails.
 */
namespace Talmezo.Common.Tests
{
    using System.ComponentModel;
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
            // GetTempFileName creates an empty file, and FileMode.Create opens it truncated, so
            // Length starts at 0.
            string path = Path.GetTempFileName();
            NativeFileReaderWriter file = new NativeFileReaderWriter(path, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite);
            Assert.Equal(0, file.Length);
            // Writing 4 bytes at offset 8 extends the file to 8 + 4 = 12 and leaves bytes 0 to 7
            // as zeros.
            Assert.Equal(4, file.Write(8, new byte[] { 1, 2, 3, 4 }, 4));
            Assert.Equal(12, file.Length);
            Assert.Equal(2, file.Write(12, new byte[] { 5, 6 }, 2));
            Assert.Equal(14, file.Length);

            byte[] block = new byte[4];
            Assert.Equal(4, file.ReadInto(8, ref block, 4));
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, block);
            byte[] tail = new byte[6];
            // Asking for 6 bytes at offset 10 of a 14-byte file returns only 4 (offsets 10 to 13),
            // and the last two buffer slots keep their zeros.
            Assert.Equal(4, file.ReadInto(10, ref tail, 6));
            Assert.Equal(new byte[] { 3, 4, 5, 6, 0, 0 }, tail);
            // The short read leaves the length, and the next write at 16 lands at 16.
            Assert.Equal(14, file.Length);
            Assert.Equal(1, file.Write(16, new byte[] { 7 }, 1));
            int value = 0;
            // The int overload fills the value from bytes 1, 2, 3, 4, which in little-endian order
            // is 0x04030201.
            Assert.Equal(4, file.ReadInto(8, ref value, 4));
            Assert.Equal(0x04030201, value);

            file.Close();
            file.Dispose();
            Assert.Throws<System.ObjectDisposedException>(() => file.Write(0, new byte[] { 9 }, 1));
            // The expected content is eight zeros, then 1 to 6 at offsets 8 to 13, zeros at 14 and
            // 15 from the gap, and 7 at 16, giving 17 bytes.
            Assert.Equal(new byte[] { 0, 0, 0, 0, 0, 0, 0, 0, 1, 2, 3, 4, 5, 6, 0, 0, 7 }, File.ReadAllBytes(path));
            File.Delete(path);
        }

        [Fact]
        public void FailedWriteOrReadThrowsAndLeavesTheLength()
        {
            string path = Path.GetTempFileName();
            NativeFileReaderWriter reader = new NativeFileReaderWriter(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            // A handle opened with FileAccess.Read rejects the write as a Win32Exception, and the
            // length stays 0.
            Assert.Throws<Win32Exception>(() => reader.Write(0, new byte[] { 1, 2 }, 2));
            Assert.Equal(0, reader.Length);
            reader.Dispose();

            NativeFileReaderWriter writer = new NativeFileReaderWriter(path, FileMode.Open, FileAccess.Write, FileShare.ReadWrite);
            byte[] block = new byte[2];
            // In the same way, a read through a write-only handle throws Win32Exception.
            Assert.Throws<Win32Exception>(() => writer.ReadInto(0, ref block, 2));
            writer.Dispose();
            File.Delete(path);
        }
    }
}
