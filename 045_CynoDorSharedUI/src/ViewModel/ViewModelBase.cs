/*
 * Base for WPF view models: it raises PropertyChanged by name or from a property lambda, caches
 * whether code runs inside a designer, and holds a status line whose text and brush are set
 * together through SetStatusText. It also keeps an owner element and routes F1 key presses from a
 * Caliburn.Micro action to an overridable Help hook.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Xml.Serialization;
using Caliburn.Micro;
using CynoDor.SharedUI.Annotations;

namespace CynoDor.SharedUI.ViewModel
{
    public  abstract class ViewModelBase:INotifyPropertyChanged
    {
        public enum StatusTextTypeEnum
        {
            Normal,
            Success,
            Error,
            // The status 036 (CynoDor.Management) shows for hints.
            Info
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public virtual void RaisePropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
           PropertyChanged?.Invoke(this,new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Raises PropertyChanged for the property the lambda reads, e.g. () => Filter.
        /// </summary>
        public void RaisePropertyChanged<T>(System.Linq.Expressions.Expression<Func<T>> property)
        {
            // A lambda whose result is converted to T, such as a value-type property read through
            // Func<object>, arrives as a Convert node, so its operand is unwrapped to reach the
            // member; anything else, like a method call, throws.
            var body = property.Body as System.Linq.Expressions.MemberExpression
                       ?? (property.Body as System.Linq.Expressions.UnaryExpression)?.Operand as System.Linq.Expressions.MemberExpression;
            if (body == null) throw new ArgumentException("'property' should be a member expression");
            RaisePropertyChanged(body.Member.Name);
        }

        /// <summary>
        /// Null until IsInDesignModeStatic is first read; the result is then kept for every later
        /// read in the process.
        /// </summary>
        private static bool? _isInDesignMode;
        

        public static bool IsInDesignModeStatic
        {
            get
            {
                if (!_isInDesignMode.HasValue)
                {
                    var prop = DesignerProperties.IsInDesignModeProperty;
                    // Reads the default in the design-mode property's metadata for
                    // FrameworkElement rather than a value on an instance, so no element is
                    // needed.
                    _isInDesignMode
                        = (bool)DependencyPropertyDescriptor.FromProperty(prop, typeof(FrameworkElement))
                            .Metadata.DefaultValue;
                }

                return _isInDesignMode.Value;
            }
        }

        public bool IsInDesignMode => IsInDesignModeStatic;

        [XmlIgnore]
        [Browsable(false)]
        private string _statusText;

        [XmlIgnore]
        [Browsable(false)]
        public string StatusText
        {
            get => _statusText;
            private set
            {
                // Ordinal comparison means only an exact text change raises StatusText's
                // notification; setting the same string again is silent.
                if (string.Equals(_statusText, value, StringComparison.Ordinal)) return;
                _statusText = value;
                RaisePropertyChanged(nameof(StatusText));
            }
        }

        [XmlIgnore]
        [Browsable(false)]
        private Brush _statusForeground;

        [XmlIgnore]
        [Browsable(false)]
        public Brush StatusForeground
        {
            get => _statusForeground;
            private set
            {
                if (Equals(_statusForeground, value)) return;
                _statusForeground = value;
                RaisePropertyChanged(nameof(StatusForeground));
            }
        }

        public void SetStatusText(string txt, StatusTextTypeEnum typ = StatusTextTypeEnum.Normal)
        {
            StatusText = txt;
            // Normal and Info both fall to the default branch and get light gray; for example,
            // SetStatusText("Saved", StatusTextTypeEnum.Success) shows green text, while Info
            // shows the same gray as Normal.
            switch (typ)
            {
                case StatusTextTypeEnum.Success:
                    StatusForeground = new SolidColorBrush(Colors.Green);
                    break;
                case StatusTextTypeEnum.Error:
                    StatusForeground = new SolidColorBrush(Colors.Red);
                    break;
                default:
                    StatusForeground = new SolidColorBrush(Colors.LightGray);
                    break;
            }
        }

        private DependencyObject ex;

        public virtual  DependencyObject Owner
        {
            get => ex;
            set
            {
                if (Equals(ex, value)) return;
                ex = value;
                RaisePropertyChanged(nameof(Owner));
            }
        }

        [Command]
        public virtual void KeyDown(ActionExecutionContext context)
        {
            // Only keyboard events are handled; any other event args leave the method without
            // effect.
            if (!(context.EventArgs is KeyEventArgs ka))
            {
                return;
            }

            if (ka.Key == Key.F1)
            {
                Help();
            }

        }

        /// <summary>
        /// Empty by default, so F1 does nothing unless a derived view model overrides this hook.
        /// </summary>
        public virtual void Help()
        {
        }
    }
}
