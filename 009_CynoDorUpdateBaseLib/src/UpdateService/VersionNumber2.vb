' Version number with a release stage. Init reads an optional leading A, B or R and passes the
' rest to the base parser. The two display properties render the stage as a suffix or as a
' one-letter prefix around ShortDisplay. Text from StageWithVersion parses back to the same stage
' and numbers, e.g. B1.2 gives Beta 1.2.
Imports CynoDor.Contracts.Update

Namespace UpdateService
Partial Public Class VersionNumber2
    Inherits VersionNumber

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(version As String)
        MyBase.New()
        Init(version)
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property VersionWithStage As String
        Get
            Dim stage As String = String.Empty
            Select Case _Stage
                Case UpdateStage.Alpha
                    stage = " (Alpha)"
                Case UpdateStage.Beta
                    stage = " (Beta)"
                Case UpdateStage.ReleaseCandidate
                    stage = "(RC)"
            End Select

            Return String.Format("{0}{1}", ShortDisplay, stage)
        End Get
    End Property

    Public ReadOnly Property StageWithVersion As String
        Get
            Dim stage As String = String.Empty
            Select Case _Stage
                Case UpdateStage.Alpha
                    stage = "A"
                Case UpdateStage.Beta
                    stage = "B"
                Case UpdateStage.ReleaseCandidate
                    stage = "R"
            End Select

            Return String.Format("{0}{1}", stage, ShortDisplay)
        End Get
    End Property

#End Region

#Region "Methods"

    Public Overrides Sub Init(version As String)
        ' The first character decides the stage case-insensitively, so a2.0 is Alpha 2.0. Any
        ' other first character, including a digit, leaves the text whole and marks it Final. An
        ' empty string makes Substring throw. The stage is assigned only after the base parse
        ' succeeds.
        Dim stage As String = version.Substring(0, 1).ToUpper
        Select Case stage
            Case "A" 'Alpha
                MyBase.Init(version.Substring(1))
                _Stage = UpdateStage.Alpha

            Case "B" 'Beta
                MyBase.Init(version.Substring(1))
                _Stage = UpdateStage.Beta

            Case "R" 'Release Candidate
                MyBase.Init(version.Substring(1))
                _Stage = UpdateStage.ReleaseCandidate

            Case Else
                MyBase.Init(version)
                _Stage = UpdateStage.Final
        End Select
    End Sub

    Public ReadOnly Property Stage As UpdateStage
        Get
            Return _Stage
        End Get
    End Property

#End Region

End Class
End Namespace
