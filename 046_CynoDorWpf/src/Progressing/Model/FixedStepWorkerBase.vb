Namespace Progressing.Model
''' <summary>
''' Base class for every class whose wants to render a fixed step progressing
''' </summary>
''' <remarks></remarks>
Public MustInherit Class FixedStepWorkerBase
    Inherits ProgressingWorkerBase

#Region "Content Changed"

    ''' <summary>
    ''' Raises the starting of the following steps
    ''' </summary>
    ''' <param name="descriptions">Descriptions of the following progressing steps</param>
    ''' <remarks></remarks>
    Public Sub RaiseStarting(ByVal descriptions As List(Of String))
        ' All step descriptions are announced at once, up front, as one list.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressStep, descriptions))
    End Sub

    ''' <summary>
    ''' Raises simply the starting of the following steps
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseStarting()
        ' This is a signal only. Receivers get no step texts, since both Description and
        ' Descriptions are Nothing.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.StartProgressStep))
    End Sub

    ''' <summary>
    ''' Raises the finishing of the whole progress according to the exception given 
    ''' </summary>
    ''' <param name="ex">Exception which has been occured during progress and must be thrown in the main window</param>
    ''' <remarks></remarks>
    Public Sub RaiseFinishing(ByVal ex As Exception)
        ' Finishing covers the whole progress, not a single step. Pass Nothing when the work
        ' completed without a fault.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, ex))
    End Sub

    ''' <summary>
    ''' Overrides the default abort message with the given message
    ''' </summary>
    ''' <param name="message">Message to be displayed in the case of the abort</param>
    ''' <remarks></remarks>
    Public Sub RaiseSetAbortMessage(ByVal message As String)
        ' This uses the same message type as RaiseFinishing. The text arrives in Description with
        ' Error left Nothing.
        RaiseProgressChange(New ProgressInfo(ProgressMessageTypes.FinishedProgressStep, message))
    End Sub

#End Region

End Class
End Namespace
