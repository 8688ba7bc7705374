Namespace Controls.LoadingControl

Partial Public Class LoadingAnimation
    ''' <summary>
    ''' Eighteen blocks at 20° steps, each 0.05 fainter. The canvas turns once every 1.5 seconds,
    ''' starting on Loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
End Namespace
