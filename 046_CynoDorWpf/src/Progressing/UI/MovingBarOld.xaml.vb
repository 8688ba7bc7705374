' Plays a rectangle sliding across a canvas in an endless loop, as a progress indicator of unknown
' length. It is started right after InitializeComponent, because myCanvas and myRectangle exist
' only once the markup has loaded.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes

Namespace Progressing.UI
Public Class MovingBarOld

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AnimateControl()
    End Sub

    Private Sub AnimateControl()
        Dim barStoryboard As New Storyboard()
        barStoryboard.RepeatBehavior = RepeatBehavior.Forever

        Dim cWidth As Double = myCanvas.Width
        ' The bar is a fifth of the canvas width, so a 200-wide canvas gives a 40-wide bar.
        Dim rWidth As Double = myCanvas.Width / 5

        myRectangle.Width = rWidth

        Dim firstAnimation As New DoubleAnimation(0, rWidth, TimeSpan.FromMilliseconds(250))
        barStoryboard.Children.Add(firstAnimation)
        Storyboard.SetTarget(firstAnimation, Me.myRectangle)
        Storyboard.SetTargetProperty(firstAnimation, New PropertyPath(Rectangle.WidthProperty))

        Dim secondAnimation As New DoubleAnimation(0, cWidth, TimeSpan.FromMilliseconds(1500))
        secondAnimation.BeginTime = TimeSpan.FromMilliseconds(250)
        barStoryboard.Children.Add(secondAnimation)
        Storyboard.SetTarget(secondAnimation, Me.myRectangle)
        Storyboard.SetTargetProperty(secondAnimation, New PropertyPath(("(Canvas.Left)")))

        ' Runs from 1500 to 1750 ms, as the slide ends. With a 200-wide canvas, one pass grows the
        ' bar 0→40, moves Left 0→200, shrinks it 40→0, then repeats.
        Dim thirdAnimation As New DoubleAnimation(rWidth, 0, TimeSpan.FromMilliseconds(250))
        barStoryboard.Children.Add(thirdAnimation)
        thirdAnimation.BeginTime = TimeSpan.FromMilliseconds(1500)
        Storyboard.SetTarget(thirdAnimation, Me.myRectangle)
        Storyboard.SetTargetProperty(thirdAnimation, New PropertyPath(Rectangle.WidthProperty))

        myRectangle.BeginStoryboard(barStoryboard)
    End Sub

End Class
End Namespace
