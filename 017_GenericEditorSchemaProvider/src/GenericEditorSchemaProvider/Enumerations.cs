using System;

namespace GenericEditorSchemaProvider
{
    //
    // Some parts of the schema provide information for 
    // setting the obligation (MANDATORY, CONDITIONAL, OPTIONAL)
    // and the DataType (Node, Numeric, String, Date, Enumeration) 
    // properties as attributes of an element. So lets use C# native 
    // enumerations for capturing these, rather than hard coding them as strings.
    //
    public enum Obligation
    {
        /// <summary>
        /// The values start at 0, so a default Obligation is MANDATORY; only MANDATORY shows the
        /// compulsory marker.
        /// </summary>
        MANDATORY = 0,
        CONDITIONAL,
        OPTIONAL
    }
    public enum DataType
    {
        Numeric = 0,
        String,
        Date,
        Enumeration,
        Node
    }

    //
    // The enumeration for providing the DisplayType information for a metadata field.
    // This is useful for instantiating the specific classes for the user input, during
    // the creating of the UI
    //
    public enum DisplayType
    {
        /// <summary>
        /// The numeric order matters if values are stored or compared as integers; append new
        /// members at the end instead of inserting them.
        /// </summary>
        xNumericTextBox = 0,
        xTextBox,
        xMultilineTextBox,
        xLabel,
        xDatePicker,
        xComboBox,
        xListView,
        xImage,
        /// <summary>
        /// xHeader has no case in the editable switch of the field factory, so an editable field
        /// with this display type gets no view.
        /// </summary>
        xHeader,
        xCheckBox,
        xRadioGroupBox,
        xHyperlinkTextBox
    }

    /// <summary>
    /// Enumeration used to determine edit ability when delimited
    /// ViewTypes are used
    /// </summary>
    public enum DelimitedViewType
    {
        /// <summary>
        /// Only offers delete and add actions
        /// </summary>
        DELETE_ONLY,
        /// <summary>
        /// Offers full editing capabilities
        /// </summary>
        FULL_EDIT
    }
}
