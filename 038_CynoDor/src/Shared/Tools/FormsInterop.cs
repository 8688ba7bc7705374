/*
 * Lets Windows Forms code tie a form to another window, whether native or WPF. WindowWrapper
 * presents a raw handle as an IWin32Window. Both SetOwner overloads write a handle into the form's
 * window data through SetWindowLong at index -8; the WPF overload gets the handle from
 * WindowInteropHelper.
 */
using System;

using System.Windows.Forms;
using System.Windows.Interop;
using System.Runtime.InteropServices;


namespace CynoDor.Shared.Tools
{
    public class FormsInterop
    {
        public class WindowWrapper : System.Windows.Forms.IWin32Window
        {
            public IntPtr Handle { get; private set; }

            public WindowWrapper( IntPtr handle)
            {
                Handle = handle;
            }
        }

        #region Dll Import
        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();
        [DllImport("user32.dll")]
        public static extern IntPtr GetActiveWindow();
        [DllImport("user32.dll")]
        static extern int SetWindowLong(HandleRef hWnd, int nIndex, int dwNewLong);
        #endregion

        #region public methods
        public static void SetOwner(Form form, IntPtr handle)
        {
            // The HandleRef keeps the form object alive until the native call returns, so its
            // handle stays valid for the whole call.
            SetWindowLong(new HandleRef(form, form.Handle), (-8), handle.ToInt32());
        }
        public void SetOwner(Form form, System.Windows.Window owner)
        {
            WindowInteropHelper hwrapper = new WindowInteropHelper(owner);
            // WindowInteropHelper.Handle is zero when the WPF window has no native window yet, and
            // then zero is written.
            SetWindowLong(new HandleRef(form, form.Handle), (-8), hwrapper.Handle.ToInt32());
        }
        public System.Windows.Forms.IWin32Window GetIWin32WindowFromHandle(IntPtr handle)
        {
            
            System.Windows.Forms.IWin32Window iw32 = new WindowWrapper(handle);

            return iw32;
        }
        #endregion
    }
}
