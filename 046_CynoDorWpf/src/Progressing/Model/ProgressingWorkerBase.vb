Imports System.ComponentModel

Namespace Progressing.Model
''' <summary>
''' Base class for classes that wants to run a progress
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ProgressingWorkerBase
    Inherits BackgroundWorker

#Region "Member Variables"

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Must be implemented inherited classes whose contains the action
    ''' </summary>
    ''' <remarks></remarks>
    Protected MustOverride Sub DoWorking()

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' ReportProgress throws InvalidOperationException unless this is set.
        Me.WorkerReportsProgress = True   ' allow progress to be reported
        ' This binds the two-argument DoWorking, which wraps the parameterless one with a catch.
        AddHandler DoWork, AddressOf DoWorking
    End Sub

    ''' <summary>
    ''' Overloading constructor whose raises the Progress event of the
    ''' given object, if the own Progress event will be raised
    ''' </summary>
    ''' <param name="progressEventPassThroughObject"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal progressEventPassThroughObject As ProgressingWorkerBase)
        Me.New()

        ' With a pass-through worker set, progress goes to that worker's listeners instead of this
        ' one's. This lets a nested worker report into an outer worker's window.
        Me.EventPassThroughObject = progressEventPassThroughObject
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Provides an external event object to pass through progress messages to the external handler
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EventPassThroughObject As ProgressingWorkerBase


    ''' <summary>
    ''' This is Nothing unless an asynchronous run threw.
    ''' </summary>
    Private _Result As Exception = Nothing

    ''' <summary>
    ''' Returns the result after raising the RunWorkerAsync result event of the background worker
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Result As Exception
        Get
            Return _Result
        End Get
    End Property

    ''' <summary>
    ''' Starts True and can only change through the Friend setter. The handlers poll this shadowed
    ''' value, not BackgroundWorker.IsBusy, because they hold the worker as ProgressingWorkerBase.
    ''' </summary>
    Private _isWorking As Boolean = True

    Public Shadows Property IsBusy As Boolean
        Get
            Return _isWorking
        End Get
        Friend Set(value As Boolean)
            _isWorking = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Calls the do work events for the background worker to run the action even without multi threading
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub RunWorkerSync()
        ' This runs on the caller thread without the catch, so exceptions reach the caller and
        ' Result is not set.
        DoWorking()
    End Sub

    ''' <summary>
    ''' Called when the do work event is raised for the background worker
    ''' whose wraps the real action
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub DoWorking(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            DoWorking()
        Catch ex As Exception
            ' The exception is stored as the result, not rethrown. RunWorkerCompleted therefore
            ' sees it in e.Result while e.Error stays Nothing.
            e.Result = ex
            _Result = ex
        End Try
    End Sub

    ''' <summary>
    ''' Raises the progress change
    ''' </summary>
    ''' <param name="state">Progress infos to communicate to the progressing</param>
    ''' <remarks></remarks>
    Public Sub RaiseProgressChange(ByVal state As ProgressInfo)
        If IsNothing(EventPassThroughObject) Then
            ' The percentage is always 0. Only the ProgressInfo in UserState carries data.
            ReportProgress(0, state)
        Else
            ' The call follows the chain of pass-through workers until one has none, and that
            ' worker reports.
            EventPassThroughObject.RaiseProgressChange(state)
        End If

    End Sub

#End Region

End Class
End Namespace
