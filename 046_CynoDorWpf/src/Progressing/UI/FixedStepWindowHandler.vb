Imports System.Windows.Threading
Imports CynoDor.Wpf.Progressing.Model

Namespace Progressing.UI
Public Class FixedStepWindowHandler
    Inherits ProgressingHandlerBase

#Region "Constructors"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' This handler uses the same StepWindow as the dynamic handler; only the worker type
        ' differs.
        MyBase.New(New StepWindow)
    End Sub

    ''' <summary>
    ''' Overloading constructor which initializes the worker too
    ''' </summary>
    ''' <param name="worker">The progressing worker base to be used</param>
    ''' <param name="confirmClosing">True, if the worker must be confirmed on closing</param>
    ''' <param name="allowCancel">True, if the progressing can be canceled</param>
    ''' <param name="waitForCompletion">True, if running the worker should result to a blocking the caller thread</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal worker As FixedStepWorkerBase, Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
        ' Each handler instance gets a fresh window. The base constructor hooks its Closed event.
        MyBase.New(New StepWindow, worker, confirmClosing, allowCancel, waitForCompletion)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Shortcut for the progressing window
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StepWindow As StepWindow
        Get
            ' This reads the shared base field. Closed was hooked only for the window given to the
            ' constructor.
            Return _ProgressingWindow
        End Get
        Set(value As StepWindow)
            _ProgressingWindow = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Displays an window for progressing
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RunAsync()
        ' The settings are copied before Show, so the window has them when it first appears.
        StepWindow.Worker = Worker
        StepWindow.AllowCancel = AllowCancel
        StepWindow.ConfirmClosing = ConfirmClosing

        StepWindow.Show()
        ' The handler is attached before RunWorkerAsync, so completion cannot be missed. Each
        ' RunAsync call adds one more handler.
        AddHandler Worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted

        Worker.RunWorkerAsync()

        'we need to wait for the completion of the base worker
        If WaitForCompletion Then
            ' The loop pumps queued dispatcher work at Background priority, so the window keeps
            ' rendering and the completion handler can run while the caller is held here. Sleep
            ' limits polling to about ten times a second.
            While Worker.IsBusy
                'DoEvents
                Dispatcher.Invoke(DispatcherPriority.Background, New Action(Function() Nothing))
                Threading.Thread.Sleep(100)
            End While
        End If
    End Sub

#End Region

End Class
End Namespace
