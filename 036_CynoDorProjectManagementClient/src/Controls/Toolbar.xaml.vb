Imports System.Windows

Namespace Controls
Public Class Toolbar
    Inherits System.Windows.Controls.ToolBar

    ''' <summary>
    ''' FindResource throws if ToolbarOverwriteStyle cannot be found from this element or the
    ''' application resources.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Style = FindResource("ToolbarOverwriteStyle")

    End Sub

    Private Sub Toolbar_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.Style = FindResource("ToolbarOverwriteStyle")
    End Sub
End Class
End Namespace
