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
    End Enum
End Namespace
