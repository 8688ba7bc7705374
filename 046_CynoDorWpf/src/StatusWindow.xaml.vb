' Status window that forwards progress, status and error reports to a StatusWindowVM used as its
' data context. The view model is created on first use with the window's Dispatcher, and its
' Cancel event is raised again as the window's own Cancel event. Callers drive the window through
' its public Update and Report methods, which pass their arguments straight through.
Imports CynoDor.Wpf.ViewModel

Partial Public Class StatusWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Contract for a worker whose events match the window's public update methods parameter for
    ''' parameter. It also has Start, Cancel and a CancelUpdate flag.
    ''' </summary>
    Public Interface IStatusUpdater
        Event UpdateStatus(ByVal key As String, ByVal msg As String)
        Event UpdateStatusFinished(ByVal key As String)
        Event UpdateProgressBarMaximumCurrent(ByVal value As Integer)
        Event UpdateProgressBarValueCurrent(ByVal value As Integer)
        Event UpdateProgressBarMaximumAll(ByVal value As Integer)
        Event UpdateProgressBarValueAll(ByVal value As Integer)
        Event ReportError(ByVal key As String, ByVal ex As System.Exception, ByVal friendlyMessage As String)
        Property CancelUpdate() As Boolean
        Sub Cancel()
        Sub Start()
    End Interface

    Public Event Cancel()
    Public Sub New()
        Me.InitializeComponent()

        Try
            ' Reading ViewModel here builds it, so the data context is set before any update call
            ' arrives.
            Me.DataContext = Me.ViewModel
        Catch ex As System.Exception
            'No FallBack Error-Logging necessary
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private mViewModel As StatusWindowVM
    Private ReadOnly Property ViewModel As StatusWindowVM
        Get
            ' Creation and handler wiring happen together only once, so each view-model Cancel
            ' raises the window's Cancel exactly once.
            If mViewModel Is Nothing Then
                mViewModel = New StatusWindowVM(Me.Dispatcher)
                AddHandler mViewModel.Cancel, AddressOf Me.RaiseCancelEvent
            End If
            Return mViewModel
        End Get
    End Property
    Public ReadOnly Property HasErrors As Boolean
        Get
            Return Me.ViewModel.HasErrors
        End Get
    End Property
    Public Sub RaiseCancelEvent()
        RaiseEvent Cancel()
    End Sub
    Public Sub SwitchToErrorTab()
        Try
            ' The error tab is selected through the view model's property, and a failure is shown
            ' instead of thrown.
            Me.ViewModel.ErrorTabSelected = True
        Catch ex As System.Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Public Sub UpdateStatus(ByVal key As String, ByVal description As String)
        Me.ViewModel.UpdateStatus(key, description)
    End Sub
    Public Sub ReportError(ByVal key As String, ByVal ex As System.Exception, ByVal friendlyMessage As String)
        Me.ViewModel.ReportError(key, ex, friendlyMessage)
    End Sub
    Public Sub UpdateStatusFinished(ByVal key As String)
        Me.ViewModel.UpdateStatusFinished(key)
    End Sub
    Public Sub UpdateProgressBarMaximumCurrent(ByVal value As Integer)
        Me.ViewModel.UpdateProgressbarMaximumCurrent(value)
    End Sub
    Public Sub UpdateProgressBarValueCurrent(ByVal value As Integer)
        Me.ViewModel.UpdateProgressbarValueCurrent(value)
    End Sub
    Public Sub UpdateProgressBarMaximumAll(ByVal value As Integer)
        Me.ViewModel.UpdateProgressbarMaximumAll(value)
    End Sub
    Public Sub UpdateProgressBarValueAll(ByVal value As Integer)
        Me.ViewModel.UpdateProgressbarValueAll(value)
    End Sub


End Class
