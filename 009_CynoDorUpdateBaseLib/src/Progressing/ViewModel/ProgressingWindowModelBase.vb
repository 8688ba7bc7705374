' Base view model for progress windows, holding a worker, button state and a failure message.
' Setting Worker moves the ProgressChanged subscription to the new worker, and each report is
' passed to the subclass's Worker_ProgressChanged. ConfirmClosing and AllowCancel also set whether
' the OK and Cancel buttons are visible. CancelCommand disables Cancel and asks the worker to
' cancel. PrepareClosingByUser switches the buttons into their end state once the work is over.
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.SharedUI.Commands

Namespace Progressing.ViewModel
Public MustInherit Class ProgressingWindowModelBase
  Inherits SharedUI.ViewModel.ViewModelBase

#Region "Constructor"

  Protected Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Members"

  Private _worker As ProgressingWorkerBase
  Private _confirmClosing As Boolean
  Private _allowCancel As Boolean
  ''' <summary>
  ''' OK starts disabled and Cancel enabled; PrepareClosingByUser reverses both.
  ''' </summary>
  Private _isEnabledOkButton As Boolean = False
  Private _isVisibleOkButton As Boolean
  Private _isEnabledCancelButton As Boolean = True
  Private _isVisibleCancelButton As Boolean
  Private _cancelCommand As RelayCommand
  Private _unsuccessfulMessage As String
  Private _isVisibleUnsuccessfulMessage As Boolean

#End Region

#Region "Properties"

  Public Property Worker() As ProgressingWorkerBase
    Get
      Return _worker
    End Get
    Set(ByVal value As ProgressingWorkerBase)
      ' Unhooks the previous worker first, so that its later reports do not reach this model and
      ' are not handled twice.
      If Not IsNothing(_worker) Then
        RemoveHandler _worker.ProgressChanged, AddressOf Worker_ProgressChanged
      End If

      _worker = value

      If Not IsNothing(_worker) Then
        AddHandler _worker.ProgressChanged, AddressOf Worker_ProgressChanged
      End If
    End Set
  End Property

  Public Property ConfirmClosing() As Boolean
    Get
      Return _confirmClosing
    End Get
    Set(ByVal value As Boolean)
      _confirmClosing = value
      ' Setting this property also shows or hides the OK button, overriding any earlier
      ' IsVisibleOkButton value.
      IsVisibleOkButton = value
    End Set
  End Property

  Public Property AllowCancel() As Boolean
    Get
      Return _allowCancel
    End Get
    Set(ByVal value As Boolean)
      _allowCancel = value
      IsVisibleCancelButton = value
    End Set
  End Property

  Public Property IsEnabledOkButton() As Boolean
    Get
      Return _isEnabledOkButton
    End Get
    Set(ByVal value As Boolean)
      _isEnabledOkButton = value
      RaisePropertyChanged("IsEnabledOkButton")
    End Set
  End Property

  Public Property IsVisibleOkButton() As Boolean
    Get
      Return _isVisibleOkButton
    End Get
    Set(ByVal value As Boolean)
      _isVisibleOkButton = value
      RaisePropertyChanged("IsVisibleOkButton")
    End Set
  End Property

  Public Property IsEnabledCancelButton() As Boolean
    Get
      Return _isEnabledCancelButton
    End Get
    Set(ByVal value As Boolean)
      _isEnabledCancelButton = value
      RaisePropertyChanged("IsEnabledCancelButton")
    End Set
  End Property

  Public Property IsVisibleCancelButton() As Boolean
    Get
      Return _isVisibleCancelButton
    End Get
    Set(ByVal value As Boolean)
      _isVisibleCancelButton = value
      RaisePropertyChanged("IsVisibleCancelButton")
    End Set
  End Property

  Public ReadOnly Property CancelCommand() As RelayCommand
    Get
      ' Created on first access and then reused, so every binding gets the same command instance.
      If _cancelCommand Is Nothing Then
        _cancelCommand = New RelayCommand(AddressOf Me.ExecuteCancelCommand)
      End If
      Return _cancelCommand
    End Get
  End Property

  Public Property UnsuccessfulMessage() As String
    Get
      Return _unsuccessfulMessage
    End Get
    Set(ByVal value As String)
      _unsuccessfulMessage = value
      ' Uses the lambda overload, which names the property without a literal string.
      RaisePropertyChanged(Function() UnsuccessfulMessage)
    End Set
  End Property

  Public Property IsVisibleUnsuccessfulMessage() As Boolean
    Get
      Return _isVisibleUnsuccessfulMessage
    End Get
    Set(ByVal value As Boolean)
      _isVisibleUnsuccessfulMessage = value
      RaisePropertyChanged("IsVisibleUnsuccessfulMessage")
    End Set
  End Property

#End Region

#Region "Methods: Do"

  Public Overridable Sub PrepareClosingByUser()
    IsEnabledOkButton = True
    IsEnabledCancelButton = False
    ' Writes the field rather than the property, so the OK button stays visible while the
    ' confirmation flag is cleared.
    _confirmClosing = False
  End Sub

  Private Sub ExecuteCancelCommand()
    IsEnabledCancelButton = False
    ' Throws a NullReferenceException if Worker was never set.
    _worker.CancelAsync()
  End Sub

#End Region

#Region "Methods: Child Notifications"

  ''' <summary>
  ''' Receives every report from the current worker; subclasses decide what each report means.
  ''' </summary>
  Protected MustOverride Sub Worker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

#End Region

End Class
End Namespace
