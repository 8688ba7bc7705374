' Common base for the progress window view models. It subscribes to the assigned worker's
' ProgressChanged event and leaves reading the reports to each subclass's worker_ProgressChanged.
' It owns the OK and cancel button state, the cancel command and the unsuccessful-end message that
' subclasses set. ConfirmClosing and AllowCancel drive the visibility of the OK and cancel
' buttons. Cancelling disables the cancel button and asks the worker to stop, and
' PrepareClosingByUser switches the buttons to the state for a dialog closed by the user.
Imports System.Linq.Expressions
Imports CynoDor.Wpf.Commands
Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.ViewModel

Namespace Progressing.Viewmodel
Public MustInherit Class ProgressingWindowModelBase
    Inherits ViewModelBase

#Region "Fields"

    Private _Worker As ProgressingWorkerBase
    Private _ConfirmClosing As Boolean
    Private _AllowCancel As Boolean
    ''' <summary>
    ''' Initially OK is disabled and cancel is enabled; both visibility flags start False until
    ''' ConfirmClosing or AllowCancel set them.
    ''' </summary>
    Private _IsEnabledOkButton As Boolean = False
    Private _IsVisibleOkButton As Boolean
    Private _IsEnabledCancelButton As Boolean = True
    Private _IsVisibleCancelButton As Boolean
    Private _CancelCommand As RelayCommand
    Private _UnsuccessfulMessage As String
    Private _IsVisibleUnsuccessfulMessage As Boolean

#End Region

#Region "Propertys"

    Public Property Worker() As ProgressingWorkerBase
        Get
            Return _Worker
        End Get
        Set(ByVal value As ProgressingWorkerBase)
            ' The handler is detached from the previous worker first, so a replaced worker no
            ' longer updates this model and assigning the same worker twice leaves a single
            ' subscription.
            If Not IsNothing(_Worker) Then RemoveHandler _Worker.ProgressChanged, AddressOf Me.worker_ProgressChanged
            _Worker = value
            If Not IsNothing(_Worker) Then
                AddHandler _Worker.ProgressChanged, AddressOf Me.worker_ProgressChanged
            End If
        End Set
    End Property

    Public Property ConfirmClosing() As Boolean
        Get
            Return _ConfirmClosing
        End Get
        Set(ByVal value As Boolean)
            _ConfirmClosing = value
            ' ConfirmClosing raises no notification of its own; the UI sees it only through
            ' IsVisibleOkButton.
            IsVisibleOkButton = value
        End Set
    End Property

    ''' <summary>
    ''' Abbrechen erlaubt
    ''' </summary>
    Public Property AllowCancel() As Boolean
        Get
            Return _AllowCancel
        End Get
        Set(ByVal value As Boolean)
            _AllowCancel = value
            IsVisibleCancelButton = value
        End Set
    End Property

    Public Property IsEnabledOkButton() As Boolean
        Get
            Return _IsEnabledOkButton
        End Get
        Set(ByVal value As Boolean)
            _IsEnabledOkButton = value
            RaisePropertyChanged("IsEnabledOkButton")
        End Set
    End Property

    Public Property IsVisibleOkButton() As Boolean
        Get
            Return _IsVisibleOkButton
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleOkButton = value
            RaisePropertyChanged("IsVisibleOkButton")
        End Set
    End Property

    Public Property IsEnabledCancelButton() As Boolean
        Get
            Return _IsEnabledCancelButton
        End Get
        Set(ByVal value As Boolean)
            _IsEnabledCancelButton = value
            RaisePropertyChanged("IsEnabledCancelButton")
        End Set
    End Property

    ''' <summary>
    ''' Anzeigen des Abbrechen-Buttons. Änderbar bis ProgressBarWindow geladen ist.
    ''' </summary>
    Public Property IsVisibleCancelButton() As Boolean
        Get
            Return _IsVisibleCancelButton
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleCancelButton = value
            RaisePropertyChanged("IsVisibleCancelButton")
        End Set
    End Property

    Public ReadOnly Property CancelCommand() As RelayCommand
        Get
            If _CancelCommand Is Nothing Then
                ' Created once on first access and reused, so bindings always get the same command
                ' instance.
                _CancelCommand = New RelayCommand(Sub() ExecuteCancelCommand())
            End If
            Return _CancelCommand
        End Get
    End Property

    Public Property UnsuccessfulMessage() As String
        Get
            Return _UnsuccessfulMessage
        End Get
        Set(ByVal value As String)
            _UnsuccessfulMessage = value
            ' Uses the expression overload of RaisePropertyChanged from ViewModelBase instead of a
            ' string name.
            RaisePropertyChanged(Function() UnsuccessfulMessage)
        End Set
    End Property

    Public Property IsVisibleUnsuccessfulMessage() As Boolean
        Get
            Return _IsVisibleUnsuccessfulMessage
        End Get
        Set(ByVal value As Boolean)
            _IsVisibleUnsuccessfulMessage = value
            RaisePropertyChanged("IsVisibleUnsuccessfulMessage")
        End Set
    End Property

#End Region

#Region "Methods"


    ''' <summary>
    ''' Annahme: Wird ein Dialog während der Ausführung des Workers durch den User geschlossen,
    ''' wird DialogResult von false gesetzt (entspricht cancel). Das kann geändert werden.
    ''' </summary>
    Public Overridable Sub PrepareClosingByUser()
        Me.IsEnabledOkButton = True
        Me.IsEnabledCancelButton = False
        ' The field is set directly, so the OK button's visibility is left as it is.
        _ConfirmClosing = False
    End Sub

    Private Sub ExecuteCancelCommand()
        Me.IsEnabledCancelButton = False
        ' Needs Worker to have been assigned before the command runs.
        _Worker.CancelAsync()
    End Sub

    ''' <summary>
    ''' Abarbeiten der vom Worker gemeldeten Änderungen
    ''' </summary>
    Protected MustOverride Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

#End Region

End Class
End Namespace
