/*
 * Caliburn.Micro screen base for window view models: it caches the attached Window, closes it from
 * Accept or Cancel, routes F1 to an overridable Help, and holds help settings for subclasses.
 * OnViewAttached stores the window both in Window and in the ViewHelper so either can reach it;
 * otherwise Window falls back to GetView on first read. A cached design-mode check is also
 * exposed.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using Caliburn.Micro;
using CynoDor.SharedUI.Annotations;
using CynoDor.SharedUI.ViewModel;

namespace CynoDor.SharedUI.ViewModel
{
    public abstract class BaseWindowViewModel : Screen
    {
        #region Fields

        private ViewHelper ed = new ViewHelper();
        private int eb;
        private string ec;
        private Window _window;

        #endregion

        #region Properties

        protected int HelpId {
            get { return eb; }
            set {
                if (eb == value) {
                    return;
                }
                eb = value;
                // Notifies only when the value changes; HelpConfig below follows the same rule
                // with an ordinal string comparison.
                OnPropertyChanged(new PropertyChangedEventArgs("HelpId"));
            }
        }

        protected string HelpConfig
        {
            get { return ec; }
            set {
                if (string.Equals(ec, value, StringComparison.Ordinal)) {
                    return;
                }
                ec = value;
                OnPropertyChanged(new PropertyChangedEventArgs("HelpConfig"));
            }
        }

        public Window Window {
            // Caches the result of GetView once it is a Window; while no Window view exists, each
            // read calls GetView again.
            get { return _window ?? (_window = GetView() as Window); }
            set {
                if (Equals(_window, value)) {
                    return;
                }
                _window = value;
                OnPropertyChanged(new PropertyChangedEventArgs("Window"));
            }
        }

        public ViewHelper ViewHelper {
            get { return ed; }
            set {
                if (Equals(ed, value)) {
                    return;
                }
                ed = value;
                OnPropertyChanged(new PropertyChangedEventArgs("ViewHelper"));
            }
        }

        #endregion

        #region Methods

        [Command]
        public virtual bool CanAccept()
        {
            return true;
        }

        [Command]
        public virtual void Accept()
        {
            if (Window == null) {
                return;
            }

            // WPF only allows DialogResult on a window shown with ShowDialog, so the private
            // _showingAsDialog field is read by reflection; if the field is absent, the window is
            // simply closed.
            var bIsVisible = typeof(Window).GetField("_showingAsDialog", BindingFlags.Instance | BindingFlags.NonPublic);
            if (bIsVisible != null && (bool)bIsVisible.GetValue(Window)) {
                // Setting DialogResult makes ShowDialog return true.
                Window.DialogResult = true;
            }
            Window.Close();
        }

        [Command]
        public virtual bool CanCancel()
        {
            return true;
        }

        [Command]
        public virtual void Cancel()
        {
            // Closing without setting DialogResult makes a modal caller's ShowDialog return false.
            Window?.Close();
        }

        [Command]
        public virtual void KeyDown(ActionExecutionContext context)
        {
            // Only keyboard events are handled, and only F1 does anything: it calls Help, which is
            // empty here.
            if (!(context.EventArgs is KeyEventArgs key)) {
                return;
            }
            if (key.Key == Key.F1) {
                Help();
            }
        }

        [Command]
        public virtual void Help()
        {
        }

        public void Focus()
        {
            Window?.Activate();
        }

        protected void OnPropertyChanged(string propertyName)
        {
            NotifyOfPropertyChange(propertyName);
        }

        #endregion

        #region Overriden Methods

        protected override void OnViewAttached(object view, object context)
        {
            base.OnViewAttached(view, context);

            if (view is Window window) {
                ViewHelper.Window = window;
                Window = window;
            }
        }

        #region Detect DesignMode

        public static bool IsInDesignModeStatic
        {
            get {
                if (!_isInDesignMode.HasValue) {
                    var prop = DesignerProperties.IsInDesignModeProperty;
                    // Reads the default value of IsInDesignModeProperty as registered for
                    // FrameworkElement, once per process; the result is kept in _isInDesignMode
                    // for later reads.
                    _isInDesignMode = (bool)DependencyPropertyDescriptor.FromProperty(prop, typeof(FrameworkElement)).Metadata.DefaultValue;
                }
                return _isInDesignMode.Value;
            }
        }

        public bool IsInDesignMode => IsInDesignModeStatic;

        private static bool? _isInDesignMode;

        #endregion

        #endregion
    }
}
