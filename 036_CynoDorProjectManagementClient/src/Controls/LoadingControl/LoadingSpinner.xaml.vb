' Code-behind for LoadingSpinner, which only loads its XAML layout.
Namespace Controls.LoadingControl
Partial Public Class LoadingSpinner
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
