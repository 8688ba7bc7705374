' A window that shows a stack of progress bars. Its view model is a ProgressBarWindowModel,
' created through the CreateViewModel override. It passes ValueStyle and MaxNumberOfBars through
' to that model.
Imports System.Windows.Controls
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel
Imports CynoDor.UpdateBaseLib.Progressing.UI

Namespace Progressing.UI

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ProgressBarWindow class
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ProgressBarWindow

        Inherits ProgressingWindowBase

#Region "Properties"

        Public Property ValueStyle() As ProgressValueStyle
            Get
                ' The cast holds because CreateViewModel below always supplies a
                ' ProgressBarWindowModel.
                Return DirectCast(Me.ViewModel, ProgressBarWindowModel).ValueStyle
            End Get
            Set(ByVal value As ProgressValueStyle)
                DirectCast(Me.ViewModel, ProgressBarWindowModel).ValueStyle = value
            End Set
        End Property

        ''' <summary>
        ''' This limit is read by the model each time a bar is started. It must be set before the
        ''' worker reports, or the early bars use the old value.
        ''' </summary>
        Public Property MaxNumberOfBars() As Integer
            Get
                Return DirectCast(Me.ViewModel, ProgressBarWindowModel).MaxNumberOfBars
            End Get
            Set(ByVal value As Integer)
                DirectCast(Me.ViewModel, ProgressBarWindowModel).MaxNumberOfBars = value
            End Set
        End Property

#End Region

#Region "Constructor"

        Public Sub New()

            'Let windows initialize its components
            Me.InitializeComponent()

        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Function CreateViewModel() As ProgressingWindowModelBase
            Return New ProgressBarWindowModel()
        End Function

#End Region

#Region "Events"

        Private Sub LevelList_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LevelList.SelectionChanged
            ' Resetting to -1 undoes every selection, so the list only displays levels. The second
            ' SelectionChanged this raises finds nothing selected and changes nothing.
            Me.LevelList.SelectedIndex = -1
        End Sub

#End Region

    End Class

End Namespace
