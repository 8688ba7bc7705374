' Animates a rectangle back and forth across a canvas as an endless progress indicator. A single
' looping storyboard first grows the rectangle to a fifth of the canvas width, then slides it
' across the canvas, then shrinks it back to nothing. The constructor starts the animation as soon
' as the markup parts exist.
Imports System.Windows
Imports System.Windows.Media.Animation

Namespace Progressing.UI

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Moving bar progress control.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class MovingBarOld

#Region "Constructor"

        Public Sub New()

            ' This must run before AnimateControl because myCanvas and myRectangle come from the
            ' markup and do not exist until it has run.
            Me.InitializeComponent()

            'Start the animation
            Me.AnimateControl()
        End Sub

#End Region

#Region "Private Methods"

        Private Sub AnimateControl()


            'Calculate the width of the rectangle
            Dim barLength = myCanvas.Width
            ' The bar is one fifth of the canvas. For example, a canvas 500 wide gives a rectangle
            ' 100 wide.
            Dim rectWidth = myCanvas.Width / 5
            myRectangle.Width = rectWidth

            'Define the animation story board
            Const AnimationDuration = 1500
            ' Evaluates to 1500 / 6 = 250 ms. It is both the grow and shrink duration and the
            ' delay before the move begins.
            Const CogStartDelay = AnimationDuration / 6

            Dim myStoryBoard As New Storyboard
            ' One cycle ends with its last child. The shrink runs from 1500 to 1750 ms and the
            ' move from 250 to 1750 ms, so the whole cycle repeats every 1750 ms.
            myStoryBoard.RepeatBehavior = RepeatBehavior.Forever

            'Create Grow Animation
            Dim grow As New DoubleAnimation(0, rectWidth, TimeSpan.FromMilliseconds(CogStartDelay))
            myStoryBoard.Children.Add(grow)
            Storyboard.SetTarget(grow, Me.myRectangle)
            Storyboard.SetTargetProperty(grow, New PropertyPath(FrameworkElement.WidthProperty))

            'Create Move Animation
            Dim move As New DoubleAnimation(0, barLength, TimeSpan.FromMilliseconds(AnimationDuration))
            ' The move waits for the grow to finish. It animates the left edge from 0 to the full
            ' canvas width, so the bar ends past the right edge.
            move.BeginTime = TimeSpan.FromMilliseconds(CogStartDelay)
            myStoryBoard.Children.Add(move)
            Storyboard.SetTarget(move, Me.myRectangle)
            ' Canvas.Left is an attached property, so it needs the parenthesised path syntax
            ' rather than a plain property name.
            Storyboard.SetTargetProperty(move, New PropertyPath("(Canvas.Left)"))

            'Create shrink animation
            Dim shrink As New DoubleAnimation(rectWidth, 0, TimeSpan.FromMilliseconds(CogStartDelay))
            myStoryBoard.Children.Add(shrink)
            ' The shrink starts at 1500 ms while the move is still running, so the bar narrows
            ' during its last 250 ms of travel.
            shrink.BeginTime = TimeSpan.FromMilliseconds(AnimationDuration)
            Storyboard.SetTarget(shrink, Me.myRectangle)
            Storyboard.SetTargetProperty(shrink, New PropertyPath(FrameworkElement.WidthProperty))

            'Begin the storyboard
            Me.myRectangle.BeginStoryboard(myStoryBoard)
        End Sub

#End Region

    End Class

End Namespace
