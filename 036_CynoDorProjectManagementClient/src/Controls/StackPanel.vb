' Stack panel that paints its own vertical two-color gradient background in the constructor.
Imports System.Windows

Namespace Controls
Public Class StackPanel
    Inherits System.Windows.Controls.StackPanel

    Sub New()

        Dim gradientStops As System.Windows.Media.GradientStopCollection = New System.Windows.Media.GradientStopCollection()
        gradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.ColorConverter.ConvertFromString("#EAF3FB"), 0.0))

        gradientStops.Add(New System.Windows.Media.GradientStop(System.Windows.Media.ColorConverter.ConvertFromString("#9CB7D4"), 1))

        ' The points (0,0) and (0,1) are relative to the panel's bounds, so the gradient runs top
        ' to bottom at any size. As a local value it takes precedence over style setters.
        Me.Background = New System.Windows.Media.LinearGradientBrush(gradientStops, New Point(0, 0), New Point(0, 1))


    End Sub

End Class
End Namespace
