' Base for workers that drive a progress bar. A start message sets the maximum and caption,
' increase messages carry a step size, and a finish message ends the bar. Unlike the other worker
' bases, it can be built with a pass-through worker, so its reports surface through that worker's
' progress events.
Imports System.ComponentModel
Imports System.Windows.Threading


Namespace Progressing.Model
Public MustInherit Class ProgressBarWorkerBase
    Inherits ProgressingWorkerBase

    Public Sub New()
    End Sub

    Public Sub New(ByVal progressEventPassThroughObject As ProgressingWorkerBase)
        MyBase.New(progressEventPassThroughObject)
    End Sub

    Public Sub RaiseProgressStart(ByVal maximum As Integer, ByVal description As String)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressBar, maximum, description))
    End Sub

    Public Sub RaiseProgressIncrease()
        ' Steps by one; RaiseProgressIncrease(5) instead sends Value 5 in a single message.
        RaiseProgressIncrease(1)
    End Sub

    Public Sub RaiseProgressIncrease(ByVal value As Integer)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.IncreaseProgessBar, value))
    End Sub

    Public Sub RaiseProgressAborted(ByVal message As String)
        ' Sends the same FinishProgressBar message as RaiseSetAbortMessage. Only
        ' RaiseProgressComplete sends that type with no Description.
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishProgressBar, message))
    End Sub

    Public Sub RaiseProgressComplete()
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishProgressBar))
    End Sub

    Public Sub RaiseSetAbortMessage(ByVal message As String)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishProgressBar, message))
    End Sub

End Class
End Namespace
