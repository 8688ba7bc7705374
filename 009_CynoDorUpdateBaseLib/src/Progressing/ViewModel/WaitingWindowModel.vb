' View model for the waiting window: a text line and a moving bar that change in response to the
' worker's ProgressInfo reports.
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.SharedUI.Commands

Namespace Progressing.ViewModel
Public Class WaitingWindowModel
  Inherits ProgressingWindowModelBase

#Region "Constructor"

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Members"

  Private _progressText As String
  ''' <summary>
  ''' The text and the moving bar are visible until a failure or closing hides them.
  ''' </summary>
  Private _isVisibleProgressText As Boolean = True
  Private _isVisibleMovingBar As Boolean = True

#End Region

#Region "Properties"

  Public Property ProgressText() As String
    Get
      Return _progressText
    End Get
    Set(value As String)
      _progressText = value
      RaisePropertyChanged("ProgressText")
    End Set
  End Property

  Public Property IsVisibleProgressText() As Boolean
    Get
      Return _isVisibleProgressText
    End Get
    Set(ByVal value As Boolean)
      _isVisibleProgressText = value
      RaisePropertyChanged("IsVisibleProgressText")
    End Set
  End Property

  Public Property IsVisibleMovingBar() As Boolean
    Get
      Return _isVisibleMovingBar
    End Get
    Set(ByVal value As Boolean)
      _isVisibleMovingBar = value
      RaisePropertyChanged("IsVisibleMovingBar")
    End Set
  End Property

#End Region

#Region "Methods: Do"

  Public Overrides Sub PrepareClosingByUser()
    MyBase.PrepareClosingByUser()
    ' The bar stops showing activity once the work is over.
    IsVisibleMovingBar = False
  End Sub

#End Region

#Region "Methods: Child Notifications"

  Protected Overrides Sub Worker_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs)
    ' Reports whose UserState is not a ProgressInfo are ignored.
    Dim info As ProgressInfo = TryCast(e.UserState, ProgressInfo)
    If Not IsNothing(info) Then
      ' Какой вид работ следует выполнить?
      Select Case info.MessageType
        Case ProgressMessageTypes.ChangeWaitingText
          ' В окне ожидания измените текст сообщения на тот, который указан в info.Description.
          ProgressText = info.Description

        Case ProgressMessageTypes.FinishWaiting
          ' В окне ожидания отобразите неудачный результат. Информацию содержит info.Description.
          If Not String.IsNullOrEmpty(info.Description) Then
            UnsuccessfulMessage = info.Description
            IsVisibleUnsuccessfulMessage = True
            IsVisibleMovingBar = False
            IsEnabledCancelButton = False
            IsVisibleProgressText = False
            ' Through the base setter, this also shows the OK button, so the user must confirm the
            ' failure before closing.
            ConfirmClosing = True
          End If

      End Select
    End If

  End Sub

#End Region

End Class
End Namespace
