Public Class LoadingSpinner
    Public Sub New()
    End Sub
End Class
