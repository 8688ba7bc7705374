using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Xml;

namespace GenericEditorSchemaProvider
{
    /// <summary>
    /// Note that you cannot use this class as it is an abstract class.
    /// Use the inherited metadata field class from this class
    /// </summary>
    public abstract partial class xFieldView : GenericEditorSchemaProvider.xUserControl
    {
        protected FrameworkElement _frameworkElement = null;
        protected abstract FrameworkElement CreateContentUI();

        protected SecdUIProperties _uiProperties = new SecdUIProperties();
        //
        // getter and setter for FieldDetail
        //
        private FieldDetail _fieldDetail = null;
        public FieldDetail FieldDetail
        {
            get { return _fieldDetail; }
            set { _fieldDetail = value; }
        }
        //
        // getter and setter for IsReadOnly
        //
        private bool _isReadOnly = false;
        public bool IsReadOnly
        {
            get { return _isReadOnly; }
            set { _isReadOnly = value; }

        }
        //
        // Provide a special implementation for DataBindingDetail.
        // So that we can use our FieldDetail class, which inherits from DataBindingDetail class.
        // This will minimise the impact of the changes in the other existing methods
        //

        public override DataBindingDetail DataBindingDetail
        {
            get
            {
                // The setter is empty on purpose: the binding detail always comes from
                // FieldDetail, so this getter throws while FieldDetail is still null, as it is
                // straight after construction.
                return FieldDetail.DataBindingDetail;
            }
            set
            {
            }
        }
        //
        // This contructor performs all the common initialisation activities, which need to be performed for all the metadata fields.
        //
        public xFieldView()
        {
            InitializeComponent();

            // FieldDetail stays null until InitializeXFieldView assigns it, so nothing in
            // construction may read it.
            FieldDetail = null;

            // CreateContentUI is a virtual call made from the base constructor, so a derived
            // override runs before the derived class's own constructor body and must not rely on
            // state that body sets; it must also return a non-null element, or the lines below
            // throw.
            _frameworkElement = CreateContentUI();
            _frameworkElement.HorizontalAlignment = HorizontalAlignment.Left;
            _frameworkElement.MinWidth = 251;
            _frameworkElement.Margin = new Thickness(0, 0, 0, 0);

            // The content goes into column 1 of the grid declared in XAML, next to the compulsory
            // marker in column 0, so InitializeComponent must run first or ContentGrid is null.
            ContentGrid.Children.Add(_frameworkElement);
            Grid.SetColumn(_frameworkElement, 1);
        }
        //
        // Provide a getter for ContentHorizontalAlignment
        // So that other classes can find out the HorizontalAlignment
        // of the user input content
        //
        public HorizontalAlignment ContentHorizontalAlignment
        {
            set
            {
                // These accessors act on the content element, not on the user control itself.
                _frameworkElement.HorizontalAlignment = value;
            }
            get
            {
                return _frameworkElement.HorizontalAlignment;
            }
        }
        public double ContentWidth
        {
            set
            {
                _frameworkElement.Width = value;
            }
            get
            {
                return _frameworkElement.Width;
            }
        }
        //
        // Deal with the Loaded event of the UserControl
        //
        protected override void UserControl_Loaded()
        {
            // Give a default, system friendly name to the user input UI
            _frameworkElement.Name = FieldDetail.DataBindingDetail.ID.Replace(".db", string.Empty);

            // in case ExampleUsage is not empty, apply it as the ToolTip of the user input UI.
            _frameworkElement.ToolTip = SecdUINode.GetWrappedToolTip(FieldDetail.ExampleUsage);

            //
            // Make the "Compulsory" symbol visible
            //
            tblCompulsory.Visibility = (FieldDetail.DataBindingDetail.Obligation == Obligation.MANDATORY) ? Visibility.Visible : Visibility.Hidden;

            //
            // Perform any specific tasks of the actual metadata field
            //
            this.xFieldView_Loaded();

            //
            // Apply UI properties
            //
            ApplyUIProperties();
        }
        /// <summary>
        /// Hook for derived fields; it runs on load after the name, tooltip and compulsory marker
        /// are set and before the UI properties are applied, so properties applied last win over
        /// anything set here.
        /// </summary>
        protected virtual void xFieldView_Loaded()
        {

        }
        protected virtual void ApplyUIProperties()
        {
            // This applies whatever UIProperties was last set; InitializeXFieldView replaces the
            // default instance with the node's own properties.
            _uiProperties.Apply(_frameworkElement);
        }
        public SecdUIProperties UIProperties
        {
            set
            {
                _uiProperties = value;
            }
        }
        //
        // Factory Method for creating a specific metadata field, based on the specified DisplayType
        //
        public static xFieldView CreateXFieldViewForTheField(SecdUINode parentSecdUINode, FieldDetail fieldDetail, MetadataUICreator parentMetadataUICreator, object parentUI, xCollectionView parentCollectionView)
        {
            try
            {
                // Read-only fields inside a collection are created without checking the record,
                // presumably because their values bind relative to the collection item rather than
                // to the document root.
                if ((parentCollectionView != null) && (parentSecdUINode.IsReadOnly))
                {
                    return CreateXFieldView(parentSecdUINode, fieldDetail, parentMetadataUICreator, parentUI, parentCollectionView);
                }

                string xpath = string.Empty;

                // The trailing false and the ref xpath are passed straight through to the lookup;
                // a null result means the record has no node for this field, and then no view is
                // created.
                XmlNode fieldNodeFromTheXmlDocument = MetadataRecordProcessor.GetFieldNodeFromTheRecord(parentMetadataUICreator.DataDoc, parentMetadataUICreator.XmlnsManagerForDataDoc, fieldDetail.DataBindingDetail, false, ref xpath);
                if (fieldNodeFromTheXmlDocument != null)
                {
                    if (parentSecdUINode.IsReadOnly)
                    {
                        // Read-only fields whose node holds only whitespace get no view, so empty
                        // values are not shown as blank rows; editable fields are still created so
                        // they can be filled in.
                        if (String.IsNullOrEmpty(fieldNodeFromTheXmlDocument.InnerText.Trim()))
                        {
                            return null;
                        }
                    }

                    return CreateXFieldView(parentSecdUINode, fieldDetail, parentMetadataUICreator, parentUI, parentCollectionView);
                }
                else
                {
                    return null;
                }
            }
            catch { }

            // Any exception while checking or building the field is swallowed and treated as "no
            // view", so callers must accept null both for absent fields and for failures.
            return null;

        }
        private static xFieldView CreateXFieldView(SecdUINode parentSecdUINode, FieldDetail fieldDetail, MetadataUICreator parentMetadataUICreator, object parentUI, xCollectionView parentCollectionView)
        {
            xFieldView xFieldView = null;

            // Labels are handled first, before the read-only checks, so a SecdLabel always becomes
            // a header or a label whatever its edit mode.
            if (parentSecdUINode is SecdLabel)
            {
                if (((SecdLabel)parentSecdUINode).IsHeader)
                {
                    xFieldView = new xHeader();
                }
                else
                {
                    xFieldView = new xLabel();
                }

            }
            else if ((parentSecdUINode.IsReadOnly) || (fieldDetail.FieldEditMode == FieldEditMode.Read))
            {
                if (fieldDetail.DisplayType == DisplayType.xImage)
                {
                    xFieldView = new xImage();
                }
                else if (fieldDetail.DisplayType == DisplayType.xMultilineTextBox)
                {
                    xFieldView = new xHTMLLabel();
                }
                else if (fieldDetail.DisplayType == DisplayType.xHyperlinkTextBox)
                {
                    xFieldView = new xHyperlinkLabel();
                }
                else if (fieldDetail.DisplayType == DisplayType.xCheckBox)
                {
                    xFieldView = new GenericEditorSchemaProvider.xCheckBoxImplementation();
                }
                else
                {
                    xFieldView = new xLabel();
                }
            }
            else
            {
                switch (fieldDetail.DisplayType)
                {
                    case DisplayType.xTextBox:
                        xFieldView = new xTextBox();
                        break;
                    case DisplayType.xMultilineTextBox:
                        xFieldView = new xMultilineTextBox();
                        break;
                    case DisplayType.xHyperlinkTextBox:
                        xFieldView = new xTextBox();
                        break;
                    case DisplayType.xLabel:
                        xFieldView = new xLabel();
                        break;
                    case DisplayType.xDatePicker:
                        xFieldView = new xDatePicker();
                        break;
                    case DisplayType.xComboBox:
                        xFieldView = new xComboBox();
                        break;
                    case DisplayType.xListView:
                        xFieldView = new xTextBox();
                        break;
                    case DisplayType.xImage:
                        xFieldView = new GenericEditorSchemaProvider.xImage();
                        break;
                    case DisplayType.xNumericTextBox:
                        xFieldView = new xNumericTextBox();
                        break;
                    case DisplayType.xCheckBox:
                        xFieldView = new GenericEditorSchemaProvider.xCheckBoxImplementation();
                        break;
                    case DisplayType.xRadioGroupBox:
                        xFieldView = new xRadioGroupBox();
                        break;
                    // A DisplayType with no case here, such as xHeader, leaves the view null;
                    // InitializeXFieldView then does nothing and the caller gets null.
                    default:
                        break;
                }
            }
            InitializeXFieldView(parentSecdUINode, xFieldView, fieldDetail, parentMetadataUICreator, parentUI, parentCollectionView);
            return xFieldView;
        }
        private static void InitializeXFieldView(SecdUINode parentSecdUINode, xFieldView xFieldView, FieldDetail fieldDetail, MetadataUICreator parentMetadataUICreator, object parentUI, xCollectionView ParentCollectionView)
        {
            if (xFieldView == null)
            {
                return;
            }
            //
            // Set FieldDetail object
            //
            xFieldView.FieldDetail = fieldDetail;

            //
            // Make the namespace manager of the Metadata XML Data Provider
            // available for the current Data UI context
            //
            if (ParentCollectionView == null)
            {
                // Outside a collection the view binds to the whole record through the provider;
                // inside one, the data context is inherited from the collection item and only the
                // namespace manager is supplied, so XPath bindings can still resolve prefixes.
                xFieldView.DataContext = parentMetadataUICreator.XmlDataProvider;
            }
            else
            {
                Binding.SetXmlNamespaceManager(xFieldView, parentMetadataUICreator.XmlDataProvider.XmlNamespaceManager);
            }
            //
            // Set the MetadataUICreator reference
            //
            xFieldView.MetadataUICreator = parentMetadataUICreator;
            //
            // If the field is part of a collection, set the ParentCollectionView
            //
            xFieldView.ParentCollectionView = ParentCollectionView;

            //
            // Set IsReadOnly
            //
            xFieldView.IsReadOnly = parentSecdUINode.IsReadOnly;

            //
            // Set UIProperties
            //
            xFieldView.UIProperties = parentSecdUINode.UIProperties;

            //
            // Put the current UI into the Parent UI.
            //
            SecdUINode.PutChildUiIntoItsParentUI(parentUI, xFieldView, parentSecdUINode);
            //
            // Subscribe to the RecordChanged event and later the 
            // Load events, for set the value of the user input field.
            //
            xFieldView.RecordChanged += new EventHandler(parentMetadataUICreator.OnRecordChanged);

            //
            // Subscribe to the SaveEvent event of the MetadataUICreator
            //
            parentMetadataUICreator.SaveEvent += new EventHandler(xFieldView.OnSaveEvent);
        }
    }
}
