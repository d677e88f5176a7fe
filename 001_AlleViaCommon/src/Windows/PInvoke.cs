/*
 * Declares the user32 FlashWindowEx call and its parameter types, for flashing a window's caption
 * and taskbar button.
 */
using System;
using System.Runtime.InteropServices;

namespace AlleVia.Common.Windows
{
    /// <summary>
    /// Windows API calls.
    /// </summary>
    public static class PInvoke
    {
        /// <summary>
        /// Bit flags: ALL is CAPTION|TRAY (1|2), and TIMERNOFG holds the TIMER bit (4) plus the 8
        /// bit.
        /// </summary>
        [Flags]
        public enum FLASHW_FLAGS : uint
        {
            STOP = 0,
            CAPTION = 1,
            TRAY = 2,
            ALL = 3,
            TIMER = 4,
            TIMERNOFG = 12
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct FLASHWINFO
        {
            /// <summary>
            /// Set to the size of this struct before the call.
            /// </summary>
            public uint cbSize;
            public IntPtr hwnd;
            public FLASHW_FLAGS dwFlags;
            public uint uCount;
            public uint dwTimeout;
        }

        [DllImport("user32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool FlashWindowEx(ref FLASHWINFO pwfi);
    }
}
