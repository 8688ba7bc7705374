/*
 * Win32 helpers that connect Windows Forms dialogs to other windows. SetOwner writes a window
 * handle into a form's owner slot through SetWindowLong with GWL_HWNDPARENT. The handle comes
 * either raw or from a WPF Window. WindowWrapper turns a raw handle into an IWin32Window for Forms
 * methods that take an owner.
 */
using System;
using System.Windows.Forms;
using System.Windows.Interop;
using System.Security.Permissions;

namespace CynoDor.Shared.Tools
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class FormsInterop
    {
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetForegroundWindow();

        /// <summary>
        /// Returns the active window attached to the calling thread's message queue, or zero when
        /// there is none. GetIWin32WindowFromHandle can wrap the result for use as an owner.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern IntPtr GetActiveWindow();

        public FormsInterop() : base()
        {
        }

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern int SetWindowLong(System.Runtime.InteropServices.HandleRef hWnd, int nIndex, int dwNewLong);

        public static void SetOwner(System.Windows.Forms.Form form, IntPtr handle)
        {
            const int GWL_HWNDPARENT = (-8);
            // HandleRef keeps the form reachable until the native call returns.
            SetWindowLong(new System.Runtime.InteropServices.HandleRef(form, form.Handle), GWL_HWNDPARENT, handle.ToInt32());
        }

        public void SetOwner(System.Windows.Forms.Form form, System.Windows.Window owner)
        {
            const int GWL_HWNDPARENT = (-8);

            // WindowInteropHelper.Handle is zero until the WPF window has created its native
            // window, and zero as owner leaves the form without an owner.
            System.Windows.Interop.WindowInteropHelper helper = new System.Windows.Interop.WindowInteropHelper(owner);
            SetWindowLong(new System.Runtime.InteropServices.HandleRef(form, form.Handle), GWL_HWNDPARENT, helper.Handle.ToInt32());
        }

        public class WindowWrapper : System.Windows.Forms.IWin32Window
        {
            public virtual IntPtr Handle { get; }
            public WindowWrapper(IntPtr handle)
            {
                Handle = handle;
            }
        }

        public System.Windows.Forms.IWin32Window GetIWin32WindowFromHandle(IntPtr handle)
        {
            WindowWrapper windowWrapper = new WindowWrapper(handle);
            return windowWrapper;
        }
    }
}
