' Base for workers that open progress steps one at a time. Each Raise method wraps its argument in
' a ProgressInfo and passes it to RaiseProgressChange for reporting.
Imports System.ComponentModel
Imports System.Windows.Threading


Namespace Progressing.Model
Public MustInherit Class DynamicStepWorkerBase
    Inherits ProgressingWorkerBase

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Sub RaiseStarting(ByVal description As String)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressStep, description))
    End Sub

    Public Sub RaiseFinishing(ByVal ex As Exception)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, ex))
    End Sub

    Public Sub RaiseSetAbortMessage(ByVal message As String)
        ' Sends the FinishedProgressStep type with the message in Description. It closes the
        ' current step like RaiseFinishing does, but it carries text instead of an Error.
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, message))
    End Sub

End Class
End Namespace
