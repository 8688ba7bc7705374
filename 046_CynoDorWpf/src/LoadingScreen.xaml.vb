Public Class LoadingScreen
    Public Sub New()
    End Sub

End Class
