using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Helpers that give a Windows Forms form a native owner window, including one taken from a WPF
    /// window.
    /// </summary>
    public class FormsInterop
    {
        /// <summary>
        /// Wraps a raw window handle so it can be passed where an IWin32Window is expected, for
        /// example as the owner for ShowDialog.
        /// </summary>
        public class WindowWrapper : System.Windows.Forms.IWin32Window
        {
            public WindowWrapper(IntPtr handle)
            {
                this.Handle = handle;
            }

            public virtual IntPtr Handle { get; }
        }

        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll")]
        public static extern IntPtr GetActiveWindow();

        [DllImport("user32.dll")]
        private static extern int SetWindowLong(HandleRef hWnd, int nIndex, int dwNewLong);

        /// <summary>
        /// Setzt den Owner eines Formulars auf ein durch ein Handle spezifiziertes Fenster.
        /// </summary>
        /// <param name="form"></param>
        /// <param name="handle"></param>
        public static void SetOwner(System.Windows.Forms.Form form, IntPtr handle)
        {
            // Index -8 is the owner slot of the window (GWL_HWNDPARENT). Reading form.Handle
            // creates the native window if it does not exist yet.
            SetWindowLong(new HandleRef(form, form.Handle), -8, handle.ToInt32());
        }

        /// <summary>
        /// Setzt den Owner eines Formulars auf ein durch ein Form, repräsentiertes Fenster.
        /// </summary>
        /// <param name="form"></param>
        /// <param name="owner"></param>
        public void SetOwner(System.Windows.Forms.Form form, System.Windows.Window owner)
        {
            // WindowInteropHelper.Handle is zero until the WPF window has a native window, so the
            // owner must already have been shown or had its handle created.
            var helper = new WindowInteropHelper(owner);
            SetWindowLong(new HandleRef(form, form.Handle), -8, helper.Handle.ToInt32());
        }

        public System.Windows.Forms.IWin32Window GetIWin32WindowFromHandle(IntPtr handle)
        {
            return new WindowWrapper(handle);
        }
    }
}
