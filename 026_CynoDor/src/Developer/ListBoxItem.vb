' A text and value pair of strings for list box entries.
Namespace Developer
Public Class ListBoxItem
    Public Sub New()
    End Sub
    Public Property Text As String
    Public Property Value As String
End Class
End Namespace
