' Turns worker progress reports into a stack of nested progress bars. A start report pushes a
' level, an increase report adds to the current level, and a finish report pops it. A finish that
' carries a description instead shows a failure message. _currentLevelIndex counts open levels
' even beyond MaxNumberOfBars, so nesting deeper than the cap is followed without adding bars.
Imports CynoDor.UpdateBaseLib.Progressing.Model

Namespace Progressing.ViewModel

    Public Class ProgressBarWindowModel

        Inherits ProgressingWindowModelBase

#Region "Fields"

        Private _currentLevel As ProgressLevelModel
        ''' <summary>
        ''' This is the depth of open levels minus one. A value of -1 means no bar is open.
        ''' </summary>
        Private _currentLevelIndex As Integer = -1
        Private _Levels As ProgressLevelModelCollection

#End Region

#Region "Properties"

        Public ReadOnly Property Levels() As ProgressLevelModelCollection
            Get
                ' Created on first access, so Levels never returns Nothing.
                If IsNothing(_Levels) Then
                    _Levels = New ProgressLevelModelCollection
                End If
                Return _Levels
            End Get
        End Property

        Public Property MaxNumberOfBars() As Integer

        Public Property ValueStyle() As ProgressValueStyle

#End Region

#Region "Overrides"

        Protected Overrides Sub Worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

            ' Reports whose UserState is not a ProgressInfo are ignored.
            Dim data As ProgressInfo = TryCast(e.UserState, ProgressInfo)

            If Not IsNothing(data) Then

                Select Case data.MessageType

                    Case ProgressMessageTypes.StartProgressBar
                        StartingProgressBar(data.Description, data.Maximum)

                    Case ProgressMessageTypes.IncreaseProgessBar
                        IncreaseProgressbar(data.Value)

                    Case ProgressMessageTypes.FinishProgressBar

                        ' A description on a finish means failure. The message is shown, cancel is
                        ' disabled and closing needs confirmation, and the bar stays in place.
                        If Not String.IsNullOrEmpty(data.Description) Then
                            Me.UnsuccessfulMessage = data.Description
                            Me.IsVisibleUnsuccessfulMessage = True
                            Me.IsEnabledCancelButton = False
                            Me.ConfirmClosing = True
                        Else
                            CompleteProgressbar()
                        End If

                End Select

            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' With MaxNumberOfBars = 2, three starts give index values 0, 1 and 2. The third start
        ''' adds nothing because 2 &lt; 2 is false, and _currentLevel stays on the second bar.
        ''' </summary>
        Private Sub StartingProgressBar(ByVal description As String, ByVal maximum As Integer)

            ' Increase current level index
            _currentLevelIndex += 1

            'Starting another level.
            If _currentLevelIndex < MaxNumberOfBars Then

                'Add progress level model.
                _currentLevel = New ProgressLevelModel(maximum, description) With {.ValueStyle = Me.ValueStyle}
                Me.Levels.Add(_currentLevel)
            End If

        End Sub

        Public Sub IncreaseProgressbar(ByVal value As Integer)
            ' While the index points past the added levels, as with index 2 and 2 levels,
            ' increments are dropped. This stops a hidden level from moving the visible bar.
            If _currentLevelIndex < Me.Levels.Count Then
                _currentLevel.Value += value
            End If
        End Sub

        Public Sub CompleteProgressbar()
            ' Finishing a hidden level only lowers the index. Continuing the example, index 2
            ' becomes 1, and the next finish then removes the second bar.
            If _currentLevelIndex < Me.Levels.Count Then

                'Only finish if there is any bar at all.
                Me.Levels.Remove(_currentLevel)

                If (Me.Levels.Count > 0) Then
                    ' The newest remaining bar becomes current again, so further increases go to
                    ' the parent level.
                    _currentLevel = Me.Levels(Me.Levels.Count - 1)
                End If

            End If

            ' The index never drops below -1, so surplus finishes leave it at "no bar open".
            If _currentLevelIndex >= 0 Then
                _currentLevelIndex -= 1
            End If
        End Sub

#End Region

    End Class

End Namespace
