using System;
using System.IO;
using System.IO.Compression;

namespace Talmezo.Common
{
	/// <summary>
	/// CompressedStream encapsulates the automatic compression and decompression of streams using the System.IO.Compression classes. It writes all changes as a stream of compressed bytes to an underlying stream, and decompresses it to bytes on request.
	/// </summary>
	public class CompressedStream : Stream
	{
		public CompressedStream(Stream underlyingStream, bool leaveOpen)
		{
			this.underlyingStream = underlyingStream;
			this.leaveUnderlyingStreamOpen = leaveOpen;
			// Both DeflateStreams are opened with leaveOpen true so closing or replacing either
			// leaves the underlying stream usable.
			this.compressionStream = new DeflateStream(underlyingStream, CompressionMode.Compress, true);
			this.decompressionStream = new DeflateStream(underlyingStream, CompressionMode.Decompress, true);
		}

		public override bool CanRead
		{
			get { return decompressionStream.CanRead; }
		}

		public override bool CanWrite
		{
			get { return compressionStream.CanWrite; }
		}

		public override bool CanSeek
		{
			get { return compressionStream.CanSeek && decompressionStream.CanSeek; }
		}
				 
		public override bool CanTimeout
		{
			get { return compressionStream.CanTimeout || decompressionStream.CanTimeout; }
		}

		public override long Length
		{
			// Length, Position, Seek and SetLength are unsupported because compressed and
			// uncompressed positions do not line up.
			get { throw new NotSupportedException(); }
		}

		public override void Flush()
		{
			// With nothing written since the last flush no block is closed, which avoids adding an
			// empty block. The lock covers the check and the replacement, so a writer never meets
			// the closed compressor.
			lock (compressionStreamLock)
			{
				if (bytesWrittenSinceFlush > 0)
				{
					compressionStream.Flush();
					// Closing ends the current deflate block so everything written so far reaches
					// the underlying stream; a fresh compressor then starts the next block.
					compressionStream.Close();
					compressionStream = new DeflateStream(underlyingStream, CompressionMode.Compress, true);
					bytesWrittenSinceFlush = 0;
				}
			}
		}

		public void ResetReader()
		{
			//in the event that that the last item in the stream was a manual Flush(), there is no need to reset the reader (as it too would be a zero-length add)
			if (bytesReadSinceReset > 0)
			{
				// The reader is replaced so decompression restarts at the next block in the
				// underlying stream.
				decompressionStream.Close();
				decompressionStream = new DeflateStream(underlyingStream, CompressionMode.Decompress, true);
				bytesReadSinceReset = 0;
			}
		}

		public override long Position
		{
			get
			{
				throw new NotSupportedException();
			}
			set
			{
				throw new NotSupportedException();
			}
		}

		public override long Seek(long offset, SeekOrigin origin)
		{
			throw new NotSupportedException();
		}

		public override void SetLength(long value)
		{
			throw new NotSupportedException();
		}

		public override int Read(byte[] buffer, int offset, int count)
		{
			int retVal = decompressionStream.Read(buffer, offset, count);
			this.bytesReadSinceReset += retVal;
			return retVal;
		}

		public override void Write(byte[] buffer, int offset, int count)
		{
			lock (compressionStreamLock)
			{
				compressionStream.Write(buffer, offset, count);
				this.bytesWrittenSinceFlush += count;
			}
		}

		public override int ReadByte()
		{
			int retVal = decompressionStream.ReadByte();
			if (retVal > -1)
			{
				bytesReadSinceReset++;
			}
			return retVal;
		}

		public override void WriteByte(byte value)
		{
			lock (compressionStreamLock)
			{
				compressionStream.WriteByte(value);
				bytesWrittenSinceFlush++;
			}
		}

		public override void Close()
		{
			// Flush first so pending compressed data is written before the compressor is closed.
			Flush();
			compressionStream.Close();
			decompressionStream.Close();
			base.Close();

			if (!leaveUnderlyingStreamOpen)
			{
				underlyingStream.Close();
			}
		}

		Stream underlyingStream;
		bool leaveUnderlyingStreamOpen;
		DeflateStream compressionStream;
		DeflateStream decompressionStream;
		int bytesWrittenSinceFlush;
		int bytesReadSinceReset;

		object compressionStreamLock = new object();
	}
}
