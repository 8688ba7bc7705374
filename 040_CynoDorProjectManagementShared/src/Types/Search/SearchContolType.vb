Imports System.ComponentModel

Namespace Types.Search
    Public Enum SearchContolType
        ComboBox
        ''' <summary>
        ''' Browsable(False) lets attribute-aware lists hide TextBox and DatePicker, but both stay
        ''' valid values.
        ''' </summary>
        <Browsable(False)> TextBox
        CheckBox
        <Browsable(False)> DatePicker
        DatePickerCombo
        ' 043's search mask: a combo box with a date picker laid over it.
        DatePickerWithTextBox
    End Enum
End Namespace
