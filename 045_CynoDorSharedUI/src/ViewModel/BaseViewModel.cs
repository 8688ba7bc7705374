/*
 * Caliburn.Micro view-aware base that adds a DisplayName and a replaceable ViewHelper, reads
 * Window through that helper, and raises change notifications only when a value actually changes.
 */
using System;
using System.ComponentModel;
using System.Security.Cryptography;
using Caliburn.Micro;
using CynoDor.SharedUI.Annotations;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using MahApps.Metro.Controls;
using MahApps.Metro.Controls.Dialogs;

namespace CynoDor.SharedUI.ViewModel
{
    public class BaseViewModel : ViewAware
    {
        #region Properties

        private string dy;
        public string DisplayName {
            get { return dy; }
            protected set {
                // Ordinal comparison: a value differing only in case still counts as a change.
                if (string.Equals(dy, value, StringComparison.Ordinal)) {
                    return;
                }
                dy = value;
                OnPropertyChanged(new PropertyChangedEventArgs("DisplayName"));
            }
        }

        public Window Window => ViewHelper.Window;

        private ViewHelper dz = new ViewHelper();
        public ViewHelper ViewHelper {
            get { return dz; }
            set {
                if (Equals(dz, value)) {
                    return;
                }
                dz = value;
                // Window is derived from ViewHelper, so replacing the helper also notifies
                // bindings on Window.
                OnPropertyChanged(new PropertyChangedEventArgs("Window"));
                OnPropertyChanged(new PropertyChangedEventArgs("ViewHelper"));
            }
        }

        #endregion
    }
}
