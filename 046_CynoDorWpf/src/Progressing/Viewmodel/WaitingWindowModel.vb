' Drives a waiting window with a moving bar and a text that the worker replaces through
' change-text reports. A finish report carrying a text turns the window into a message view: the
' bar, the progress text and the cancel button are switched off, and the OK button is shown for
' confirmation. A finish report without text changes nothing here. Closing by the user also hides
' the bar.
Imports CynoDor.Wpf.Progressing.Model

Namespace Progressing.Viewmodel
Public Class WaitingWindowModel
    Inherits ProgressingWindowModelBase

#Region "Fields"

    Private _ProgressText As String
    ''' <summary>
    ''' Text and moving bar stay visible until a finish message or a user close hides them.
    ''' </summary>
    Private _IsVisibleProgressText As Boolean = True
    Private _IsVisibleMovingBar As Boolean = True

#End Region

#Region "Public Properties"

    Public Property ProgressText() As String
        Get
            Return _ProgressText
        End Get
        Set(ByVal value As String)
            _ProgressText = value
            RaisePropertyChanged("ProgressText")
        End Set
    End Property

    Public Property IsVisibleProgressText() As Boolean
        Get
            Return _IsVisibleProgressText
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleProgressText = value
            RaisePropertyChanged("IsVisibleProgressText")
        End Set
    End Property

    Public Property IsVisibleMovingBar() As Boolean
        Get
            Return _IsVisibleMovingBar
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleMovingBar = value
            RaisePropertyChanged("IsVisibleMovingBar")
        End Set
    End Property

#End Region

#Region "Methods"

    Public Overrides Sub PrepareClosingByUser()
        ' Base button handling runs first, then the bar is hidden.
        MyBase.PrepareClosingByUser()
        Me.IsVisibleMovingBar = False
    End Sub

    Protected Overrides Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Dim progressInfo As ProgressInfo = TryCast(e.UserState, ProgressInfo)
        If Not IsNothing(progressInfo) Then
            Select Case progressInfo.MessageType
                Case ProgressMessageTypes.ChangeWaitingText
                    ' The description is passed on as it is, so a Nothing description sets the
                    ' text to Nothing.
                    Me.ProgressText = progressInfo.Description
                Case ProgressMessageTypes.FinishWaiting
                    If Not String.IsNullOrEmpty(progressInfo.Description) Then
                        'Message zur Warnung, Fehler oder Aufforderung
                        Me.UnsuccessfulMessage = progressInfo.Description
                        Me.IsVisibleUnsuccessfulMessage = True
                        Me.IsVisibleMovingBar = False
                        Me.IsEnabledCancelButton = False
                        Me.IsVisibleProgressText = False
                        Me.ConfirmClosing = True
                    End If
            End Select
        End If
    End Sub

#End Region

End Class
End Namespace
