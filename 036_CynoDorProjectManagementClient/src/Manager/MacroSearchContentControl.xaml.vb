' Code-behind for a content control whose constructor only loads its XAML layout.
Namespace Manager

Public Class MacroSearchContentControl
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
