Imports System.ComponentModel
Imports System.Threading
Imports CynoDor.Wpf.Progressing.Model

' Mono has no PresentationCore/PresentationFramework: ViewModelBase holds a Brush field, so every
' view model deriving from it (progress window models, tree navigators, file-explorer tree models,
' About/Assignment VMs) fails to load there, and the converters implement IValueConverter from
' PresentationFramework. Only the progress workers (plain BackgroundWorkers) run under Mono.
Public Class Part046_WpfTests

    Private Class BarWorker
        Inherits ProgressBarWorkerBase
        Public Sub New(Optional outer As ProgressingWorkerBase = Nothing)
            MyBase.New(outer)
        End Sub
        Protected Overrides Sub DoWorking()
            RaiseProgressStart(3, "Import")
            RaiseProgressIncrease()
            RaiseProgressIncrease(2)
            RaiseProgressComplete()
            RaiseProgressAborted("stopped")
        End Sub
    End Class

    Private Class StepWorker
        Inherits FixedStepWorkerBase
        Public Fail As Boolean
        Protected Overrides Sub DoWorking()
            If Fail Then Throw New InvalidOperationException("broken")
            RaiseStarting(New List(Of String) From {"a", "b"})
            RaiseFinishing(Nothing)
        End Sub
    End Class

    Private Class WaitWorker
        Inherits WaitingWorkerBase
        Protected Overrides Sub DoWorking()
            RaiseUpdateStatus("busy")
            RaiseSetAbortMessage("done")
        End Sub
    End Class

    Private Shared Function Collect(worker As ProgressingWorkerBase) As List(Of ProgressInfo)
        Dim infos As New List(Of ProgressInfo)
        AddHandler worker.ProgressChanged, Sub(s, e) infos.Add(DirectCast(e.UserState, ProgressInfo))
        Return infos
    End Function

    Private Shared Function Types(infos As List(Of ProgressInfo)) As String
        Return String.Join(" ", infos.Select(Function(i) i.MessageType.ToString()))
    End Function

    <Fact>
    Public Sub ProgressBarWorker_ReportsStartIncreaseAndFinish()
        Dim worker As New BarWorker()
        Dim infos = Collect(worker)
        worker.RunWorkerSync()

        Assert.Equal("StartProgressBar IncreaseProgessBar IncreaseProgessBar FinishProgressBar FinishProgressBar", Types(infos))
        Assert.Equal(3, infos(0).Maximum)
        Assert.Equal("Import", infos(0).Description)
        Assert.Equal({1, 2}, {infos(1).Value, infos(2).Value})
        ' The window tells completion from abort by the description alone.
        Assert.Null(infos(3).Description)
        Assert.Equal("stopped", infos(4).Description)
    End Sub

    <Fact>
    Public Sub StepAndWaitingWorkers_SendWhatTheirWindowsRead()
        Dim stepWorker As New StepWorker()
        Dim steps = Collect(stepWorker)
        stepWorker.RunWorkerSync()
        Assert.Equal("StartProgressStep FinishedProgressStep", Types(steps))
        Assert.Equal({"a", "b"}, steps(0).Descriptions)

        Dim waitWorker As New WaitWorker()
        Dim waits = Collect(waitWorker)
        waitWorker.RunWorkerSync()
        Assert.Equal("ChangeWaitingText FinishWaiting", Types(waits))
        Assert.Equal({"busy", "done"}, waits.Select(Function(i) i.Description))
    End Sub

    <Fact>
    Public Sub NestedWorker_ReportsThroughTheOuterWorker()
        Dim outer As New BarWorker()
        Dim inner As New BarWorker(outer)
        Dim outerInfos = Collect(outer)
        Dim innerInfos = Collect(inner)
        inner.RunWorkerSync()
        Assert.Equal(5, outerInfos.Count)
        Assert.Empty(innerInfos)
    End Sub

    <Fact>
    Public Sub FailingWork_AsyncKeepsTheErrorAsResult_SyncThrows()
        Dim worker As New StepWorker() With {.Fail = True}
        Dim completed As RunWorkerCompletedEventArgs = Nothing
        Dim done As New ManualResetEventSlim()
        AddHandler worker.RunWorkerCompleted, Sub(s, e)
                                                  completed = e
                                                  done.Set()
                                              End Sub
        worker.RunWorkerAsync()
        Assert.True(done.Wait(10000))
        ' The handlers close the window only when Result is no exception.
        Assert.Null(completed.Error)
        Assert.Equal("broken", DirectCast(completed.Result, Exception).Message)
        Assert.Same(completed.Result, worker.Result)

        Dim failing As New StepWorker() With {.Fail = True}
        Assert.Throws(Of InvalidOperationException)(Sub() failing.RunWorkerSync())
    End Sub

End Class
