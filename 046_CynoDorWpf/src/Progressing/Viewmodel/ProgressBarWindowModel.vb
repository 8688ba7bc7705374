' Shows nested progress bars from worker reports. A start report pushes a new level onto Levels,
' an increase report adds to the newest level, and a finish report either pops that level or, if
' it carries a text, shows the text as an unsuccessful-end message. _currentLevelIndex counts
' nesting depth even past MaxNumberOfBars, while Levels holds at most MaxNumberOfBars entries.
' Comparing the depth with Levels.Count absorbs deeper starts, their increases and their finishes.
Imports CynoDor.Wpf.Progressing.Model

Namespace Progressing.Viewmodel
Public Class ProgressBarWindowModel
    Inherits ProgressingWindowModelBase

#Region "Fields"

    Private _currentLevel As ProgressLevelModel
    ''' <summary>
    ''' Depth of the innermost started bar, where -1 means none has started. Example with
    ''' MaxNumberOfBars 2: three starts give depths 0, 1 and 2 but only two levels, so the third
    ''' bar's increases are ignored because 2 &lt; Levels.Count (2) fails.
    ''' </summary>
    Private _currentLevelIndex As Integer = -1

#End Region

#Region "Public Properties"

    Private _Levels As ProgressLevelModelCollection
    Public ReadOnly Property Levels() As ProgressLevelModelCollection
        Get
            If IsNothing(_Levels) Then _Levels = New ProgressLevelModelCollection
            Return _Levels
        End Get
    End Property

    Private _MaxNumberOfBars As Integer
    Public Property MaxNumberOfBars() As Integer
        Get
            Return _MaxNumberOfBars
        End Get
        Set(ByVal value As Integer)
            _MaxNumberOfBars = value
        End Set
    End Property

    Private _ValueStyle As ProgressValueStyle
    Public Property ValueStyle() As ProgressValueStyle
        Get
            Return _ValueStyle
        End Get
        Set(ByVal value As ProgressValueStyle)
            _ValueStyle = value
        End Set
    End Property

#End Region

#Region "Methods"

    Protected Overrides Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Dim progressInfo As ProgressInfo = TryCast(e.UserState, ProgressInfo)
        If Not IsNothing(progressInfo) Then
            Select Case progressInfo.MessageType
                Case ProgressMessageTypes.StartProgressBar
                    StartingProgressBar(progressInfo.Description, progressInfo.Maximum)
                Case ProgressMessageTypes.IncreaseProgessBar
                    IncreaseProgressbar(progressInfo.Value)
                Case ProgressMessageTypes.FinishProgressBar
                    ' A finish with a text leaves the current bar in place and switches the window
                    ' to confirm-closing mode.
                    If Not String.IsNullOrEmpty(progressInfo.Description) Then
                        'Message zur Warnung, Fehler oder Aufforderung
                        Me.UnsuccessfulMessage = progressInfo.Description
                        Me.IsVisibleUnsuccessfulMessage = True
                        Me.IsEnabledCancelButton = False
                        Me.ConfirmClosing = True
                    Else
                        CompleteProgressbar()
                    End If
            End Select
        End If
    End Sub

    Private Sub StartingProgressBar(ByVal description As String, ByVal maximum As Integer)
        _currentLevelIndex += 1
        ' Starts beyond the limit still raise the depth, so the matching finish report lowers it
        ' again without removing a shown level.
        If _currentLevelIndex < MaxNumberOfBars Then
            _currentLevel = New ProgressLevelModel(maximum, description)
            _currentLevel.ValueStyle = ValueStyle
            Levels.Add(_currentLevel)
        End If
    End Sub

    Public Sub IncreaseProgressbar(ByVal value As Integer)
        If _currentLevelIndex < Levels.Count Then
            _currentLevel.Value += value
        End If
    End Sub

    Public Sub CompleteProgressbar()
        If _currentLevelIndex < Levels.Count Then
            ' After a pop, the innermost remaining shown level becomes current again, so later
            ' increases go to it.
            Levels.Remove(_currentLevel)
            If Levels.Count > 0 Then _currentLevel = Levels(Levels.Count - 1)
        End If
        If _currentLevelIndex >= 0 Then _currentLevelIndex -= 1
    End Sub

#End Region

End Class
End Namespace
