/*
 * Makes a Windows Forms form owned by another window, given either a raw handle or a WPF Window.
 * It writes the owner handle into the form's window data through user32 SetWindowLong with
 * GWL_HWNDPARENT. WindowWrapper exposes a raw handle as IWin32Window, so it can be passed where
 * Windows Forms expects an owner.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Interop;
using System.Windows;

namespace CynoDor.Shared.Tools
{
    public class FormsInterop
    {
        [DllImport("user32.dll")]
        static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll")]
        public static extern IntPtr GetActiveWindow();

        const int GWL_HWNDPARENT = (-8);

        [DllImport("user32.dll")]
        static extern int SetWindowLong(HandleRef hWnd, int nIndex, int dwNewLong);

        public static void SetOwner(Form form, IntPtr handle)
        {
            // HandleRef keeps the form reachable until the native call returns, so its handle
            // stays valid during the call.
            SetWindowLong(new HandleRef(form, form.Handle), GWL_HWNDPARENT, handle.ToInt32());
        }

        public void SetOwner(Form form, Window owner)
        {
            // The helper's Handle is IntPtr.Zero until the WPF window's HWND exists, and that zero
            // is then written as the owner.
            WindowInteropHelper ownerHelper = new WindowInteropHelper(owner);    
            SetWindowLong(new HandleRef(form, form.Handle), GWL_HWNDPARENT, ownerHelper.Handle.ToInt32());
        }

        public System.Windows.Forms.IWin32Window GetIWin32WindowFromHandle(IntPtr handle)
        {
            return new WindowWrapper(handle);
        }

        public class WindowWrapper : System.Windows.Forms.IWin32Window
        {
            public WindowWrapper(IntPtr handle)
            {
                _hwnd = handle;
            }

            /// <summary>
            /// Returns the stored handle unchanged, without checking that it still refers to a
            /// window.
            /// </summary>
            public virtual IntPtr Handle => _hwnd;

            private IntPtr _hwnd;
        }
    }
}
