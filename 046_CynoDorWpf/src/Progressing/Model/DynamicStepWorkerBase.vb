Namespace Progressing.Model
''' <summary>
''' Base for every class that wants to run a dynamic step progressing
''' </summary>
''' <remarks></remarks>
Public MustInherit Class DynamicStepWorkerBase
    Inherits ProgressingWorkerBase

#Region "Content Changed"

    ''' <summary>
    ''' Raises a creating of a dynamic step
    ''' </summary>
    ''' <param name="description">Description of the step</param>
    ''' <remarks></remarks>
    Public Sub RaiseStarting(ByVal description As String)
        ' The step text goes out through RaiseProgressChange, so it reaches the pass-through
        ' worker if one is set and ReportProgress otherwise.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressStep, description))
    End Sub

    ''' <summary>
    ''' Raises finishing of a dynamic step according to the given exception
    ''' </summary>
    ''' <param name="ex">Exception which has been thrown during execution of the step</param>
    ''' <remarks></remarks>
    Public Sub RaiseFinishing(ByVal ex As Exception)
        ' The exception travels in Error. A step that ended without a fault can pass Nothing.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, ex))
    End Sub

    ''' <summary>
    ''' Overrides the default abort message with the given message
    ''' </summary>
    ''' <param name="message">Message to be displayed in case of abort</param>
    ''' <remarks></remarks>
    Public Sub RaiseSetAbortMessage(ByVal message As String)
        ' This sends the same message type as finishing, but the text arrives in Description and
        ' Error stays Nothing.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, message))
    End Sub

#End Region

End Class
End Namespace
