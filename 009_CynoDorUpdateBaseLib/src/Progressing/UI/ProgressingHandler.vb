' Connects a background worker to its progress window. A handler is built around a window and
' hooks its Closed event. RunAsync configures and shows the window, subscribes to the worker's
' completion and starts the worker. On a normal result the window is closed; on an exception
' result it stays open for the user. However the window closes, Finished is raised with the
' completion arguments captured earlier.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel


Namespace Progressing.UI
Public MustInherit Class ProgressingHandlerBase
    Implements IDisposable

    Protected ProgressingWindow As ProgressingWindowBase
    ''' <summary>
    ''' Raised from the window's Closed event. Its arguments are Nothing if the window closed before
    ''' the worker completed.
    ''' </summary>
    Public Event Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    Private _disposedValue As Boolean

#Region " Private "
    Private _dispatcher As Dispatcher
#End Region

#Region "      Konstruktoren"

    Public Sub New(ByVal window As ProgressingWindowBase)
        ProgressingWindow = window
        AddHandler ProgressingWindow.Closed, AddressOf ProgressingWindow_Closed
    End Sub

    Public Sub New(ByVal window As ProgressingWindowBase, ByVal worker As ProgressingWorkerBase,
                   Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False,
                   Optional ByVal waitForCompletion As Boolean = False)
        Me.New(window)
        Me.Worker = worker
        Me.ConfirmClosing = confirmClosing
        Me.AllowCancel = allowCancel
        Me.WaitForCompletion = waitForCompletion
    End Sub
#End Region

#Region " IDisposable "
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in die Dispose(ByVal disposing As Boolean)-Methode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            ' Closes the window at most once; later Dispose calls only set the flag again.
            Me.CloseWindow()
        End If
        Me._disposedValue = True
    End Sub
#End Region

#Region " Properties "
    Protected ReadOnly Property Dispatcher As Dispatcher
        Get
            If IsNothing(_dispatcher) Then
                ' Captured from the thread that first reads this property, so that first read must
                ' happen on the window's thread for the Invoke in CloseWindow to reach it.
                _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
            End If
            Return _dispatcher
        End Get
    End Property

    Public Property Worker As ProgressingWorkerBase

    Public Property ConfirmClosing As Boolean = False
    Public Property AllowCancel As Boolean = False
    Public Property WaitForCompletion As Boolean = False

    Private Property FinishedEventArgs As RunWorkerCompletedEventArgs
#End Region

#Region " Public "

    Private Sub CloseWindow()
        If Not IsNothing(Me.ProgressingWindow) Then
            ' Invoke marshals the close to the captured dispatcher and blocks until it runs. The
            ' window's own Close may still keep it open when ConfirmClosing is set.
            Me.Dispatcher.Invoke(Sub()
                                     Me.ProgressingWindow.Close()
                                 End Sub)
        End If
        ' Cleared even if the window stayed open, so later CloseWindow or Dispose calls no longer
        ' touch it.
        Me.ProgressingWindow = Nothing
    End Sub

#End Region

    Public MustOverride Sub RunAsync()

    Public Sub RaiseFinished()
        RaiseEvent Finished(Me, FinishedEventArgs)
    End Sub

#Region " WorkerEvents "
    Protected Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Me.FinishedEventArgs = e
        ' TryCast gives Nothing when Result is not an Exception. A normal result therefore closes
        ' the window, while a caught exception leaves it open and asks the view model to let the
        ' user close it.
        If ObjectExtensions.IsNull(TryCast(e.Result, Exception)) Then
            Me.CloseWindow()
        ElseIf Not IsNothing(Me.ProgressingWindow) Then
            Me.ProgressingWindow.ViewModel.PrepareClosingByUser()
        End If
    End Sub

    Private Sub ProgressingWindow_Closed(sender As Object, e As EventArgs)
        Me.RaiseFinished()
    End Sub
#End Region

End Class

Public Class WaitingWindowHandler
    Inherits ProgressingHandlerBase

    Public Sub New()
        MyBase.New(New WaitingWindow)
    End Sub

    Public Sub New(ByVal worker As WaitingWorkerBase, ByVal title As String,
                   Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False,
                   Optional ByVal waitForCompletion As Boolean = False)
        MyBase.New(New WaitingWindow, worker, confirmClosing, allowCancel, waitForCompletion)
        Me.Title = title
    End Sub


    Public Property Title As String
    Public Property WaitingWindow As WaitingWindow
        Get
            Return DirectCast(Me.ProgressingWindow, WaitingWindow)
        End Get
        Set(ByVal value As WaitingWindow)
            ' Replaces only the reference. The Closed handler hooked in the base constructor stays
            ' on the previous window.
            Me.ProgressingWindow = value
        End Set
    End Property

    Public Overrides Sub RunAsync()
        ' The handler's settings are copied to the window before Show, so they apply from its
        ' first display.
        Me.WaitingWindow.Worker = Me.Worker
        Me.WaitingWindow.WaitingTitle = Me.Title
        Me.WaitingWindow.AllowCancel = Me.AllowCancel
        Me.WaitingWindow.ConfirmClosing = Me.ConfirmClosing
        Me.WaitingWindow.Show()
        ' Subscribed before RunWorkerAsync, so the completion event cannot be missed.
        AddHandler Me.Worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted
        Me.Worker.RunWorkerAsync()
        If Me.WaitForCompletion Then
            ' Worker.IsBusy here is the shadowed flag, which the window's Close clears, so this
            ' loop waits for the window to close rather than for DoWork to end. The empty Invoke
            ' at ApplicationIdle pumps pending dispatcher work, keeping the UI responsive while
            ' polling.
            While Me.Worker.IsBusy
                Me.Dispatcher.Invoke(DispatcherPriority.ApplicationIdle, New Action(Sub()
                                                                                     End Sub))
            End While
        End If
    End Sub
End Class


End Namespace
