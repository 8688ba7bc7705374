' A WPF StackPanel whose constructor paints a vertical two-stop gradient background, running from
' the first colour at the top to the second at the bottom.
Imports System.Windows
Imports System.Windows.Media

Namespace Controls
Public Class StackPanel : Inherits System.Windows.Controls.StackPanel
    Public Sub New()
        Dim stops As New GradientStopCollection()
        stops.Add(New GradientStop(CType(ColorConverter.ConvertFromString("#EAF3FB"), Color), 0))
        stops.Add(New GradientStop(CType(ColorConverter.ConvertFromString("#9CB7D4"), Color), 1))
        Me.Background = New LinearGradientBrush(stops, New Point(0, 0), New Point(0, 1))
    End Sub
End Class
End Namespace
