Namespace Controls
Public Class LoadingScreen
    ''' <summary>
    ''' InitializeComponent builds the content declared in LoadingScreen.xaml. Without it the
    ''' control stays empty.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
