' Handlers that pair a worker with a fresh progress window. The two step handlers use a
' StepWindow, and the bar handler uses a ProgressBarWindow. Each RunAsync copies the handler's
' options onto the window, shows it, subscribes the base Worker_RunWorkerCompleted, and starts the
' worker. When WaitForCompletion is set, it then blocks its caller while keeping the dispatcher
' pumping until the worker stops being busy. The window receives the worker and its settings
' before the worker starts, so its first report already meets a configured window.
Imports System.Threading
Imports System.Windows.Threading
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel

Namespace Progressing.UI

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' DynamicStepWindowHandler class
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class DynamicStepWindowHandler

        Inherits ProgressingHandlerBase

        ''' <summary>
        ''' This constructor leaves Worker unset. It has to be assigned before RunAsync, which uses
        ''' it directly.
        ''' </summary>
        Public Sub New()
            MyBase.New(New StepWindow)
        End Sub

        Public Sub New(ByVal worker As DynamicStepWorkerBase, Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
            MyBase.New(New StepWindow, worker, confirmClosing, allowCancel, waitForCompletion)
        End Sub

        ''' <summary>
        ''' A typed view of the base ProgressingWindow. Replacing it after RunAsync does not affect
        ''' the window already shown.
        ''' </summary>
        Public Property StepWindow() As StepWindow
            Get
                Return ProgressingWindow
            End Get
            Set(ByVal value As StepWindow)
                ProgressingWindow = value
            End Set
        End Property

        Public Overrides Sub RunAsync()

            ' The window takes the worker and options before Show and before RunWorkerAsync, so no
            ' progress report can arrive before the window has them.
            Me.StepWindow.Worker = Me.Worker
            Me.StepWindow.AllowCancel = Me.AllowCancel
            Me.StepWindow.ConfirmClosing = Me.ConfirmClosing

            Me.StepWindow.Show()

            AddHandler Me.Worker.RunWorkerCompleted, AddressOf Me.Worker_RunWorkerCompleted
            Me.Worker.RunWorkerAsync()

            If Me.WaitForCompletion Then
                'Waiting until process is completed
                While Me.Worker.IsBusy
                    ' Invoking an empty action at Background priority from the UI thread first
                    ' runs pending dispatcher work of higher priority. This keeps the window
                    ' rendering and receiving reports while RunAsync blocks. The 100 ms sleep
                    ' limits the loop to about ten checks a second.
                    Me.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                                   End Sub))
                    Thread.Sleep(100)
                End While
            End If

        End Sub

    End Class

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' FixedStepWindowHandler class
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class FixedStepWindowHandler

        Inherits ProgressingHandlerBase

        Public Sub New()
            MyBase.New(New StepWindow)
        End Sub

        ''' <summary>
        ''' Identical in behaviour to DynamicStepWindowHandler. Only the worker type differs.
        ''' </summary>
        Public Sub New(ByVal worker As FixedStepWorkerBase, Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
            MyBase.New(New StepWindow, worker, confirmClosing, allowCancel, waitForCompletion)
        End Sub

        Public Property StepWindow() As StepWindow
            Get
                Return ProgressingWindow
            End Get
            Set(ByVal value As StepWindow)
                ProgressingWindow = value
            End Set
        End Property

        Public Overrides Sub RunAsync()

            Me.StepWindow.Worker = Me.Worker
            Me.StepWindow.AllowCancel = Me.AllowCancel
            Me.StepWindow.ConfirmClosing = Me.ConfirmClosing

            Me.StepWindow.Show()

            AddHandler Me.Worker.RunWorkerCompleted, AddressOf Me.Worker_RunWorkerCompleted
            Me.Worker.RunWorkerAsync()

            If Me.WaitForCompletion Then
                'Waiting until process is completed
                While Me.Worker.IsBusy
                    ' This pumps the dispatcher in the same way as the dynamic handler, so the
                    ' step list keeps updating while the caller waits.
                    Me.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                                   End Sub))
                    Thread.Sleep(100)
                End While
            End If

        End Sub

    End Class

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ProgressBarWindowHandler class
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ProgressBarWindowHandler

        Inherits ProgressingHandlerBase

        Public Sub New()
            MyBase.New(New ProgressBarWindow)
        End Sub

        Public Sub New(ByVal worker As ProgressBarWorkerBase, ByVal maxNumberOfBars As Integer, ByVal style As ProgressValueStyle, Optional ByVal confirmClosing As Boolean = False, Optional ByVal allowCancel As Boolean = False, Optional ByVal waitForCompletion As Boolean = False)
            MyBase.New(New ProgressBarWindow, worker, confirmClosing, allowCancel, waitForCompletion)
            Me.MaxNumberOfBars = maxNumberOfBars
            ' Both values stay on the handler until RunAsync copies them to the window.
            Me.ValueStyle = style
        End Sub

        ''' <summary>
        ''' This is read only in RunAsync, so later changes do not reach a window already running.
        ''' </summary>
        Public Property ValueStyle() As ProgressValueStyle

        Public Property MaxNumberOfBars() As Integer

        Public Property ProgressBarWindow() As ProgressBarWindow
            Get
                Return ProgressingWindow
            End Get
            Set(ByVal value As ProgressBarWindow)
                ProgressingWindow = value
            End Set
        End Property

        Public Overrides Sub RunAsync()

            Me.ProgressBarWindow.Worker = Me.Worker
            Me.ProgressBarWindow.AllowCancel = Me.AllowCancel
            Me.ProgressBarWindow.ConfirmClosing = Me.ConfirmClosing
            ' The cap and style must reach the window before the worker starts, because each
            ' StartProgressBar report reads them when it creates a level.
            Me.ProgressBarWindow.MaxNumberOfBars = Me.MaxNumberOfBars
            Me.ProgressBarWindow.ValueStyle = Me.ValueStyle

            Me.ProgressBarWindow.Show()

            AddHandler Me.Worker.RunWorkerCompleted, AddressOf Me.Worker_RunWorkerCompleted
            Me.Worker.RunWorkerAsync()

            If Me.WaitForCompletion Then
                'Waiting until process is completed
                While Me.Worker.IsBusy
                    Me.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                                   End Sub))
                    Thread.Sleep(100)
                End While
            End If
        End Sub

    End Class

End Namespace
