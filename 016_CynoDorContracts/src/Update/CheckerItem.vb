Imports CynoDor.Contracts.Update.Model
Namespace Update
    ''' <summary>
    ''' Negative values mark a failed check, and zero or higher means the check ran.
    ''' </summary>
    Public Enum UpdatingStates
        CheckingFaultily = -2
        NoNetwork = -1
        Loading
        UpToDate
        UpdatesAvailable
    End Enum

    Public Enum DoCommandMode
        Download
        Install
        DownloadAndInstall
    End Enum

    Public Enum UpdateFileStates
        NotExisting
        Downloaded
        Historicized
    End Enum

    Public Enum UpdateFileToDos
        Delete
        AddOrReplace
    End Enum


    ''' <summary>
    ''' The gaps leave room for more stages, so a higher number always means a more mature stage.
    ''' </summary>
    Public Enum UpdateStage
        Alpha = 10      ' Vorabversion bis die Version soweit fertig ist
        Beta = 20       ' Betastufe, Bug-Ausmerz-Standardstufe
        ReleaseCandidate = 25   ' Potentiell fertige Version bis neue Bugs auftreten
        VersionRelease = 30     ' Stabile Version fürs Release
    End Enum


End Namespace
