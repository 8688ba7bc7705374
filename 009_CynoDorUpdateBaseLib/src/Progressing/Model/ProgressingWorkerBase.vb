' Defines the progress message passed between background workers and the windows that show them. A
' ProgressingWorkerBase subclass runs DoWorking on a BackgroundWorker thread and builds
' ProgressInfo objects whose ProgressMessageTypes value says which fields matter. It reports them
' as ProgressChanged user state, or hands them to another worker when a pass-through object is
' set. An exception thrown by the work is caught and stored as the worker's Result rather than
' raised.
Imports System.ComponentModel
Imports System.Windows.Threading


Namespace Progressing.Model
''' <summary>
''' Each constructor fills only the fields its message type needs, and the rest keep Nothing or 0,
''' so consumers must read fields according to MessageType.
''' </summary>
Public Class ProgressInfo
    Private _MessageType As ProgressMessageTypes
    Private _Description As String
    Private _Descriptions As List(Of String)
    Private _Maximum As Integer
    Private _Value As Integer
    Private _Error As Exception

    Public Sub New(ByVal type As ProgressMessageTypes, ByVal description As String)
        Me.MessageType = type
        Me.Description = description
    End Sub

    Public Sub New(ByVal type As ProgressMessageTypes, ByVal descriptions As List(Of String))
        Me.MessageType = type
        Me.Descriptions = descriptions
    End Sub

    Public Sub New(ByVal type As ProgressMessageTypes, ByVal ex As Exception)
        Me.MessageType = type
        Me.Error = ex
    End Sub

    Public Sub New(ByVal type As ProgressMessageTypes, ByVal maximum As Integer, ByVal description As String)
        ' Chains to the description constructor, so a StartProgressBar message carries both the
        ' caption and Maximum.
        Me.New(type, description)
        Me.Maximum = maximum
    End Sub

    Public Sub New(ByVal type As ProgressMessageTypes, ByVal value As Integer)
        Me.MessageType = type
        Me.Value = value
    End Sub

    Public Sub New(ByVal type As ProgressMessageTypes)
        Me.MessageType = type
    End Sub

    Public Property MessageType() As ProgressMessageTypes
        Get
            Return _MessageType
        End Get
        Set(value As ProgressMessageTypes)
            _MessageType = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

    Public Property Descriptions() As List(Of String)
        Get
            Return _Descriptions
        End Get
        Set(value As List(Of String))
            _Descriptions = value
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(value As Integer)
            _Maximum = value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(val As Integer)
            _Value = val
        End Set
    End Property

    Public Property [Error]() As Exception
        Get
            Return _Error
        End Get
        Set(value As Exception)
            _Error = value
        End Set
    End Property
End Class

Public Enum ProgressMessageTypes
    'MessageWindow
    ShowMessage
    'ProgressWindow
    StartProgressStep
    FinishedProgressStep
    'BusyWindow
    StartWaiting
    ChangeWaitingText
    FinishWaiting
    'ProgressBar
    StartProgressBar
    IncreaseProgessBar
    FinishProgressBar
End Enum

Public MustInherit Class ProgressingWorkerBase
    Inherits BackgroundWorker

    Private _EventPassThroughObject As ProgressingWorkerBase
    Private _Result As Exception = Nothing
    ''' <summary>
    ''' Starts True and is not cleared when DoWork ends. It turns False only through the Friend
    ''' IsBusy setter.
    ''' </summary>
    Private _isWorking As Boolean = True

    Public Sub New()
        ' Required for ReportProgress, which otherwise throws InvalidOperationException.
        WorkerReportsProgress = True
        AddHandler DoWork, AddressOf DoWorking
    End Sub

    Public Sub New(ByVal progressEventPassThroughObject As ProgressingWorkerBase)
        MyClass.New()
        Me.EventPassThroughObject = progressEventPassThroughObject
    End Sub

    Property EventPassThroughObject As ProgressingWorkerBase
        Get
            Return _EventPassThroughObject
        End Get
        Set(value As ProgressingWorkerBase)
            _EventPassThroughObject = value
        End Set
    End Property

    Public ReadOnly Property Result As Exception
        Get
            Return _Result
        End Get
    End Property

    Public Sub RunWorkerSync()
        ' Runs the work on the calling thread without the try/catch of the DoWork handler, so
        ' exceptions reach the caller and Result stays unchanged.
        DoWorking()
    End Sub

    Protected Sub DoWorking(sender As Object, e As DoWorkEventArgs)
        Try
            DoWorking()
        Catch ex As Exception
            ' Storing the exception in e.Result instead of rethrowing leaves e.Error as Nothing in
            ' RunWorkerCompleted, so completion handlers must inspect Result to detect failure.
            e.Result = ex
            _Result = ex
        End Try
    End Sub

    Protected MustOverride Sub DoWorking()

    Public Sub RaiseProgressChange(ByVal state As ProgressInfo)
        ' Forwarding recurses, so a chain of workers reports through the first worker that has no
        ' pass-through object. The percentage is always 0 because the progress data travels inside
        ' the ProgressInfo.
        If IsNothing(Me.EventPassThroughObject) Then
            Me.ReportProgress(0, state)
        Else
            Me.EventPassThroughObject.RaiseProgressChange(state)
        End If
    End Sub

    ''' <summary>
    ''' Shadows rather than overrides, so reading IsBusy through a BackgroundWorker reference still
    ''' returns the base value.
    ''' </summary>
    Public Shadows Property IsBusy As Boolean
        Get
            Return _isWorking
        End Get
        Friend Set(value As Boolean)
            _isWorking = value
        End Set
    End Property

End Class
End Namespace
