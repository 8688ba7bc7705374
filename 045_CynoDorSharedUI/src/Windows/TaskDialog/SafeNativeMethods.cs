/*
 * Changes a WPF window's native frame through Win32 and DWM calls: it shows or hides the close
 * button, shows or hides the title-bar icon, and requests a corner rounding style. NativeMethods
 * holds the style indices, flags, message number and imports. SafeNativeMethods gets each window's
 * handle through WindowInteropHelper and edits style bits by read-modify-write, so other bits are
 * kept. The close-button and icon methods read Handle as it is, so the native window must already
 * exist; SetRoundedCorners creates it with EnsureHandle.
 */
#pragma warning disable CS1591

namespace CynoDor.SharedUI.Windows.TaskDialog
{
    using System;
    using System.Windows;
    using System.Windows.Interop;

    public class NativeMethods
    {
        /// <summary>
        /// Negative indices select the style and extended-style words for GetWindowLong and
        /// SetWindowLong.
        /// </summary>
        internal const int GWL_STYLE = -16;

        internal const int GWL_EXSTYLE = -20;

        /// <summary>
        /// These flags are OR-ed together in SetWindowIconVisibility so SetWindowPos keeps size,
        /// position and z-order and only recomputes the frame.
        /// </summary>
        internal const int SWP_NOSIZE = 1;

        internal const int SWP_NOMOVE = 2;

        internal const int SWP_NOZORDER = 4;

        internal const int SWP_FRAMECHANGED = 32;

        internal const uint WM_SETICON = 128u;

        /// <summary>
        /// Value 0x80000; the mask -524289 used below is its complement, clearing only this bit.
        /// </summary>
        internal const int WS_SYSMENU = 524288;

        /// <summary>
        /// Bit 1; the mask -2 used below is its complement.
        /// </summary>
        internal const int WS_EX_DLGMODALFRAME = 1;

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "SetWindowLong")]
        internal static extern int SetWindowLong(IntPtr hwnd, int index, int value);

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "GetWindowLong")]
        internal static extern int GetWindowLong(IntPtr hwnd, int index);

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "SetWindowPos")]
        internal static extern bool SetWindowPos(IntPtr hwnd, IntPtr hwndInsertAfter, int x, int y, int width, int height, uint flags);

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "SendMessage")]
        internal static extern IntPtr SendMessage(IntPtr hwnd, uint msg, IntPtr wParam, IntPtr lParam);

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "DefWindowProc")]
        internal static extern IntPtr DefWindowProc(IntPtr hwnd, uint msg, IntPtr wParam, IntPtr lParam);

        public enum DWMWINDOWATTRIBUTE
        {
            DWMWA_WINDOW_CORNER_PREFERENCE = 33,
        }

        public enum DWM_WINDOW_CORNER_PREFERENCE
        {
            DWMWCP_DEFAULT = 0,
            DWMWCP_DONOTROUND = 1,
            DWMWCP_ROUND = 2,
            DWMWCP_ROUNDSMALL = 3
        }

        /// <summary>
        /// The value is passed by reference, and cbAttribute gives its size in bytes.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("dwmapi.dll", SetLastError = true, CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
        internal static extern long DwmSetWindowAttribute(IntPtr hwnd, DWMWINDOWATTRIBUTE attribute, ref DWM_WINDOW_CORNER_PREFERENCE pvAttribute, uint cbAttribute);
    }

    public class SafeNativeMethods
    {
        public static void SetWindowCloseButtonVisibility(Window window, bool showCloseButton)
        {
            var windowInteropHelper = new WindowInteropHelper(window);
            // The current style is read first so that only the system-menu bit changes.
            var num = NativeMethods.GetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_STYLE);
            if (showCloseButton)
            {
                NativeMethods.SetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_STYLE, num | NativeMethods.WS_SYSMENU);
                return;
            }

            NativeMethods.SetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_STYLE, num & -524289);
        }

        public static void SetWindowIconVisibility(Window window, bool showIcon)
        {
            var windowInteropHelper = new WindowInteropHelper(window);
            // On major version 6 and later, the icon is hidden by setting the dialog-modal-frame
            // extended bit and shown by clearing it.
            if (Environment.OSVersion.Version.Major >= 6) {
                if (showIcon)
                {
                    var num = NativeMethods.GetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_EXSTYLE);
                    NativeMethods.SetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_EXSTYLE, num & -2);
                }
                else
                {
                    var num = NativeMethods.GetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_EXSTYLE);
                    NativeMethods.SetWindowLong(windowInteropHelper.Handle, NativeMethods.GWL_EXSTYLE, num | 1);
                }

                // Style changes made with SetWindowLong are applied to the frame only after
                // SetWindowPos with SWP_FRAMECHANGED.
                NativeMethods.SetWindowPos(windowInteropHelper.Handle, IntPtr.Zero, 0, 0, 0, 0, NativeMethods.SWP_NOSIZE | NativeMethods.SWP_NOMOVE | NativeMethods.SWP_NOZORDER | NativeMethods.SWP_FRAMECHANGED);
                return;
            }

            // On older versions, WM_SETICON with wParam 0 is sent instead: lParam zero removes the
            // icon, and showing passes back whatever DefWindowProc returns for the same message.
            if (showIcon)
            {
                NativeMethods.SendMessage(windowInteropHelper.Handle, NativeMethods.WM_SETICON, new IntPtr(0), NativeMethods.DefWindowProc(windowInteropHelper.Handle, NativeMethods.WM_SETICON, new IntPtr(0), IntPtr.Zero));
            }
            else
            {
                _ = NativeMethods.SendMessage(windowInteropHelper.Handle, NativeMethods.WM_SETICON, new IntPtr(0), IntPtr.Zero);
            }
        }

        public static void SetRoundedCorners(Window window, NativeMethods.DWM_WINDOW_CORNER_PREFERENCE pref = NativeMethods.DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND)
        {
            try
            {
                // EnsureHandle creates the native window if needed, so this can run before the
                // window is shown.
                IntPtr hwnd = new WindowInteropHelper(window).EnsureHandle();
                NativeMethods.DWMWINDOWATTRIBUTE attribute = NativeMethods.DWMWINDOWATTRIBUTE.DWMWA_WINDOW_CORNER_PREFERENCE;
                NativeMethods.DWM_WINDOW_CORNER_PREFERENCE attrValue = pref;
                // sizeof(uint) is 4, matching the enum's int size; the returned result is
                // discarded, so a refused attribute goes unnoticed.
                _ = NativeMethods.DwmSetWindowAttribute(hwnd, attribute, ref attrValue, sizeof(uint));
            }
            catch (Exception e)
            {
                // Any exception, for example from loading dwmapi, is printed to the console and
                // swallowed, so the window keeps its default corners.
                Console.WriteLine(e);
            }
        }
    }
}
