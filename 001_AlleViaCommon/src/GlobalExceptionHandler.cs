/*
 * Hooks both the WinForms thread-exception event and the AppDomain unhandled-exception event. Each
 * handler raises BeforeExit with the exception and then kills the process. Before that, the
 * AppDomain handler reads the native exception record and adds entries to exception.Data: the
 * faulting address, the module that holds it, and, for access violations, the kind of operation
 * and the address it touched. Attach and Detach share one lock and flag, so calling either one
 * again does nothing.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;
using System.Threading;

namespace AlleVia.Common
{

    [CLSCompliant(false)]
    public static class GlobalExceptionHandler
    {
        /// <summary>
        /// Guards init, so concurrent Attach and Detach calls cannot subscribe or unsubscribe
        /// twice.
        /// </summary>
        private static Object locker = new Object();

        private static bool init = false;

        public delegate void OnBeforeExitHandler(System.Exception e);

        /// <summary>
        /// Handlers run synchronously on the failing thread, just before the process is killed.
        /// </summary>
        public static event OnBeforeExitHandler BeforeExit;
        
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.ControlAppDomain)]
        public static void Attach()
        {
            lock (locker)
            {
                if (init)
                    return;

                // This must run before the first window is created; in ThrowException mode,
                // UI-thread exceptions propagate as unhandled instead of being swallowed.
                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException);

                Application.ThreadException += Application_ThreadException;

                AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;

                init = true;
            }
        }

        private static void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            BeforeExit?.Invoke(e.Exception);
            // Kill ends the process at once, so no finally blocks or later handlers run after
            // BeforeExit.
            Process.GetCurrentProcess().Kill();
        }

        /// <summary>
        /// Lets this handler also receive corrupted-state exceptions such as access violations,
        /// which are what the native inspection below targets.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        [System.Security.SecurityCritical]
        private static void CurrentDomain_UnhandledException(Object sender, UnhandledExceptionEventArgs e)
        {
            var exception = e.ExceptionObject as Exception;
            // This pointer is zero when no native exception information is available, and then the
            // enrichment is skipped.
            var pExceptions = Marshal.GetExceptionPointers();

            try
            {
                if (pExceptions != IntPtr.Zero)
                {
                    var pointers = (EXCEPTION_POINTERS)Marshal.PtrToStructure(pExceptions, typeof(EXCEPTION_POINTERS));
                    var record = (EXCEPTION_RECORD)Marshal.PtrToStructure(pointers.ExceptionRecord, typeof(EXCEPTION_RECORD));

                    // Starts as "<unknown>" so the module entry has text even if VirtualQuery
                    // fails; the reserved capacity is the buffer size passed to GetModuleFileName.
                    var sb = new StringBuilder("<unknown>");
                    sb.EnsureCapacity(1024);

                    MEMORY_BASIC_INFORMATION pAllocInfo = new MEMORY_BASIC_INFORMATION();
                    // VirtualQuery finds the allocation that contains the faulting address; its
                    // AllocationBase is the module's load address, which serves as the module
                    // handle.
                    if (VirtualQuery(record.ExceptionAddress, ref pAllocInfo,
                        Marshal.SizeOf(pAllocInfo)) != 0)
                    {
                        GetModuleFileName(pAllocInfo.AllocationBase, sb, sb.Capacity);
                    }


                    // A null exception, when the thrown object is not an Exception, or a key that
                    // already exists makes this throw; the catch below swallows it so the exit
                    // still happens.
                    exception.Data.Add("Exception address", String.Format("0x{0}", record.ExceptionAddress.ToString("X")));
                    exception.Data.Add("Faulting module", sb.ToString());

                    if (record.ExceptionCode == (uint)ExceptionCode.EXCEPTION_ACCESS_VIOLATION)
                    {
                        var details = "<unknown>";
                        // For access violations, entry 0 is the operation kind (0 read, 1 write, 8
                        // DEP) and entry 1 is the accessed address.
                        // Entries are pointer-sized and start after NumberParameters, aligned to pointer size.
                        var infoOffset = Marshal.OffsetOf(typeof(EXCEPTION_RECORD), "NumberParameters").ToInt32() + IntPtr.Size;
                        // Example on 64-bit: NumberParameters sits at offset 24, so infoOffset is
                        // 32 and the touched address is read at 40. On 32-bit these are 16, 20 and
                        // 24. Codes other than 0, 1 and 8 keep "<unknown>".
                        switch (Marshal.ReadIntPtr(pointers.ExceptionRecord, infoOffset).ToInt64())
                        {
                            case 0:
                                details = "Reading from inaccessible address.";
                                break;
                            case 1:
                                details = "Writting at inaccessible address.";
                                break;
                            case 8:
                                details = "Data execution prevention (DEP) violation.";
                                break;
                        }

                        exception.Data.Add("Operation", details);
                        exception.Data.Add("Operation address", String.Format("0x{0}", Marshal.ReadIntPtr(pointers.ExceptionRecord, infoOffset + IntPtr.Size).ToString("X")));
                    }
                }
            }
            catch
            {
                //ignore
            }

            // Runs whether or not the inspection above succeeded.
            BeforeExit?.Invoke(exception);
            Process.GetCurrentProcess().Kill();
        }

        /// <summary>
        /// Removes both subscriptions but leaves the unhandled-exception mode that Attach set.
        /// </summary>
        public static void Detach()
        {
            lock (locker)
            {
                if (!init)
                    return;

                Application.ThreadException -= Application_ThreadException;
                AppDomain.CurrentDomain.UnhandledException -= CurrentDomain_UnhandledException;

                init = false;
            }
        }

        /// <summary>
        /// Mirrors the native layout; field order and sizes must stay as they are because
        /// PtrToStructure and OffsetOf depend on them.
        /// </summary>
        internal struct EXCEPTION_POINTERS
        {
            public IntPtr ExceptionRecord;
            public IntPtr ContextRecord;
        }

        /// <summary>
        /// OffsetOf(NumberParameters) relies on this field order, including the pointer-sized
        /// fields before it.
        /// </summary>
        internal struct EXCEPTION_RECORD
        {
            public UInt32 ExceptionCode;
            public UInt32 ExceptionFlags;
            public IntPtr ExceptionRecord;
            public IntPtr ExceptionAddress;
            public UInt32 NumberParameters;
            [MarshalAs(UnmanagedType.ByValArray, ArraySubType = UnmanagedType.U4, SizeConst = 15)]
            public UInt32[] ExceptionInformation;
        }

        /// <summary>
        /// Passed to VirtualQuery with its own marshalled size; only AllocationBase is read.
        /// </summary>
        internal struct MEMORY_BASIC_INFORMATION
        {
            public IntPtr BaseAddress;
            public IntPtr AllocationBase;
            public uint AllocationProtect;
            public IntPtr RegionSize;
            public uint State;
            public uint Protect;
            public uint Type;
        }

        public enum ExceptionCode : uint
        {
            EXCEPTION_ACCESS_VIOLATION = 0xC0000005
        }

        /// <summary>
        /// Writes the module path into the StringBuilder, up to nSize characters.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern uint GetModuleFileName(
            IntPtr hModule,
            StringBuilder lpFilename,
            int nSize);

        [DllImport("kernel32.dll")]
        internal static extern int VirtualQuery(
            IntPtr lpAddress,
            ref MEMORY_BASIC_INFORMATION lpBuffer,
            int dwLength);
    }
}
