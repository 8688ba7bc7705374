' Turns worker progress reports into a list of steps. A start report with one description appends
' and starts a new step. A start report with a Descriptions list appends them all and starts the
' first. A start report with neither advances to the next listed step. A finish report marks the
' current step succeeded or failed, or shows a failure message when it carries a description.
' _currentStep is Nothing between ending one step and starting the next, so a step is marked ended
' only once.
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel

Namespace Progressing.ViewModel

    Public Class StepWindowModel

        Inherits ProgressingWindowModelBase

#Region "Private members"

        Private _currentStep As ProgressStepModel
        ''' <summary>
        ''' This is the list position of the current step. It is set only by fixed steps and by
        ''' advancing; dynamic steps leave it unchanged.
        ''' </summary>
        Private _currentIndex As Integer
        Private _steps As ProgressStepModelCollection

#End Region

#Region "Properties"

        Public ReadOnly Property Steps() As ProgressStepModelCollection
            Get
                ' Created on first access, so Steps never returns Nothing.
                If IsNothing(_steps) Then
                    _steps = New ProgressStepModelCollection
                End If
                Return _steps
            End Get

        End Property

#End Region

#Region "Events"

        Protected Overrides Sub Worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

            'Toplevel assigns progress model.
            Dim data As ProgressInfo = TryCast(e.UserState, ProgressInfo)

            If Not IsNothing(data) Then

                Select Case data.MessageType

                    Case ProgressMessageTypes.StartProgressStep

                        ' A single description takes precedence over a Descriptions list when a
                        ' report has both.
                        If Not String.IsNullOrEmpty(data.Description) Then
                            StartingDynamicStep(data.Description)
                        ElseIf Not IsNothing(data.Descriptions) Then
                            StartingFixedStep(data.Descriptions)
                        Else
                            ContinueWithNextStep()
                        End If

                    Case ProgressMessageTypes.FinishedProgressStep

                        ' A failure message leaves the current step marked as working. It only
                        ' changes the window state.
                        If Not String.IsNullOrEmpty(data.Description) Then
                            Me.UnsuccessfulMessage = data.Description
                            Me.IsVisibleUnsuccessfulMessage = True
                            Me.IsEnabledCancelButton = False
                            Me.ConfirmClosing = True
                        Else
                            ' The report's Error decides whether the current step ends as
                            ' succeeded or as faulty.
                            If IsNothing(data.Error) Then
                                FinishCurrentStepSuccessfully(True)
                            Else
                                FinishCurrentStepSuccessfully(False)
                            End If

                        End If

                End Select

            End If

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' An open previous step is marked succeeded even if no finish was reported for it.
        ''' </summary>
        Private Sub StartingDynamicStep(ByVal description As String)

            'Let Previous step finish successfully
            FinishCurrentStepSuccessfully(True)

            'Get next step (a brand new one with the supplied description)
            _currentStep = New ProgressStepModel(description) With {.IsWorking = True}

            'Nüppl einstellen
            Me.Steps.Add(_currentStep)


        End Sub

        Private Sub StartingFixedStep(ByVal descriptions As Generic.List(Of String))

            ' For example, with 2 existing steps and 3 descriptions, the new steps land at 2, 3
            ' and 4, and step 2 starts working.
            Dim firstNewIndex As Integer = Me.Steps.Count
            For Each desc As String In descriptions

                'Nüppl einstellen              
                Me.Steps.Add(New ProgressStepModel(desc))

            Next

            'Set current step to the first.
            If Me.Steps.Count > firstNewIndex Then
                ' The running step, if any, ends and the current step becomes the first new step.
                ' With no descriptions, the current step is kept.
                FinishCurrentStepSuccessfully(True)
                _currentIndex = firstNewIndex
                _currentStep = Me.Steps(firstNewIndex)
                _currentStep.IsWorking = True
            End If

        End Sub

        Private Sub ContinueWithNextStep()

            'Let Previous step finish successfully
            FinishCurrentStepSuccessfully(True)

            ' The index advances only while a later step exists. With 5 steps and index 3 it moves
            ' to 4. At index 4 nothing starts, so _currentStep stays Nothing.
            If _currentIndex >= 0 AndAlso _currentIndex <= Me.Steps.Count - 2 Then

                'One up!
                _currentIndex += 1

                'Get next step
                _currentStep = Me.Steps(_currentIndex)
                _currentStep.IsWorking = True

            End If

        End Sub

        ''' <summary>
        ''' Despite the name, the argument chooses between success and failure. Clearing
        ''' _currentStep afterwards makes repeated calls harmless.
        ''' </summary>
        Private Sub FinishCurrentStepSuccessfully(ByVal successfully As Boolean)

            'Current step should already have been done.
            If Not IsNothing(_currentStep) Then

                If successfully Then
                    ' Setting either ended flag also sets IsWorking to False in ProgressStepModel,
                    ' which refreshes IsWaitingForExecution.
                    _currentStep.IsSuccessfullyEnded = True
                Else
                    _currentStep.IsFaultilyEnded = True
                End If

                _currentStep = Nothing

            End If

        End Sub

#End Region

    End Class

End Namespace
