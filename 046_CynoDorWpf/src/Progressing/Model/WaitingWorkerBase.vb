Namespace Progressing.Model
    ''' <summary>
    ''' Base for background jobs that show a waiting bar with a changeable status text.
    ''' </summary>
    Public MustInherit Class WaitingWorkerBase
        Inherits ProgressingWorkerBase

#Region "Start in Processing ausführen"
        ''' <summary>
        ''' Ändert das Status Text in der WaitingBar im Hauptthred.
        ''' </summary>
        Public Sub RaiseUpdateStatus(status As String)
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.ChangeWaitingText, status))
        End Sub

        ''' <summary>
        ''' Setzt im Hauptthread eine Abbruchmeldung und beendet die WaitingBar.
        ''' </summary>
        Public Sub RaiseSetAbortMessage(message As String)
            ' Ends the waiting bar with a message.
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishWaiting, message))
        End Sub

#End Region


    End Class
End Namespace
