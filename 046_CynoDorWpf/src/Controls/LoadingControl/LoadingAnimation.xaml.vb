Imports System.Windows.Controls

Namespace Controls.LoadingControl
''' <summary>
''' Blocks and storyboard are declared in XAML; this class adds no logic.
''' </summary>
Public Class LoadingAnimation
    Inherits UserControl

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

End Class
End Namespace
