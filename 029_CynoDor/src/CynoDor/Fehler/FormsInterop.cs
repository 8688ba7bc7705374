using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows;

using System.Windows.Interop;

namespace CynoDor.Fehler
{
    [global::System.Runtime.InteropServices.ComVisible(false)]public class FormsInterop
    {

        public class WindowWrapper : System.Windows.Forms.IWin32Window
        {
            private IntPtr _hwnd;

            public virtual IntPtr Handle
            {
                get { return _hwnd; }
            }

            public WindowWrapper(IntPtr handle)
            {
                _hwnd = handle;
            }
        }

        #region User32 Interop

        [DllImport("user32.dll")]
        static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll", EntryPoint = "GetActiveWindow")]
        private static extern IntPtr GetActiveWindowUser32();

        /// <summary>
        /// The active window of the calling thread; zero (no owner) where no user32 is (Mono outside Windows).
        /// </summary>
        public static IntPtr GetActiveWindow()
        {
            try { return GetActiveWindowUser32(); }
            catch (TypeLoadException) { return IntPtr.Zero; }
        }

        [DllImport("user32.dll", EntryPoint = "SetWindowLong")]
        static extern Int32 SetWindowLong(HandleRef hWnd, Int32 nIndex, Int32 dwNewLong);

        #endregion User32 Interop

        public FormsInterop()
        {

        }

        /// <summary>
        /// setzt das Form auf einen Handle (Besteht im aufrufenden Client ein
        /// Fenster für einen wpf-Dialog, so wird dies benötigt wenn der wpf-Dialog
        /// ebenfalls ein Form anzeigt
        /// </summary>
        /// <param name="form"></param>
        /// <param name="handle"></param>
        public static void SetOwner(Form form, IntPtr handle)
        {
            // Index -8 is GWL_HWNDPARENT, so for a top-level form this sets the owner window
            // rather than the parent. ToInt32 truncates handles on 64-bit processes.
            SetWindowLong(new HandleRef(form, form.Handle), -8, handle.ToInt32());
        }

        /// <summary>
        /// Sets the owner of <paramref name="form"/> to <paramref name="owner"/>.
        /// </summary>
        /// <param name="form"></param>
        /// <param name="owner"></param>
        public static void SetOwner(Form form, Window owner)
        {
            // This lets a WinForms dialog be owned by a WPF window, so it stays above that window
            // and is minimised with it.
            SetWindowLong(new HandleRef(form, form.Handle), -8, new WindowInteropHelper(owner).Handle.ToInt32());
        }

        public System.Windows.Forms.IWin32Window GetIWin32WindowFromHandle(IntPtr handle)
        {
            var window = new WindowWrapper(handle);
            return window;
        }
    }
}
