' Handler that configures and shows a WaitingWindow for a waiting worker and then starts the
' worker. Settings given to the constructor are held on the handler and copied onto the window
' only in RunAsync.
Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.Progressing.Viewmodel

Namespace Progressing.UI
Public Class WaitingWindowHandler
    Inherits ProgressingHandlerBase

    Public Sub New()
        MyBase.New(New WaitingWindow())
    End Sub

    Public Sub New(ByVal worker As WaitingWorkerBase, ByVal title As String, Optional ByVal confirmClosing As Boolean = False, Optional allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
        MyBase.New(New WaitingWindow, worker, confirmClosing, allowCancel, waitForCompletion)

        Me.Title = title
    End Sub

    Public Property Title As String

    Public Property WaitingWindow As WaitingWindow
        Get
            Return _ProgressingWindow
        End Get
        Set(value As WaitingWindow)
            _ProgressingWindow = value
        End Set
    End Property

    Public Overrides Sub RunAsync()
        WaitingWindow.Worker = Worker
        WaitingWindow.WaitingTitle = Title
        WaitingWindow.AllowCancel = AllowCancel
        WaitingWindow.ConfirmClosing = ConfirmClosing

        WaitingWindow.Show()

        ' Subscribing before RunWorkerAsync means the completion event is attached before the
        ' worker can raise it.
        AddHandler Worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
        Worker.RunWorkerAsync()

        ' Blocks the caller until the worker finishes while still pumping the dispatcher. Each
        ' synchronous Invoke of an empty action at ApplicationIdle lets pending rendering and
        ' input run first.
        If WaitForCompletion Then
            While Worker.IsBusy
                Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.ApplicationIdle, New Action(Sub() Return))
            End While
        End If
    End Sub
End Class
End Namespace
