using System;
using System.Runtime.InteropServices;

namespace PartCompare.GUI
{
    /// <summary>
    /// Registered window messages posted to the host's main window (help requests). Only Windows has
    /// them; elsewhere no message id is registered and nothing is posted.
    /// </summary>
    internal class MessagesHelper
    {
        private static bool CanPost => Environment.OSVersion.Platform == PlatformID.Win32NT;

        public static uint RegisterWindowMessage(string message)
        {
            return CanPost ? NativeMethods.RegisterWindowMessage(message) : 0;
        }

        public static bool PostMessage(HandleRef hWnd, uint msg, IntPtr wParam, IntPtr lParam)
        {
            return CanPost && msg != 0 && NativeMethods.PostMessage(hWnd, msg, wParam, lParam);
        }

        private static class NativeMethods
        {
            [DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
            public static extern uint RegisterWindowMessage(string lpString);

            [DllImport("user32.dll", SetLastError = true)]
            [return: MarshalAs(UnmanagedType.Bool)]
            public static extern bool PostMessage(HandleRef hWnd, uint Msg, IntPtr wParam, IntPtr lParam);
        }
    }

    /// <summary>
    /// The help button's name for the same messages.
    /// </summary>
    internal class HelpButtonUtils : MessagesHelper
    {
    }
}
