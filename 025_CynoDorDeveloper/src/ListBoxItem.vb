' Holds a display text and its string value for list entries.
Option Explicit On
Option Strict On

''' <summary>
''' MultiEditorRecordsetStrukur
''' </summary>
''' <remarks></remarks>
Public Class ListBoxItem
    Public Property Text As String
    Public Property Value As String
End Class
