/*
 * A label-plus-content control that keeps the label spacing, the label and content column widths,
 * a content kind, a binding and the hosted element as dependency properties. Setting ContentType
 * to a built-in kind creates a new control of that kind and stores it in ContentControl. If a
 * binding is present, it is attached to that control's main value property. Assigning a plain
 * Binding later repeats this step, so the binding still reaches the control when it is set after
 * ContentType. None and Custom leave ContentControl untouched. Changes to the three layout
 * properties only request a redraw.
 */
using System;
using System.Windows.Data;

namespace CynoDor.Wpf.Layout
{
    using System.Windows;
    using System.Windows.Controls;
    /// <summary>
    /// LabeledContentControl
    /// </summary>
    public class LabeledContentControl : HeaderedContentControl
    {
        #region 相依屬性

        /// <summary>
        /// LabelSpacing相依屬性
        /// </summary>
        public static readonly DependencyProperty LabelSpacingProperty;

        /// <summary>
        /// LabelWidth相依屬性
        /// </summary>
        public static readonly DependencyProperty LabelWidthProperty;

        /// <summary>
        /// ContentWidth相依屬性
        /// </summary>
        public static readonly DependencyProperty ContentWidthProperty;

        /// <summary>
        /// ContentType相依屬性
        /// </summary>
        public static readonly DependencyProperty ContentTypeProperty;

        /// <summary>
        /// Binding相依屬性
        /// </summary>
        public static readonly DependencyProperty ContentBindingProperty;

        /// <summary>
        /// ContentControl相依屬性
        /// </summary>
        public static readonly DependencyProperty ContentControlProperty;

        #endregion



        /// <summary>
        /// 初始化靜態成員
        /// </summary>
        static LabeledContentControl()
        {
            // Defaults to 5.0; registered with plain PropertyMetadata and no layout flags, so its
            // change callback is what asks for the control to be re-rendered.
            LabelSpacingProperty = DependencyProperty.Register(
                "LabelSpacing",
                typeof(double),
                typeof(LabeledContentControl),
                new PropertyMetadata(
                    5.0d,
                    new PropertyChangedCallback(LabeledContentControl.OnLabelSpacingPropertyChanged)
                    )
                );
            // Label width defaults to Auto, sized to its content, while ContentWidth below
            // defaults to 1 Star, a share of the remaining space.
            LabelWidthProperty = DependencyProperty.Register(
                "LabelWidth",
                typeof(GridLength),
                typeof(LabeledContentControl),
                new PropertyMetadata(
                    new GridLength(1, GridUnitType.Auto),
                    new PropertyChangedCallback(LabeledContentControl.OnLabelWidthPropertyChanged)
                    )
                );
            ContentWidthProperty = DependencyProperty.Register(
                "ContentWidth",
                typeof(GridLength),
                typeof(LabeledContentControl),
                new PropertyMetadata(
                    new GridLength(1, GridUnitType.Star),
                    new PropertyChangedCallback(LabeledContentControl.OnContentWidthPropertyChanged)
                    )

                );
            // Defaults to None, and no change callback runs for a default value, so no content
            // control exists until a kind is assigned.
            ContentTypeProperty = DependencyProperty.Register(
                "ContentType",
                typeof(LabeledContentType),
                typeof(LabeledContentControl),
                new PropertyMetadata(
                    LabeledContentType.None,
                    new PropertyChangedCallback(OnContentTypePropertyChanged)
                    )
                );
            // Registered under the name "Binding", not "ContentBinding"; anything that finds the
            // property by its registered name must use "Binding".
            ContentBindingProperty = DependencyProperty.Register(
                "Binding",
                typeof(BindingBase),
                typeof(LabeledContentControl),
                new PropertyMetadata(
                    null,
                    new PropertyChangedCallback(OnContentBindingPropertyChanged)
                    )
                );
            // Holds the element generated for a built-in ContentType, or whatever element a caller
            // assigns directly, as with Custom.
            ContentControlProperty = DependencyProperty.Register(
                "ContentControl",
                typeof(FrameworkElement),
                typeof(LabeledContentControl),
                new PropertyMetadata(null,
                    new PropertyChangedCallback(OnContentControlPropertyChanged)
                    )
                );

            DefaultStyleKeyProperty.OverrideMetadata(typeof(LabeledContentControl), new FrameworkPropertyMetadata(typeof(LabeledContentControl)));
        }

        #region LabelSpacing
        /// <summary>
        /// Label與Content之間的距離(pixel)
        /// </summary>
        public double LabelSpacing
        {
            get
            {
                // SetValue rejects values that are not doubles for this property, so this unboxing
                // cast cannot fail.
                return (double)this.GetValue(LabelSpacingProperty);
            }
            set
            {
                this.SetValue(LabelSpacingProperty, value);
            }
        }
        /// <summary>
        /// LabelSpacingProperty改變之後會呼叫的方法
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">EventArgs</param>
        private static void OnLabelSpacingPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            // The sender is always this control; because the metadata carries no layout flags,
            // this InvalidateVisual call is the only redraw tied to the change.
            UIElement control = sender as UIElement;
            if (control != null)
            {
                control.InvalidateVisual();
            }
        }
        #endregion

        #region LabelWidth
        /// <summary>
        /// Label寬度
        /// </summary>
        public GridLength LabelWidth
        {
            get
            {
                return (GridLength)this.GetValue(LabelWidthProperty);
            }
            set
            {
                this.SetValue(LabelWidthProperty, value);
            }
        }

        private static void OnLabelWidthPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            UIElement control = sender as UIElement;
            if (control != null)
            {
                // Same redraw request as for LabelSpacing.
                control.InvalidateVisual();
            }
        }
        #endregion


        #region ContentWidth

        /// <summary>
        /// Content寬度
        /// </summary>
        public GridLength ContentWidth
        {
            get
            {
                return (GridLength)this.GetValue(ContentWidthProperty);
            }
            set
            {
                this.SetValue(ContentWidthProperty, value);
            }
        }

        private static void OnContentWidthPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            UIElement control = sender as UIElement;
            if (control != null)
            {
                // Same redraw request as for LabelSpacing and LabelWidth.
                control.InvalidateVisual();
            }
        }
        #endregion


        #region ContentType

        public LabeledContentType ContentType
        {
            get
            {
                return (LabeledContentType)this.GetValue(ContentTypeProperty);
            }
            set
            {
                // Assigning the value it already has raises no change callback, so re-setting the
                // same kind does not rebuild the control; a new Binding does.
                this.SetValue(ContentTypeProperty, value);
            }
        }
        private static void OnContentTypePropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            // Direct cast: the callback is registered only on this class, so the sender is always
            // a LabeledContentControl or a subclass.
            LabeledContentControl control = (LabeledContentControl)sender;
            control.OnContentTypeChanged(sender, e);
        }
        private void OnContentTypeChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            // None and Custom leave ContentControl alone, so an element created for an earlier
            // built-in kind stays in place.
            switch ((LabeledContentType)e.NewValue)
            {
                case LabeledContentType.None:
                    break;
                case LabeledContentType.Custom:
                    break;
                default:
                    {
                        Control newcontrol = null;
                        DependencyProperty dependencyProperty = null;
                        // Each built-in kind pairs a new control with its binding target, for
                        // example TextBox with Text, ComboBox with SelectedItem and CheckBox with
                        // IsChecked.
                        switch ((LabeledContentType)e.NewValue)
                        {
                            case LabeledContentType.Label:
                                newcontrol = new Label();
                                dependencyProperty = System.Windows.Controls.ContentControl.ContentProperty;
                                break;
                            case LabeledContentType.TextBox:
                                newcontrol = new TextBox();
                                dependencyProperty = TextBox.TextProperty;
                                break;
                            case LabeledContentType.ComboBox:
                                newcontrol = new ComboBox();
                                dependencyProperty = ComboBox.SelectedItemProperty;
                                break;
                            case LabeledContentType.DatePicker:
                                newcontrol = new DatePicker();
                                dependencyProperty = DatePicker.SelectedDateProperty;
                                break;
                            case LabeledContentType.CheckBox:
                                newcontrol = new CheckBox();
                                dependencyProperty = CheckBox.IsCheckedProperty;
                                break;
                        }

                        // A new instance is made on every call, so re-running this for the same
                        // kind, as the binding callback does, replaces the previous element
                        // instead of rebinding it.
                        this.ContentControl = newcontrol;
                        // Without a binding the new control starts unbound; assigning a Binding
                        // later re-enters this method and binds the control then.
                        if (null != this.ContentBinding)
                        {
                            // Reuses the same BindingBase on the new control; for example, with
                            // TextBox and a Binding to Name, Text is bound to Name, resolved
                            // against the new control's DataContext.
                            this.ContentControl.SetBinding(dependencyProperty, this.ContentBinding);
                        }

                        break;
                    }

            }
        }
        #endregion
        #region ContentBinding

        /// <summary>
        /// ContentBinding
        /// </summary>
        public BindingBase ContentBinding
        {
            get
            {
                return (BindingBase)this.GetValue(ContentBindingProperty);
            }
            set
            {
                // Storing a binding here does not bind anything by itself; the change callback
                // applies it to the generated control.
                this.SetValue(ContentBindingProperty, value);
            }
        }
        private static void OnContentBindingPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            // Same cast rule as the ContentType callback.
            LabeledContentControl control = (LabeledContentControl)sender;
            control.OnContentBindingChanged(sender, e);
        }
        private void OnContentBindingChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            // Rebuilds only for built-in kinds and only when the new value is a plain Binding; a
            // MultiBinding, a PriorityBinding or null leaves the current element as it is.
            if (LabeledContentType.None != this.ContentType && this.ContentType != LabeledContentType.Custom && e.NewValue is System.Windows.Data.Binding)
            {
                // Passes the current ContentType as both the old and new value, so the control is
                // recreated for that kind with the new binding; ContentType itself does not
                // change.
                OnContentTypeChanged(this, new DependencyPropertyChangedEventArgs(ContentTypeProperty, this.ContentType, this.ContentType));
            }
        }

        #endregion



        #region ContentControl

        /// <summary>
        /// ContentControl
        /// </summary>
        public FrameworkElement ContentControl
        {
            get
            {
                return (FrameworkElement)this.GetValue(ContentControlProperty);
            }
            set
            {
                this.SetValue(ContentControlProperty, value);
            }
        }

        private static void OnContentControlPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            // Direct cast as in the other callbacks; the forwarded handler has no statements, so
            // assigning ContentControl only stores the element.
            LabeledContentControl control = (LabeledContentControl)sender;
            control.OnContentControlChanged(sender, e);
        }
        private void OnContentControlChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {

        }
        #endregion


    }
}
