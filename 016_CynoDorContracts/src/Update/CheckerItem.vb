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
        ' Namen aus UpdateBaseLib (009): kein Netzwerk (negativ = Dienst nicht erreichbar), Updates zum Herunterladen.
        NetworkNotAvailable = -3
        AvailableToDownload = 3
    End Enum

    Public Enum DoCommandMode
        Download
        Install
        DownloadAndInstall
        DownloadAndSilentInstall
    End Enum

    Public Enum UpdateFileStates
        NotExisting
        Downloaded
        Historicized
        ' Zustände der Update-Liste in UpdateBaseLib (009) und im UpdateInstaller (006).
        Historicised = Historicized
        None = 3
        FullFileIsAvailable
        IsHistoricItem
        NewFile
        Stored
        HistorizeAlreadyInstalled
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
        ' Mindeststufen "nur freigegebene Versionen" (009 UpdateWorker: Manipulation, 006: Release, 009 UpdateServiceInfo: PROD)
        ' und die Stufe einer Versionsnummer ohne Stufenkürzel (009 VersionNumber2: Final); eigene Werte, damit XML/SOAP eindeutig bleiben.
        Manipulation = 26
        Release = 27
        PROD = 28
        Final = 31
    End Enum


End Namespace
