Namespace Progressing.Model
    ''' <summary>
    ''' Base for background jobs that drive a progress bar by sending ProgressInfo messages through
    ''' RaiseProgressChange.
    ''' </summary>
    Public MustInherit Class ProgressBarWorkerBase
        Inherits ProgressingWorkerBase

        Public Sub New()
        End Sub

        Public Sub New(progressEventPassThroughObject As ProgressingWorkerBase)
            MyBase.New(progressEventPassThroughObject)
        End Sub

#Region "Call in Processing ausführen"
        ''' <summary>
        ''' Erzeugt ein ProgessBar und setzt im Hauptthread den Start.
        ''' </summary>
        Public Sub RaiseProgressStart(maximum As Integer, description As String)
            ' Starts the bar with its maximum step count and a description.
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressBar, maximum, description))
        End Sub

        ''' <summary>
        ''' Erhöht den Forschrittsalk um 1.
        ''' </summary>
        Public Sub RaiseProgressIncrease()
            ' Advances the bar by one step.
            RaiseProgressIncrease(1)
        End Sub

        ''' <summary>
        ''' Erhöht den Forschrittsalk um den Increaseparameter.
        ''' </summary>
        Public Sub RaiseProgressIncrease(value As Integer)
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.IncreaseProgessBar, value))
        End Sub

        ''' <summary>
        ''' Setzt im Hauptthred eine Abbruchmeldung und beendet dann die ProgessBar.
        ''' </summary>
        Public Sub RaiseProgressAborted(message As String)
            ' Sends the same FinishProgressBar message as RaiseSetAbortMessage. Only the attached
            ' message sets an abort apart from RaiseProgressComplete.
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishProgressBar, message))
        End Sub

        ''' <summary>
        ''' Setzt im Hauptthread das Ende der ProgessBar.
        ''' </summary>
        Public Sub RaiseProgressComplete()
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishProgressBar))
        End Sub

        ''' <summary>
        ''' Setzt im Hauptthread eine Abbruchmeldung und beendet die ProgessBar.
        ''' </summary>
        Public Sub RaiseSetAbortMessage(message As String)
            RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishProgressBar, message))
        End Sub

#End Region

    End Class

End Namespace
