/*
 * Opens a view model's window through Caliburn.Micro, modal or not, after choosing an owner, and
 * detaches the window from its owner, handler and DataContext once it closes. Window creation in
 * the window manager is asynchronous, so WindowManagerEx blocks on it while still pumping the
 * dispatcher. Dispose forces a garbage collection.
 */
using System.Windows;
using Caliburn.Micro;
using CynoDor.SharedUI.Annotations;
using System.Windows.Interop;
using System.Windows.Threading;
using System.Threading.Tasks;
using System;
using System.Collections.Generic;

namespace CynoDor.SharedUI.ViewModel
{
    public class EntryPointsBase : IDisposable
    {
        public void ShowView(object viewmodel, object settings = null, Window owner = null, IntPtr ownerHndl = default(IntPtr))
        {
            // Settings is passed as dynamic so it binds to the IDictionary parameter at run time;
            // it must be null or an IDictionary<string, object>, or the call throws.
            var window = new WindowManagerEx().GetView(viewmodel, false, null, (dynamic)settings);
            SetOwner(window, owner, ownerHndl);
            window.Show();
        }

        public bool? ShowModalView(object viewmodel, object settings = null, Window owner = null, IntPtr ownerHndl = default(IntPtr))
        {
            var window = new WindowManagerEx().GetView(viewmodel, true, null, (dynamic)settings);
            SetOwner(window, owner, ownerHndl);
            return window.ShowDialog();
        }

        public class WindowManagerEx : WindowManager
        {
            public Window GetView(object rootModel, bool isDialog, object context, IDictionary<string, object> settings)
            {
                // Pumps the dispatcher until the asynchronous creation completes, so callers get the
                // Window synchronously.
                var task = CreateWindowAsync(rootModel, isDialog, context, settings);
                if (!task.IsCompleted) {
                    var frame = new DispatcherFrame();
                    // The continuation runs on the thread pool, and clearing Continue ends the
                    // nested loop started by PushFrame.
                    task.ContinueWith(_ => frame.Continue = false, TaskScheduler.Default);
                    Dispatcher.PushFrame(frame);
                }
                // GetResult rethrows a creation failure as its original exception rather than as
                // an AggregateException.
                return task.GetAwaiter().GetResult();
            }
        }

        protected virtual void SetOwner(Window window, Window owner = null, IntPtr ownerHndl = default(IntPtr))
        {
            try {
                // Owner precedence is the explicit Window, then the native handle, then the
                // application's main window. The main window is used only once loaded and never
                // for itself, as WPF rejects an unshown owner or a window owning itself.
                if (owner != null) {
                    window.Owner = owner;
                } else if (ownerHndl != IntPtr.Zero){
                    var hndl = new WindowInteropHelper(window);
                    hndl.Owner = ownerHndl;
                } else if (Application.Current?.MainWindow != null) {
                    if (Application.Current?.MainWindow.IsLoaded ?? false) {
                        if (Application.Current?.MainWindow != window) {
                            window.Owner = Application.Current?.MainWindow;
                        }   
                    }
                }
                window.Closed += WindowOnClosed;
            } catch (Exception exception) {
                Console.WriteLine(exception);
                throw;
            }
        }

        #region Private Methods

        protected void WindowOnClosed(object sender, EventArgs eventArgs) {
            if (!(sender is Window window)) {
                return;
            }
            window.Owner = null;
            window.Closed -= WindowOnClosed;
            window.DataContext = null;
        }

        #endregion

        #region Implementation of IDisposable

        public virtual void Dispose() {
            CleanUp();
        }

        #endregion

        private void CleanUp() {
            GC.Collect();
        }
    }
}
