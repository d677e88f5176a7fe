/*
 * Declares managed entry points into one native library, each bound by name to an export through
 * platform invoke with the cdecl convention and ANSI strings. The calls group by name into job and
 * session set-up, lease and return, info and list queries that hand back raw pointers, borrowing,
 * and version queries, with destroy exports that take pointers back. Several C# overloads share a
 * name but bind to different exports, so the argument list alone picks the native function.
 */
using System;
using System.Runtime.InteropServices;
namespace AlleVia.Licensing
{
	internal class NativeMethods
	{
		/// <summary>
		/// The library file is resolved lazily on the first call to any of these methods. A missing
		/// file raises DllNotFoundException at that call, and a missing export raises
		/// EntryPointNotFoundException, rather than either failing when this class loads.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnNewJob", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpNewJob();

		/// <summary>
		/// SetLastError = true on every import lets callers read the native error code through
		/// Marshal.GetLastWin32Error immediately after a call.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnFreeJob", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpFreeJob();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnSetAttr", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpSetAttr(string licensePath);

		/// <summary>
		/// String arguments are copied into temporary null-terminated ANSI buffers for the duration
		/// of the call. Characters outside the current ANSI code page are replaced during that
		/// conversion.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnLease", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpLease(string feature, string version);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnLease2", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpLease2(string feature, string version, int number);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnLeaseMore", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpLeaseMore(string feature, string version, string checkoutID);

		/// <summary>
		/// Declared void, so the managed side gets no status back from this export. Only the
		/// last-error value captured through SetLastError is available.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnReturn", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpReturn(string feature);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnReturnMore", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpReturnMore(string feature, string checkoutID);

		/// <summary>
		/// The runtime neither reads nor frees a returned IntPtr. Its contents must be read with
		/// Marshal, and it must be released by an explicit native call.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnList", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpList();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnHWID", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpHWID();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnHWID_VM", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpHWID_VM();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnGetInfo", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpGetInfo(string feature, string version);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnGetInfo2", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpGetInfo2(string feature, string version, string checkoutID);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnGetAllInfo", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpGetAllInfo(string feature);

		/// <summary>
		/// Accepts the raw pointer as is. After this call, managed code has no way to tell whether
		/// that IntPtr value still refers to live memory.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnDestroyInfo", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpDestroyInfo(IntPtr info);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnDestroyInfos", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpDestroyInfos(IntPtr infos);

		/// <summary>
		/// With no MarshalAs attribute, the bool is marshalled as a four-byte Win32 BOOL. The date
		/// is passed as a plain string, so the caller decides its format.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnBorrow", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpBorrow(string feature, string version, string date, bool floating);

		/// <summary>
		/// Overloads fnpBorrow with a leading server string and binds to the separate export
		/// fnBorrow2. C# chooses between the two purely by argument count, four versus five.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnBorrow2", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpBorrow(string server, string feature, string version, string date, bool floating);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnReturnEarly", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpReturnEarly(string feature, string version);

		/// <summary>
		/// As with fnpBorrow, the three-string overload binds to fnReturnEarly2 and the two-string
		/// overload binds to fnReturnEarly.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnReturnEarly2", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpReturnEarly(string server, string feature, string version);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnBorrowed", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpBorrowed();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnBorrowedDestroy", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpBorrowedDestroy(IntPtr BorrowedData);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnList_LicenseFile", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpList_LicenseFile(string licenseFile);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnGetAllInfo_LicenseFile", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpGetAllInfo_LicenseFile(string feature, string licenseFile);

		/// <summary>
		/// Returns the export's int unchanged. No managed wrapper here maps it to success or
		/// failure, so interpreting it is left to the caller.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnTestConnection", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpTestConnection(string server);

		/// <summary>
		/// Its int result matches the sessionID parameter type of fnpDeleteSession, fnpSetAttr(int,
		/// string) and fnpGetAllInfo(int, string), the exports whose names end in _ses.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnNewSession_ses", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpNewSession();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnDeleteSession_ses", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpDeleteSession(int sessionID);

		/// <summary>
		/// Shares its name with the job-level fnpSetAttr(string) but binds to fnSetAttr_ses.
		/// Leaving out the session id silently calls the other export.
		/// </summary>
		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnSetAttr_ses", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int fnpSetAttr(int sessionID, string licensePath);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnGetAllInfo_ses", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpGetAllInfo(int sessionID, string feature);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnClientVersion", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpClientVersion();

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnServerLMAdminVersion", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpServerLMAdminVersion(string licensePath);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnServerVendorVersion", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr fnpServerVendorVersion(string licensePath);

		[DllImport("NativeLib4.5.32.0.dll", EntryPoint = "fnVersionDestroy", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern void fnpVersionDestroy(IntPtr p);
	}
}
