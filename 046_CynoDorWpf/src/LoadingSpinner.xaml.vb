Namespace Controls
Public Class LoadingSpinner
    ''' <summary>
    ''' InitializeComponent loads the spinner's XAML-defined visuals. Code placed before it cannot
    ''' reach named elements.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
