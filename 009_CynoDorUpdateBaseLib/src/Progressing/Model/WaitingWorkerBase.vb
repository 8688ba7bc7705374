' Base for workers shown in a waiting window. Status updates go out as ChangeWaitingText and an
' abort message as FinishWaiting, both with the text in Description.
Imports System.Windows.Threading


Namespace Progressing.Model
Public MustInherit Class WaitingWorkerBase
    Inherits ProgressingWorkerBase

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Sub RaiseUpdateStatus(ByVal status As String)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.ChangeWaitingText, status))
    End Sub

    Public Sub RaiseSetAbortMessage(ByVal message As String)
        MyBase.RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishWaiting, message))
    End Sub

End Class
End Namespace
