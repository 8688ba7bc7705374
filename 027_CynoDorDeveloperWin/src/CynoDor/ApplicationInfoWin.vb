Imports CynoDor.Developer
Imports MapInfo.Types

Namespace Global.CynoDor

    ''' <summary>
    ''' Application context of the card program (028's EntryPoints): the card's context (ApplicationInfoDev) plus what
    ''' MapBasic asks of the program: the application name, the check of a configuration file, deleting linked data.
    ''' </summary>
    Public Class ApplicationInfoWin
        Inherits ApplicationInfoDev

        Public Sub New(miPro As IMapInfoPro, mbApplication As IMapBasicApplication)
            MyBase.New(miPro, mbApplication)
        End Sub

        ''' <summary>
        ''' Sets up the program's context over the MapInfo session.
        ''' </summary>
        Public Shared Shadows Sub Init(miPro As IMapInfoPro, mbApplication As IMapBasicApplication)
            _info = New ApplicationInfoWin(miPro, mbApplication)
        End Sub

        ''' <summary>
        ''' The program's context; a card context set up before is taken over with its MapInfo session.
        ''' </summary>
        Public Shared ReadOnly Property GetInfoWin As ApplicationInfoWin
            Get
                If Not TypeOf _info Is ApplicationInfoWin Then
                    _info = New ApplicationInfoWin(_info?.MiPro, _info?.MapBasicApplication)
                End If
                Return DirectCast(_info, ApplicationInfoWin)
            End Get
        End Property

        Public ReadOnly Property ApplicationGis As CynoDor.Contracts.Gis.IGisApplication
            Get
                Return AppGis
            End Get
        End Property

        ''' <summary>The MapInfo application (tables, windows) of the session.</summary>
        Public ReadOnly Property MiApplicationGis As CynoDor.Gis.MapInfo.Application
            Get
                Return DirectCast(AppGis, CynoDor.Gis.MapInfo.Application)
            End Get
        End Property

        ''' <summary>
        ''' Nothing falls back to "CynoDor" (the multi-editor cards have no application of their own).
        ''' </summary>
        Public Sub SetAppName(name As String)
            AppName = name
        End Sub

        ''' <summary>
        ''' Loads the configuration and checks it against the data (history tables, lock file): 1 when it is usable.
        ''' </summary>
        Public Function CheckConfigFile(applicationName As String, applicationPath As String, configurationFile As String) As Integer
            If Not IO.File.Exists(configurationFile) Then configurationFile = IO.Path.Combine(If(String.IsNullOrEmpty(applicationPath), AppPath, applicationPath), configurationFile)
            SetAppName(applicationName)
            Dim cfg As New Gcf(configurationFile)
            Return cfg.CheckConfig(DataGis)
        End Function

        ''' <summary>
        ''' Deletes the data linked to the selected objects of baseTableName as the configuration's links say.
        ''' </summary>
        Public Function DeleteLinkedDataMain(applicationName As String, applicationPath As String, configurationFile As String, baseTableName As String, selTableName As String, vollversion As Boolean) As Boolean
            If Not IO.File.Exists(configurationFile) Then configurationFile = IO.Path.Combine(applicationPath, configurationFile)
            SetAppName(applicationName)
            Dim cfg As New Gcf(configurationFile)
            Dim bl As New KarteiBL(vollversion)
            bl.Init(cfg, MainGis, 0)
            Return bl.DeleteLinkedDataMain(baseTableName, selTableName, False)
        End Function

        ''' <summary>
        ''' The synchronisation manager (026 SynchronisationsBL, 027 SynchronisationManagerDLG) is written against the
        ''' older Access GCF model and is not part of this build.
        ''' </summary>
        Public Function ShowSyncManager() As Integer
            Throw New NotImplementedException("Der Synchronisationsmanager ist in dieser Version nicht enthalten.")
        End Function

        Public Function InitSynchronisation(applicationName As String, configurationFile As String) As Boolean
            Throw New NotImplementedException("Die Synchronisation ist in dieser Version nicht enthalten.")
        End Function

    End Class

End Namespace
