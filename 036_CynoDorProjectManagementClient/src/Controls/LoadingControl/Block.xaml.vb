' Code-behind for the Block control, which only loads its XAML.
Namespace Controls.LoadingControl
Partial Public Class Block
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
