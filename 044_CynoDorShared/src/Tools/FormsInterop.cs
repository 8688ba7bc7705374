/*
 * Bridges native window handles with Windows Forms and WPF windows. It finds the active window,
 * sets a form's owner handle through user32 SetWindowLong, and wraps a raw handle as an
 * IWin32Window for APIs such as ShowDialog that expect an owner object.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Interop;

namespace CynoDor.Shared.Tools
{
    public class FormsInterop
    {
        public class WindowWrapper : System.Windows.Forms.IWin32Window
        {
            public WindowWrapper(IntPtr handle)
            {
                Handle = handle;
            }

            public virtual IntPtr Handle { get; }
        }

        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll", EntryPoint = "GetActiveWindow")]
        private static extern IntPtr GetActiveWindowNative();

        /// <summary>
        /// The active window of this thread. Where user32 has no such entry (Mono on X11), the
        /// active Windows Forms form, or no owner.
        /// </summary>
        public static IntPtr GetActiveWindow()
        {
            try
            {
                return GetActiveWindowNative();
            }
            catch (Exception e) when (e is EntryPointNotFoundException || e is DllNotFoundException)
            {
                // Form.ActiveForm is null when no form of the application is active, which gives
                // IntPtr.Zero.
                return Form.ActiveForm?.Handle ?? IntPtr.Zero;
            }
        }

        [DllImport("user32.dll")]
        private static extern int SetWindowLong(HandleRef hWnd, int nIndex, int dwNewLong);


        public static void SetOwner(Form form, IntPtr handle)
        {
            // Reading form.Handle creates the native window if it does not exist yet; HandleRef
            // keeps the form reachable for the duration of the native call.
            SetWindowLong(new HandleRef(form, form.Handle), -8, handle.ToInt32());
        }

        public void SetOwner(Form form, System.Windows.Window owner)
        {
            var ownerInterop = new WindowInteropHelper(owner);
            SetWindowLong(new HandleRef(form, form.Handle), -8, ownerInterop.Handle.ToInt32());
        }

        public System.Windows.Forms.IWin32Window GetIWin32WindowFromHandle(IntPtr handle)
        {
            return new WindowWrapper(handle);
        }
    }
}
