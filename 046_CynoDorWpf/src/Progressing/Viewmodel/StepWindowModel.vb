' Shows a list of named steps and marks their progress from worker reports. A start report with
' one description appends and starts a new step, and one with a list of descriptions appends them
' all and starts the first. A start report with neither finishes the running step and starts the
' next existing one. A finish report ends the running step as succeeded or failed depending on its
' Error, unless it carries a text, which is shown as an unsuccessful-end message instead.
Imports CynoDor.Wpf.Progressing.Model

Namespace Progressing.Viewmodel
Public Class StepWindowModel
    Inherits ProgressingWindowModelBase

#Region "Fields"

    Private _currentStep As ProgressStepModel
    ''' <summary>
    ''' Position of the running step in Steps, used when advancing through fixed steps; dynamic
    ''' steps don't change it.
    ''' </summary>
    Private _currentIndex As Integer

#End Region

#Region "Public Properties"

    Private _Steps As ProgressStepModelCollection
    Public ReadOnly Property Steps() As ProgressStepModelCollection
        Get
            If IsNothing(_Steps) Then _Steps = New ProgressStepModelCollection
            Return _Steps
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Dim progressInfo As ProgressInfo = TryCast(e.UserState, ProgressInfo)
        If Not IsNothing(progressInfo) Then
            Select Case progressInfo.MessageType
                Case ProgressMessageTypes.StartProgressStep
                    If Not String.IsNullOrEmpty(progressInfo.Description) Then
                        StartingDynamicStep(progressInfo.Description)
                    ElseIf Not IsNothing(progressInfo.Descriptions) Then
                        StartingFixedStep(progressInfo.Descriptions)
                    Else
                        ContinueWithNextStep()
                    End If
                Case ProgressMessageTypes.FinishedProgressStep
                    If Not String.IsNullOrEmpty(progressInfo.Description) Then
                        'Message zur Warnung, Fehler oder Aufforderung
                        Me.UnsuccessfulMessage = progressInfo.Description
                        Me.IsVisibleUnsuccessfulMessage = True
                        Me.IsEnabledCancelButton = False
                        Me.ConfirmClosing = True
                    ElseIf IsNothing(progressInfo.Error) Then
                        FinishCurrentStepSuccessfully(True)
                    Else
                        FinishCurrentStepSuccessfully(False)
                    End If
            End Select
        End If
    End Sub

    Private Sub StartingDynamicStep(ByVal description As String)
        ' The running step is closed as succeeded before the new one is appended.
        FinishCurrentStepSuccessfully(True)
        _currentStep = New ProgressStepModel(description)
        _currentStep.IsWorking = True
        Steps.Add(_currentStep)
    End Sub

    Private Sub StartingFixedStep(ByVal descriptions As List(Of String))
        Dim firstNewIndex As Integer = Steps.Count
        For Each description As String In descriptions
            Dim stepModel As New ProgressStepModel(description)
            Steps.Add(stepModel)
        Next
        ' The running step, if any, ends and the first new step starts. With no descriptions,
        ' the current step is kept.
        If Steps.Count > firstNewIndex Then
            FinishCurrentStepSuccessfully(True)
            _currentIndex = firstNewIndex
            _currentStep = Steps(firstNewIndex)
            _currentStep.IsWorking = True
        End If
    End Sub

    Private Sub ContinueWithNextStep()
        FinishCurrentStepSuccessfully(True)
        ' The bound keeps the next index valid: with 3 steps and index 1, step 2 starts, while at
        ' index 2 the running step is only finished and nothing new starts.
        If _currentIndex >= 0 AndAlso _currentIndex <= Steps.Count - 2 Then
            _currentIndex += 1
            _currentStep = Steps(_currentIndex)
            _currentStep.IsWorking = True
        End If
    End Sub

    Private Sub FinishCurrentStepSuccessfully(ByVal successfully As Boolean)
        If Not IsNothing(_currentStep) Then
            If successfully Then
                _currentStep.IsSuccessfullyEnded = True
            Else
                _currentStep.IsFaultilyEnded = True
            End If
            ' Clearing the reference makes a second finish for the same step do nothing.
            _currentStep = Nothing
        End If
    End Sub

#End Region

End Class
End Namespace
