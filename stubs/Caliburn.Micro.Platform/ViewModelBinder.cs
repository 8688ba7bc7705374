// Stand-in for Caliburn.Micro's ViewModelBinder and its name conventions (WPF): sets the view's DataContext, binds each
// named element to the view-model member of the same name and attaches the view. Only the element types the views of
// the parts use: a button named like a method calls it on Click (guarded by Can<Name>); an element named like a property
// shows it (TextBox.Text, ToggleButton.IsChecked, Selector/ItemsControl.ItemsSource with the selection, TextBlock.Text,
// ContentControl.Content, where a view model is shown in its own view).
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;

namespace Caliburn.Micro
{
    public static class ViewModelBinder
    {
        public static void Bind(object viewModel, DependencyObject view, object context)
        {
            if (view is FrameworkElement root) root.DataContext = viewModel;
            if (viewModel != null)
                foreach (var element in NamedElements(view, true).ToList())
                    BindElement(viewModel, element);
            (viewModel as IViewAware)?.AttachView(view, context);
        }

        /// <summary>The named elements of the view; a nested UserControl/Window is taken itself but its names are its own.</summary>
        private static IEnumerable<FrameworkElement> NamedElements(DependencyObject parent, bool isRoot)
        {
            if (!isRoot)
            {
                if (parent is FrameworkElement named && !string.IsNullOrEmpty(named.Name)) yield return named;
                if (parent is UserControl || parent is Window) yield break;
            }
            foreach (var child in LogicalTreeHelper.GetChildren(parent).OfType<DependencyObject>())
                foreach (var element in NamedElements(child, false))
                    yield return element;
        }

        private static void BindElement(object viewModel, FrameworkElement element)
        {
            var method = element is ButtonBase
                ? viewModel.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)
                    .FirstOrDefault(m => m.Name == element.Name && !m.IsSpecialName)
                : null;
            if (method != null)
            {
                WireMethod(viewModel, (ButtonBase)element, method);
                return;
            }
            var property = Property(viewModel, element.Name);
            if (property == null || element is PasswordBox) return;
            switch (element)
            {
                case TextBox _:
                    SetBinding(element, TextBox.TextProperty, viewModel, property);
                    break;
                case ToggleButton _:
                    SetBinding(element, ToggleButton.IsCheckedProperty, viewModel, property);
                    break;
                case Selector _:
                    SetBinding(element, ItemsControl.ItemsSourceProperty, viewModel, property, BindingMode.OneWay);
                    var singular = property.Name.EndsWith("s") ? property.Name.Substring(0, property.Name.Length - 1) : property.Name;
                    var selected = new[] { "Selected" + singular, "Active" + singular, singular }
                        .Where(n => n != property.Name).Select(n => Property(viewModel, n)).FirstOrDefault(p => p != null);
                    if (selected != null) SetBinding(element, Selector.SelectedItemProperty, viewModel, selected);
                    break;
                case ItemsControl _:
                    SetBinding(element, ItemsControl.ItemsSourceProperty, viewModel, property, BindingMode.OneWay);
                    break;
                case TextBlock _:
                    SetBinding(element, TextBlock.TextProperty, viewModel, property, BindingMode.OneWay);
                    break;
                case ContentControl _:
                    SetBinding(element, ContentControl.ContentProperty, viewModel, property, BindingMode.OneWay, new ViewForModelConverter());
                    break;
            }
        }

        private static PropertyInfo Property(object viewModel, string name) =>
            viewModel.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .FirstOrDefault(p => p.Name == name && p.GetIndexParameters().Length == 0);

        /// <summary>Two-way where the property can be set; nothing where the XAML binds the property already.</summary>
        private static void SetBinding(FrameworkElement element, DependencyProperty target, object viewModel, PropertyInfo property,
            BindingMode mode = BindingMode.TwoWay, IValueConverter converter = null)
        {
            if (BindingOperations.IsDataBound(element, target)) return;
            if (property.GetSetMethod() == null) mode = BindingMode.OneWay;
            element.SetBinding(target, new Binding(property.Name)
            {
                Source = viewModel,
                Mode = mode,
                UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged,
                Converter = converter
            });
        }

        /// <summary>Click calls the method; a Can&lt;Name&gt; property or method decides IsEnabled.</summary>
        private static void WireMethod(object viewModel, ButtonBase button, MethodInfo method)
        {
            button.Click += (sender, e) => Invoke(viewModel, method, sender, e);
            if (BindingOperations.IsDataBound(button, UIElement.IsEnabledProperty)) return;
            var guardName = "Can" + method.Name;
            var guardProperty = Property(viewModel, guardName);
            if (guardProperty != null)
            {
                SetBinding(button, UIElement.IsEnabledProperty, viewModel, guardProperty, BindingMode.OneWay);
                return;
            }
            var guardMethod = viewModel.GetType().GetMethod(guardName, Type.EmptyTypes);
            if (guardMethod == null || guardMethod.ReturnType != typeof(bool)) return;
            void Update() => button.IsEnabled = (bool)guardMethod.Invoke(viewModel, null);
            Update();
            if (viewModel is INotifyPropertyChanged notifying)
                notifying.PropertyChanged += (s, e) => button.Dispatcher.Invoke(Update);
        }

        /// <summary>Parameters by type: the event args, the execution context, a default, else the element that raised it.</summary>
        private static void Invoke(object viewModel, MethodInfo method, object source, RoutedEventArgs e)
        {
            var arguments = method.GetParameters().Select(p =>
                p.ParameterType.IsInstanceOfType(e) && p.ParameterType != typeof(object) ? e
                : p.ParameterType == typeof(ActionExecutionContext) ? new ActionExecutionContext { EventArgs = e }
                : p.HasDefaultValue ? p.DefaultValue
                : p.ParameterType.IsInstanceOfType(source) ? source
                : null).ToArray();
            try
            {
                method.Invoke(viewModel, arguments);
            }
            catch (TargetInvocationException ex) when (ex.InnerException != null)
            {
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
            }
        }

        /// <summary>A view model in a ContentControl is shown in its own view, found by name and bound the same way.</summary>
        private sealed class ViewForModelConverter : IValueConverter
        {
            public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
            {
                if (value == null || value is UIElement || value is string || value.GetType().IsValueType) return value;
                var view = ViewLocator.LocateForModel(value);
                Bind(value, view, null);
                return view;
            }

            public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) =>
                throw new NotSupportedException();
        }
    }
}
