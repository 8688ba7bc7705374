/*
 * Base for Caliburn.Micro window screens. It gives every window Accept and Cancel commands that
 * close the view window, and a Help hook that does nothing unless a subclass overrides it. Accept
 * also reports a positive dialog result when the window was opened modally.
 */
using System.Reflection;
using System.Windows;
using Caliburn.Micro;
using CynoDor.MapAndReport.Services;
using CynoDor.MapAndReport.Services.Contracts;

namespace CynoDor.MapAndReport.ViewModels {
    public abstract class BaseWindowViewModel : Screen {

        // Get the Window that contains a view*
        protected virtual Window MyView() {
            return GetView() as Window;
        }

        #region Window-Commands
        public virtual bool CanAccept() {
            return true;
        }

        public virtual void Accept() {
            var view = MyView(); // get the view of this viewModel
            if (view == null) { return; }
            // The private WPF field tells whether the window was opened with ShowDialog. Setting
            // DialogResult on a window that was not opened that way throws, so the check comes
            // first. If the field cannot be found, the window is simply closed.
            FieldInfo dialogResultFi = typeof(Window).GetField("_showingAsDialog",
                                                               BindingFlags.Instance | BindingFlags.NonPublic);
            if (dialogResultFi != null && ((bool)dialogResultFi.GetValue(view)))
            {
                view.DialogResult = true;
            }
            view.Close();
        }

        public virtual bool CanCancel() {
            return true;
        }

        public virtual void Cancel() {
            var view = GetView() as Window; // this is the same as 'MyView()'
            // Cancel closes the window without setting a dialog result.
            view?.Close();
        }

        public virtual void Help() { }
        #endregion

    }

}
