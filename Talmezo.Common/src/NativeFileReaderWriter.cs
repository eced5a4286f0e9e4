#region Using Directives

using System;
using System.ComponentModel;
using System.IO;
using Microsoft.Win32.SafeHandles;
using System.Security.Permissions;
using System.Runtime.InteropServices;

#endregion

namespace Talmezo.Common
{
	/// <summary>
	/// Reads and writes raw blocks at explicit file positions through kernel32 calls on the handle
	/// of a FileStream it owns; _offset tracks where the native file pointer is expected to be so a
	/// seek is skipped for sequential access.
	/// </summary>
	public class NativeFileReaderWriter: IDisposable
	{
		// Member Variables
		private FileStream _s;
		private SafeFileHandle _fh;
		private int _offset;
		private int _length;

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		public NativeFileReaderWriter(string path, FileMode mode, FileAccess access, FileShare share)
		{
			// streams are a little more managed than FileHandles..
			_s = new FileStream(path, mode, access, share);
			_fh = _s.SafeFileHandle;
			// The cast limits positions and lengths to int range; files of 2 GB or more do not
			// fit.
			_length = (int)_s.Length;
		}

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		~NativeFileReaderWriter()
		{
			Dispose(false);
		}
		public void Dispose()
		{
			Dispose(true);
			// tell the gc we've cleaned up after ourself
			GC.SuppressFinalize(this);
		}

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				// be sure to clean up the managed resources we've opened
				Close();
				// Close() has already closed the handle, so this second release acts on a handle
				// that is already closed.
				_fh.Dispose();
			}
		}

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		public void Close()
		{
			_fh.Close();
			_s.Close();
		}

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		private static unsafe int SetFilePointer(SafeFileHandle handle,
			int offset,
			SeekOrigin origin,
			out int hr)
		{
			hr = 0;
			// Passing a null high-part pointer keeps the move within a signed 32-bit distance.
			offset = NativeMethods.SetFilePointerWin32(handle, offset, (int*)IntPtr.Zero.ToPointer(),
				(int)origin);
			// -1 is also a valid low part, so it only counts as a failure when the last Win32
			// error is nonzero.
			if (offset == -1)
			{
				hr = Marshal.GetLastWin32Error();
				if (hr != 0)
					return -1;
			}
			return offset;
		}

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		public unsafe int Write<T>(int offset, T data, int size)
		{
			int byteWritten, hr = 0;
			// The object is pinned so the native call can write through its address while the GC
			// cannot move it; it must be freed on every path.
			GCHandle ptr = GCHandle.Alloc(data, GCHandleType.Pinned);

			// set offset if needed..
			if (offset != _offset)
			{
				SetFilePointer(_fh, offset, SeekOrigin.Begin, out hr);
			}

			// WriteFile writes size bytes starting at the pinned object's address, so size must
			// not exceed that object's byte size. Nothing is written when the seek failed.
			if (hr != 0 || NativeMethods.WriteFile(_fh, ptr.AddrOfPinnedObject().ToPointer(), size,
				out byteWritten, null) == 0)
			{
				ptr.Free();
				// The file pointer is no longer known, so the next call seeks.
				_offset = -1;
				throw new Win32Exception();
			}

			// adjust offset and length accordingly
			if (offset + byteWritten > _length)
				_length = offset + byteWritten;

			// The next call at this offset skips the seek, e.g. writing 16 bytes at 0 leaves
			// _offset at 16.
			_offset = offset + byteWritten;

			ptr.Free();
			return byteWritten;
		}

		[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
		public unsafe int ReadInto<T>(int offset, ref T data, int size)
		{
			// read from the file into a struct.
			int byteRead, hr = 0;
			GCHandle ptr = GCHandle.Alloc(data, GCHandleType.Pinned);

			// set offset if needed..
			if (offset != _offset)
			{
				SetFilePointer(_fh, offset, SeekOrigin.Begin, out hr);
			}

			// ReadFile fills at most size bytes at the pinned address; byteRead can be less near
			// end of file. Nothing is read when the seek failed.
			if (hr != 0 || NativeMethods.ReadFile(_fh, ptr.AddrOfPinnedObject().ToPointer(), size,
				out byteRead, null) == 0)
			{
				ptr.Free();
				// The file pointer is no longer known, so the next call seeks.
				_offset = -1;
				throw new Win32Exception();
			}

			// adjust offset and length accordingly
			if (offset + byteRead > _length)
				_length = offset + byteRead;

			_offset = offset + byteRead;

			// A struct was pinned as a boxed copy, so the bytes read are handed back through data.
			data = (T)ptr.Target;
			ptr.Free();
			return byteRead;
		}

		public int Length
		{
			get { return _length; }
		}
	}
}
