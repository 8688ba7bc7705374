Imports System.Windows.Threading
Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.Progressing.Viewmodel

Namespace Progressing.UI
Public Class ProgressBarWindowHandler
    Inherits ProgressingHandlerBase

#Region "Constructors"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Each handler instance gets a fresh window. The base constructor hooks its Closed event.
        MyBase.New(New ProgressBarWindow)
    End Sub

    ''' <summary>
    ''' Overloading constructor which initializes the worker too
    ''' </summary>
    ''' <param name="worker">The progressing worker base to be used</param>
    ''' <param name="maxNumberOfBars">The maximum number of bars to display</param>
    ''' <param name="style">The style of value of the control</param>
    ''' <param name="confirmClosing">True, if the worker must be confirmed on closing</param>
    ''' <param name="allowCancel">True, if the progressing can be canceled</param>
    ''' <param name="waitForCompletion">True, if running the worker should result to a blocking the caller thread</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal worker As ProgressBarWorkerBase, ByVal maxNumberOfBars As Integer, ByVal style As Viewmodel.ProgressValueStyle, Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
        MyBase.New(New ProgressBarWindow, worker, confirmClosing, allowCancel, waitForCompletion)

        ' These are only stored here and reach the window in RunAsync.
        Me.MaxNumberOfBars = maxNumberOfBars
        Me.ValueStyle = style
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The style of value of the control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValueStyle As ProgressValueStyle


    ''' <summary>
    ''' The maximum number of bars to display
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxNumberOfBars As Integer


    ''' <summary>
    ''' Shortcut for the progressing window
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProgressBarWindow As ProgressBarWindow
        Get
            ' This reads the shared base field. Closed was hooked only for the window given to the
            ' constructor.
            Return _ProgressingWindow
        End Get
        Set(value As ProgressBarWindow)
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
        ProgressBarWindow.Worker = Worker
        ProgressBarWindow.AllowCancel = AllowCancel
        ProgressBarWindow.ConfirmClosing = ConfirmClosing

        ' The bar count and value style are pushed on every RunAsync. Changes made after Show
        ' reach the window only on the next RunAsync.
        ProgressBarWindow.MaxNumberOfBars = MaxNumberOfBars
        ProgressBarWindow.ValueStyle = ValueStyle

        ProgressBarWindow.Show()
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
