Public Class MainWindow

    Public Sub New()
        InitializeComponent()
        ' Fügen Sie Ihren Konstruktorcode unterhalb dieser Zeile ein.
    End Sub

End Class
