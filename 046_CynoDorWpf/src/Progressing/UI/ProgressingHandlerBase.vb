Imports System.ComponentModel
Imports System.Windows.Threading
Imports CynoDor.Wpf.Progressing.Model

Namespace Progressing.UI
''' <summary>
''' Base for every handler for a progressing
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ProgressingHandlerBase
    Implements IDisposable

#Region "Member Variables"

    'the progressing window to show progress
    Protected _ProgressingWindow As ProgressingWindowBase

    'for computing
    Private _disposedValue As Boolean

#End Region

#Region "Events"

    ''' <summary>
    ''' Eventhandler delegate for the Finished event
    ''' </summary>
    ''' <param name="sender">Instance which raised the event</param>
    ''' <param name="e">Event arguments</param>
    ''' <remarks></remarks>
    Public Delegate Sub FinishedEventHandler(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

    ''' <summary>
    ''' Event that is rised when the progressing is finished
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Finished As FinishedEventHandler

#End Region

#Region "Construcors"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal window As ProgressingWindowBase)
        ' Each handler takes over its window. Dispose and a successful run both close it.
        _ProgressingWindow = window

        ' Every close of the window raises Finished: success, Dispose, or the user closing an
        ' error window.
        AddHandler _ProgressingWindow.Closed, AddressOf ProgressingWindow_Closed
    End Sub

    ''' <summary>
    ''' Overloading constructor which initializes the worker too
    ''' </summary>
    ''' <param name="worker">The progressing worker base to be used</param>
    ''' <param name="confirmClosing">True, if the worker must be confirmed on closing</param>
    ''' <param name="allowCancel">True, if the progressing can be canceled</param>
    ''' <param name="waitForCompletion">True, if running the worker should result to a blocking the caller thread</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal window As ProgressingWindowBase, ByVal worker As ProgressingWorkerBase, Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
        ' This chains to the window constructor so the Closed handler is attached before any
        ' settings are stored.
        Me.New(window)

        Me.Worker = worker
        Me.ConfirmClosing = confirmClosing
        Me.AllowCancel = allowCancel
        Me.WaitForCompletion = waitForCompletion
    End Sub

#End Region

#Region " IDisposable Support "

    ''' <summary>
    ''' Closes the window
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a repeated Dispose do nothing further.
        If Not _disposedValue Then
            CloseWindow()
        End If

        _disposedValue = True
    End Sub

    ''' <summary>
    ''' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Member Properties"

    Private _Dispatcher As Dispatcher

    ''' <summary>
    ''' Dispatcher to dispatch the calls to erfull the threading model
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property Dispatcher As Dispatcher
        Get
            ' The dispatcher is taken from whichever thread first reads this property and is kept
            ' from then on. That first read must happen on the thread that owns the window, or the
            ' Invoke in CloseWindow and the wait loops target a different dispatcher.
            If IsNothing(_Dispatcher) Then _Dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
            Return _Dispatcher
        End Get
    End Property

    ''' <summary>
    ''' Worker that runs the actual work and provides the progressing with informations
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Worker As ProgressingWorkerBase


    ''' <summary>
    ''' True, if the worker must be confirmed on closing
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConfirmClosing As Boolean = False


    ''' <summary>
    ''' True, if the progressing can be canceled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AllowCancel As Boolean = False

    ''' <summary>
    ''' True, if running the worker should result to a blocking the caller thread
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WaitForCompletion As Boolean = False

    Private _FinishedEventArgs As RunWorkerCompletedEventArgs

    ''' <summary>
    ''' The arguments that are used when the worker has been finished
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property FinishedEventArgs As RunWorkerCompletedEventArgs
        Get
            ' This stays Nothing until RunWorkerCompleted has run. If the window closes earlier,
            ' Finished carries Nothing.
            Return _FinishedEventArgs
        End Get
        Set(value As RunWorkerCompletedEventArgs)
            _FinishedEventArgs = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs the worker and force a progressing window
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub RunAsync()

    Private Sub CloseWindow()
        ' The window may already be gone after an earlier close. In that case only the reference
        ' is cleared.
        If Not IsNothing(_ProgressingWindow) Then
            ' Invoke blocks until Close has run on the dispatcher thread.
            Dispatcher.Invoke(
                Sub()
                    _ProgressingWindow.Close()
                End Sub)
        End If
        ' The reference is cleared so that later Dispose or completion calls skip the Invoke.
        _ProgressingWindow = Nothing
    End Sub

    ''' <summary>
    ''' Raises the finished event
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseFinished()
        RaiseEvent Finished(Me, FinishedEventArgs)
    End Sub

    ''' <summary>
    ''' Closes the GUI if the worker has been finished
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The arguments are stored before closing, because the close raises Finished, which reads
        ' them.
        FinishedEventArgs = e
        ' Only an exception caught by DoWorking lands in Result. Any other result, including
        ' Nothing, is treated as success and closes the window.
        If TryCast(e.Result, Exception).IsNull Then
            CloseWindow()
        ElseIf Not IsNothing(_ProgressingWindow) Then
            ' if the result is not null, then this is an exception, that
            ' probably the user should know
            _ProgressingWindow.ViewModel.PrepareClosingByUser()
        End If
    End Sub

    ''' <summary>
    ''' Event if progressing wants to close
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ProgressingWindow_Closed(sender As Object, e As EventArgs)
        ' Every close path ends here, so Finished fires once per window close.
        RaiseFinished()
    End Sub

#End Region

End Class
End Namespace
