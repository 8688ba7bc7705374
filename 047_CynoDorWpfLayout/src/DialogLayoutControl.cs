using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
namespace CynoDor.Wpf.Layout
{
    /// <summary>
    /// Dialog layout built on GroupLayoutControl: an optional header (text, image, font settings),
    /// the content, and a footer whose OK, Cancel and Help buttons raise ButtonClick and then run
    /// the matching command. It can also turn its host window into a centred, resizable dialog.
    /// </summary>
    public class DialogLayoutControl : GroupLayoutControl
    {
        #region Fields

        private const string HEADER_IMAGE_URI = "pack://application:,,,/CynoDor.Wpf.Layout;component/Images/InfoLarge.png";
        private Button _okButton;
        private Button _cancelButton;
        private Button _helpButton;

        #endregion

        #region Constructors

        /// <summary>
        /// The static readonly property fields have no initializers and are assigned here, so each
        /// one is set before any instance exists.
        /// </summary>
        static DialogLayoutControl()
        {
            // Spacing is in whole units, default 5. A change invalidates measure so the footer is
            // laid out again.
            ButtonSpacingProperty = DependencyProperty.Register("ButtonSpacing", typeof(int), typeof(DialogLayoutControl),
                new PropertyMetadata(5, new PropertyChangedCallback(OnButtonSpacingPropertyChanged)));

            ShowFooterSeparatorProperty = DependencyProperty.Register("ShowFooterSeparator", typeof(bool), typeof(DialogLayoutControl),
                new PropertyMetadata(true));

            // Default is 10 above and 10 below the separator. A change invalidates measure, as
            // ButtonSpacing does.
            FooterSeparatorMarginProperty = DependencyProperty.Register("FooterSeparatorMargin", typeof(Thickness), typeof(DialogLayoutControl),
                new PropertyMetadata(new Thickness(0, 10, 0, 10), new PropertyChangedCallback(OnFooterSeparatorMarginPropertyChanged)));

            ShowOkButtonProperty = DependencyProperty.Register("ShowOkButton", typeof(bool), typeof(DialogLayoutControl),
                new PropertyMetadata(true));

            ShowCancelButtonProperty = DependencyProperty.Register("ShowCancelButton", typeof(bool), typeof(DialogLayoutControl),
                new PropertyMetadata(true));

            // Help is hidden by default, while OK and Cancel are shown.
            ShowHelpButtonProperty = DependencyProperty.Register("ShowHelpButton", typeof(bool), typeof(DialogLayoutControl),
                new PropertyMetadata(false));

            OkCommandProperty = DependencyProperty.Register("OkCommand", typeof(ICommand), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            CancelCommandProperty = DependencyProperty.Register("CancelCommand", typeof(ICommand), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            HelpCommandProperty = DependencyProperty.Register("HelpCommand", typeof(ICommand), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            // Button contents are objects, so any content, not just text, can be placed on a
            // button. The defaults are the plain strings "OK", "Cancel" and "Help".
            OkButtonContentProperty = DependencyProperty.Register("OkButtonContent", typeof(object), typeof(DialogLayoutControl),
                new PropertyMetadata("OK"));

            CancelButtonContentProperty = DependencyProperty.Register("CancelButtonContent", typeof(object), typeof(DialogLayoutControl),
                new PropertyMetadata("Cancel"));

            HelpButtonContentProperty = DependencyProperty.Register("HelpButtonContent", typeof(object), typeof(DialogLayoutControl),
                new PropertyMetadata("Help"));

            ShowHeaderProperty = DependencyProperty.Register("ShowHeader", typeof(bool), typeof(DialogLayoutControl),
                new PropertyMetadata(false));

            HeaderTextProperty = DependencyProperty.Register("HeaderText", typeof(string), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            HeaderImageProperty = DependencyProperty.Register("HeaderImage", typeof(ImageSource), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            MessageHeaderProperty = DependencyProperty.Register("MessageHeader", typeof(MessageHeader), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            // 0 is the "not set" marker that ParentLayoutInvalidated replaces with the control's
            // FontSize.
            HeaderFontSizeProperty = DependencyProperty.Register("HeaderFontSize", typeof(double), typeof(DialogLayoutControl),
                new PropertyMetadata(0d));

            // null is the "not set" marker that ParentLayoutInvalidated replaces with the
            // control's FontFamily.
            HeaderFontFamilyProperty = DependencyProperty.Register("HeaderFontFamily", typeof(FontFamily), typeof(DialogLayoutControl),
                new PropertyMetadata(null));

            HeaderFontWeightProperty = DependencyProperty.Register("HeaderFontWeight", typeof(FontWeight), typeof(DialogLayoutControl),
                new PropertyMetadata(FontWeights.Normal));

            // Default false; the change callback fires only when the value actually changes.
            ApplyDialogPropertiesProperty = DependencyProperty.Register("ApplyDialogProperties", typeof(bool), typeof(DialogLayoutControl),
                new PropertyMetadata(false, new PropertyChangedCallback(OnApplyDialogPropertiesPropertyChanged)));

            // Makes WPF look up the default style keyed by this type. That style supplies the
            // template, and OnApplyTemplate expects the template's footer to hold buttons with the
            // names it searches for.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DialogLayoutControl), new FrameworkPropertyMetadata(typeof(DialogLayoutControl)));
        }

        public DialogLayoutControl()
        {
            // Assigned as a local value, which takes precedence over style setters. A style can
            // therefore not replace this image; only a local value, binding or direct assignment
            // can. Each instance loads its own BitmapImage from the pack URI.
            HeaderImage = new BitmapImage(new Uri(HEADER_IMAGE_URI));
        }

        #endregion

        #region Base class overrides

        /// <summary>
        /// A HeaderFontSize of 0 and a null HeaderFontFamily mean "not set". Once either is copied
        /// from the control, it is no longer 0 or null, so later changes to FontSize or FontFamily
        /// do not reach the header.
        /// </summary>
        protected override void ParentLayoutInvalidated(UIElement child)
        {
            // The base handling runs first, before the header defaults are filled in.
            base.ParentLayoutInvalidated(child);

            // Set the header font size from the dialog window if not explicitly set.
            if (HeaderFontSize == 0)
            {
                this.HeaderFontSize = FontSize;
            }

            // Set the header font family from the dialog window if not explicitly set.
            if (HeaderFontFamily == null)
            {
                this.HeaderFontFamily = FontFamily;
            }

            // Set the header font weight from the dialog window.
            this.HeaderFontWeight = this.FontWeight;
        }

        #endregion

        #region Events, Handlers, Delegates

        public event ButtonClickEventHandler ButtonClick;

        /// <summary>
        /// ButtonClick subscribers always run before the bound command. The event fires even when
        /// no command is bound. Each command is invoked with a null parameter, and only when
        /// CanExecute(null) returns true.
        /// </summary>
        protected virtual void OnButtonClick(DialogLayoutButtonType buttonType)
        {
           
            if (ButtonClick != null)
            {
                ButtonClick(this, new ButtonClickEventArgs(buttonType));
            }

            // Exactly one command runs per click, chosen by button type. A type other than these
            // three raises only the event.
            if (buttonType == DialogLayoutButtonType.Ok)
            {
                if (OkCommand != null)
                {
                    if (OkCommand.CanExecute(null))
                    {
                        OkCommand.Execute(null);
                    }
                }
            }
            else if (buttonType == DialogLayoutButtonType.Cancel)
            {
                if (CancelCommand != null)
                {
                    if (CancelCommand.CanExecute(null))
                    {
                        CancelCommand.Execute(null);
                    }
                }
            }
            else if (buttonType == DialogLayoutButtonType.Help)
            {
                if (HelpCommand != null && HelpCommand.CanExecute(null))
                {
                    HelpCommand.Execute(null);
                }
            }
        }

        #endregion

        #region Public Dependency Properties

        /// <summary>
        /// Gets or sets the spacing between buttons in the footer.
        /// </summary>
        public int ButtonSpacing
        {
            get
            {
                return (int)GetValue(ButtonSpacingProperty);
            }

            set
            {
                SetValue(ButtonSpacingProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ButtonSpacing dependency property.
        /// </summary>
        public static readonly DependencyProperty ButtonSpacingProperty;

        /// <summary>
        /// The callback is registered only for this type, so sender is always a DialogLayoutControl
        /// or a subclass and the cast holds.
        /// </summary>
        private static void OnButtonSpacingPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            DialogLayoutControl dialogLayoutControl = (DialogLayoutControl)sender;
            dialogLayoutControl.InvalidateMeasure();
        }

        /// <summary>
        /// Gets or sets whether to show the separator line above the footer.
        /// </summary>
        public bool ShowFooterSeparator
        {
            get
            {
                return (bool)GetValue(ShowFooterSeparatorProperty);
            }

            set
            {
                SetValue(ShowFooterSeparatorProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ShowFooterSeparator dependency property.
        /// </summary>
        public static readonly DependencyProperty ShowFooterSeparatorProperty;

        /// <summary>
        /// Gets or sets the margin of the separator line above the footer.
        /// </summary>
        public Thickness FooterSeparatorMargin
        {
            get
            {
                return (Thickness)GetValue(FooterSeparatorMarginProperty);
            }

            set
            {
                SetValue(FooterSeparatorMarginProperty, value);
            }
        }

        /// <summary>
        /// Identifies the FooterSeparatorMargin dependency property.
        /// </summary>
        public static readonly DependencyProperty FooterSeparatorMarginProperty;

        private static void OnFooterSeparatorMarginPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            DialogLayoutControl dialogLayoutControl = (DialogLayoutControl)sender;
            dialogLayoutControl.InvalidateMeasure();
        }

        /// <summary>
        /// Gets or sets whether the OK button is being shown.
        /// </summary>
        public bool ShowOkButton
        {
            get
            {
                return (bool)GetValue(ShowOkButtonProperty);
            }

            set
            {
                SetValue(ShowOkButtonProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ShowOkButton dependency property.
        /// </summary>
        public static readonly DependencyProperty ShowOkButtonProperty;

        /// <summary>
        /// Gets or sets whether the Cancel button is being shown.
        /// </summary>
        public bool ShowCancelButton
        {
            get
            {
                return (bool)GetValue(ShowCancelButtonProperty);
            }

            set
            {
                SetValue(ShowCancelButtonProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ShowCancelButton dependency property.
        /// </summary>
        public static readonly DependencyProperty ShowCancelButtonProperty;

        /// <summary>
        /// Gets or sets whether the Help button is being shown.
        /// </summary>
        public bool ShowHelpButton
        {
            get
            {
                return (bool)GetValue(ShowHelpButtonProperty);
            }

            set
            {
                SetValue(ShowHelpButtonProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ShowHelpButton dependency property.
        /// </summary>
        public static readonly DependencyProperty ShowHelpButtonProperty;

        /// <summary>
        /// Gets or sets the OK button action command.
        /// </summary>
        public ICommand OkCommand
        {
            get
            {
                return (ICommand)GetValue(OkCommandProperty);
            }

            set
            {
                SetValue(OkCommandProperty, value);
            }
        }

        /// <summary>
        /// Identifies the OkCommand dependency property.
        /// </summary>
        public static readonly DependencyProperty OkCommandProperty;

        /// <summary>
        /// Gets or sets the Cancel button action command.
        /// </summary>
        public ICommand CancelCommand
        {
            get
            {
                return (ICommand)GetValue(CancelCommandProperty);
            }

            set
            {
                SetValue(CancelCommandProperty, value);
            }
        }

        /// <summary>
        /// Identifies the CancelCommand dependency property.
        /// </summary>
        public static readonly DependencyProperty CancelCommandProperty;

        /// <summary>
        /// Gets or sets the Help button action command.
        /// </summary>
        public ICommand HelpCommand
        {
            get
            {
                return (ICommand)GetValue(HelpCommandProperty);
            }

            set
            {
                SetValue(HelpCommandProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HelpCommand dependency property.
        /// </summary>
        public static readonly DependencyProperty HelpCommandProperty;

        /// <summary>
        /// Gets or sets the OK button's content.
        /// </summary>
        public object OkButtonContent
        {
            get
            {
                return GetValue(OkButtonContentProperty);
            }

            set
            {
                SetValue(OkButtonContentProperty, value);
            }
        }

        /// <summary>
        /// Identifies the OkButtonContent dependency property.
        /// </summary>
        public static readonly DependencyProperty OkButtonContentProperty;

        /// <summary>
        /// Gets or sets the Cancel button's content.
        /// </summary>
        public object CancelButtonContent
        {
            get
            {
                return GetValue(CancelButtonContentProperty);
            }

            set
            {
                SetValue(CancelButtonContentProperty, value);
            }
        }

        /// <summary>
        /// Identifies the CancelButtonContent dependency property.
        /// </summary>
        public static readonly DependencyProperty CancelButtonContentProperty;

        /// <summary>
        /// Gets or sets the Help button's content.
        /// </summary>
        public object HelpButtonContent
        {
            get
            {
                return GetValue(HelpButtonContentProperty);
            }

            set
            {
                SetValue(HelpButtonContentProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HelpButtonContent dependency property.
        /// </summary>
        public static readonly DependencyProperty HelpButtonContentProperty;

        /// <summary>
        /// Gets or sets whether to show the dialog header.
        /// </summary>
        public bool ShowHeader
        {
            get
            {
                return (bool)GetValue(ShowHeaderProperty);
            }

            set
            {
                SetValue(ShowHeaderProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ShowHeader dependency property.
        /// </summary>
        public static readonly DependencyProperty ShowHeaderProperty;

        /// <summary>
        /// Gets or sets the header text.
        /// </summary>
        public string HeaderText
        {
            get
            {
                return (string)GetValue(HeaderTextProperty);
            }

            set
            {
                SetValue(HeaderTextProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HeaderText dependency property.
        /// </summary>
        public static readonly DependencyProperty HeaderTextProperty;

        /// <summary>
        /// Gets or sets the header image.
        /// </summary>
        public ImageSource HeaderImage
        {
            get
            {
                return (ImageSource)GetValue(HeaderImageProperty);
            }

            set
            {
                SetValue(HeaderImageProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HeaderImage dependency property.
        /// </summary>
        public static readonly DependencyProperty HeaderImageProperty;

        /// <summary>
        /// Gets or sets the content of the header.
        /// </summary>
        public MessageHeader MessageHeader
        {
            get
            {
                return (MessageHeader)GetValue(MessageHeaderProperty);
            }

            set
            {
                SetValue(MessageHeaderProperty, value);
            }
        }

        /// <summary>
        /// Identifies the MessageHeader dependency property.
        /// </summary>
        public static readonly DependencyProperty MessageHeaderProperty;

        /// <summary>
        /// Gets or sets the header's font size.
        /// </summary>
        public double HeaderFontSize
        {
            get
            {
                return (double)GetValue(HeaderFontSizeProperty);
            }

            set
            {
                SetValue(HeaderFontSizeProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HeaderFontSize dependency property.
        /// </summary>
        public static readonly DependencyProperty HeaderFontSizeProperty;

        /// <summary>
        /// Gets or sets the header's font family.
        /// </summary>
        public FontFamily HeaderFontFamily
        {
            get
            {
                return (FontFamily)GetValue(HeaderFontFamilyProperty);
            }

            set
            {
                SetValue(HeaderFontFamilyProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HeaderFontFamily dependency property.
        /// </summary>
        public static readonly DependencyProperty HeaderFontFamilyProperty;

        /// <summary>
        /// Gets or sets the header's font weight.
        /// </summary>
        public FontWeight HeaderFontWeight
        {
            get
            {
                return (FontWeight)GetValue(HeaderFontWeightProperty);
            }

            set
            {
                SetValue(HeaderFontWeightProperty, value);
            }
        }

        /// <summary>
        /// Identifies the HeaderFontWeight dependency property.
        /// </summary>
        public static readonly DependencyProperty HeaderFontWeightProperty;

        /// <summary>
        /// Gets or sets whether to apply dialog properties such as the window's start up location, resize mode, etc.
        /// </summary>
        public bool ApplyDialogProperties
        {
            get
            {
                return (bool)GetValue(ApplyDialogPropertiesProperty);
            }

            set
            {
                SetValue(ApplyDialogPropertiesProperty, value);
            }
        }

        /// <summary>
        /// Identifies the ApplyDialogProperties dependency property.
        /// </summary>
        public static readonly DependencyProperty ApplyDialogPropertiesProperty;

        /// <summary>
        /// Forwards to the instance method so the window lookup can use this control's logical
        /// parents.
        /// </summary>
        private static void OnApplyDialogPropertiesPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
           DialogLayoutControl dialogLayout = (DialogLayoutControl)sender;
            dialogLayout.OnApplyDialogPropertiesChanged(sender, e);
        }

        /// <summary>
        /// Acts only when the value becomes true. Setting it back to false leaves the window as it
        /// is. The window is looked up only at the moment of change, so the control must already be
        /// in the window's logical tree then, or nothing is applied.
        /// </summary>
        private void OnApplyDialogPropertiesChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)   
        {
            if ((bool)e.NewValue == true)
            {
                DependencyObject parent = this;

                // Starts from this control's parent, so the control itself is never tested.
                // LogicalTreeHelper.GetParent returns null at the root, which ends the walk when
                // no Window is an ancestor.
                do
                {
                    parent = LogicalTreeHelper.GetParent(parent);

                    if (parent is Window)
                    {
                        break;
                    }
                }
                while (parent != null);

                // WindowStartupLocation is read when the window is first shown, so centring takes
                // effect only if this runs before Show or ShowDialog.
                if (parent is Window)
                {
                    (parent as Window).WindowStartupLocation = WindowStartupLocation.CenterScreen;
                    (parent as Window).ShowInTaskbar = false;
                    (parent as Window).ResizeMode = ResizeMode.CanResizeWithGrip;
                    (parent as Window).SetValue(DialogHelper.ShowMinimizeButtonProperty, false);
                    (parent as Window).SetValue(DialogHelper.ShowMaximizeButtonProperty, false);
                    (parent as Window).SetValue(DialogHelper.ShowHelpButtonProperty, false);
                }
            }
        }

        #endregion

        #region Base class overrides

        /// <summary>
        /// The footer buttons are found by name (okButton, cancelButton, helpButton) in the
        /// Footer's logical tree. A Footer that is not a FrameworkElement, or a missing button,
        /// leaves the matching field null, and that button is not wired. base.OnApplyTemplate runs
        /// after the handlers are attached.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // Attach event handlers to the footer buttons.
            FrameworkElement footer = Footer as FrameworkElement;

            if (footer != null)
            {
                _okButton = FindElement(footer, "okButton") as Button;
                if (_okButton != null)
                {
                    // Attached with AddHandler on each button, so the sender seen in OnButtonClick
                    // is the button itself. That lets the handler tell the buttons apart by
                    // reference.
                    _okButton.AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(this.OnButtonClick));
                }

                _cancelButton = FindElement(footer, "cancelButton") as Button;
                if (_cancelButton != null)
                {
                    _cancelButton.AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(this.OnButtonClick));
                }

                _helpButton = FindElement(footer, "helpButton") as Button;
                if (_helpButton != null)
                {
                    _helpButton.AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(this.OnButtonClick));
                }
            }

            base.OnApplyTemplate();
        }

        #endregion

        #region Event handling

        /// <summary>
        /// Matches the sender by reference against the buttons found in OnApplyTemplate. A click
        /// from any other element produces no event and no command.
        /// </summary>
        private void OnButtonClick(object sender, RoutedEventArgs e)
        {
            if (sender == _okButton)
            {
                OnButtonClick(DialogLayoutButtonType.Ok);
            }
            else if (sender == _cancelButton)
            {
                OnButtonClick(DialogLayoutButtonType.Cancel);
            }
            else if (sender == _helpButton)
            {
                OnButtonClick(DialogLayoutButtonType.Help);
            }
        }

        #endregion

        #region Logical tree traversal helpers

        /// <summary>
        /// Searches only the logical tree, starting at parent and including it. An element
        /// reachable only through a template's visual tree is not found. Returns null when no
        /// element has that name.
        /// </summary>
        private DependencyObject FindElement(DependencyObject parent, string elementName)
        {
            return LogicalTreeHelper.FindLogicalNode(parent, elementName);
        }

        #endregion
    }
}
