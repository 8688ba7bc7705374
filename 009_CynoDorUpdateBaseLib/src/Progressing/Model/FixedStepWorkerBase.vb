' Base for workers whose progress steps can be announced up front as a list. Each Raise method
' packs its data into a ProgressInfo and sends it through RaiseProgressChange.
Imports System.Windows.Threading


Namespace Progressing.Model
Public MustInherit Class FixedStepWorkerBase
    Inherits ProgressingWorkerBase

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Sub RaiseStarting(ByVal descriptions As List(Of String))
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressStep, descriptions))
    End Sub

    Public Sub RaiseStarting()
        ' With no descriptions, both Descriptions and Description stay Nothing, so the receiver
        ' sees only the StartProgressStep type.
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressStep))
    End Sub

    Public Sub RaiseFinishing(ByVal ex As Exception)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, ex))
    End Sub

    Public Sub RaiseSetAbortMessage(ByVal message As String)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, message))
    End Sub

End Class
End Namespace
