#region Using Directives

using System.Security;
using System.Threading;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;

#endregion

namespace Talmezo.Common
{
	static class NativeMethods
	{
		#region Kernel32.dll

		[DllImport("kernel32.dll",
			EntryPoint = "ReadFile", SetLastError=true)]
		public unsafe static extern int ReadFile(
			SafeFileHandle handle,       // handle to file
			void* bytes,      // data buffer
			int numBytesToRead,  // number of bytes to read
			out int numBytesRead,  // number of bytes read
			NativeOverlapped* mustBeZero    // overlapped buffer
			);

		[DllImport("kernel32.dll",
			EntryPoint = "WriteFile", SetLastError=true)]
		public unsafe static extern int WriteFile(
			SafeFileHandle handle,       // handle to file
			void* bytes,      // data buffer
			int numBytesToWrite,  // number of bytes to write
			out int numBytesWritten,   // number of bytes written
			NativeOverlapped* mustBeZero    // overlapped buffer
			);

		[DllImport("kernel32.dll",
			EntryPoint = "SetFilePointer", SetLastError=true)]
		public unsafe static extern int SetFilePointerWin32(
			SafeFileHandle handle,
			int lo,
			int* hi,
			int origin);

		
		#endregion
	}
}
