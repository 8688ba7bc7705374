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
        ''' The synchronisation manager over the project's groups (MapInfo table Gruppen): the group of the selected table
        ''' may export; each group's open package is the SyncID in its configuration's sync start table.
        ''' </summary>
        Public Function ShowSyncManager() As Integer
            Dim gruppen As DataTable = DataGis.Table("Gruppen").GetDataTable()
            Dim gruppenSyncIdStarttable As New Dictionary(Of String, Long)
            For Each row As DataRow In gruppen.Rows
                Dim cfgFile As String = GetGcfPath(CynoDor.Data.DataTools.GetTrimmedRecValueS(row, "CFG_Datei"))
                Dim startTable As String = If(IO.File.Exists(cfgFile), GetSyncStartTable(New Gcf(cfgFile)), Nothing)
                gruppenSyncIdStarttable(CynoDor.Data.DataTools.GetTrimmedRecValueS(row, "Gruppenname")) = SynchronisationsBaseBL.GetSyncId(startTable, DataGis)
            Next
            Dim exportGruppe As String = ""
            If DataGis.Selection.RowCount > 0 Then
                Dim gruppenId As String = DataGis.Table("Relationen").ExecuteScalar("Select Gruppen_ID from Relationen where Tabelle = " & DataGis.HandleQuotes(DataGis.Selection.BaseTableName), True)
                Dim found As DataRow() = gruppen.Select("Gruppen_ID = " & gruppenId)
                If found.Length > 0 Then exportGruppe = CynoDor.Data.DataTools.GetTrimmedRecValueS(found(0), "Gruppenname")
            End If
            Using dlg As New CynoDor.Developer.Win.Dialogs.SynchronisationManagerDLG(exportGruppe, gruppen, UserName, gruppenSyncIdStarttable)
                Return dlg.ShowDialog()
            End Using
        End Function

        ''' <summary>
        ''' Checks that the application's tables can be synchronised (SynchronisationsBL.Initialize); its messages are shown.
        ''' </summary>
        Public Function InitSynchronisation(applicationName As String, configurationFile As String) As Boolean
            Return GetSynchronisationsBL(applicationName, configurationFile) IsNot Nothing
        End Function

        ''' <summary>The project's Pfade table (open in MapInfo): where the groups' programs stand.</summary>
        Public Function GetDataTablePfade() As DataTable
            Return DataGis.Table(CynoDor.Data.Tables.User.Pfade.TableName).GetDataTable()
        End Function

        Public Function SynchronisationExport(applicationName As String, configurationFile As String, ByRef syncRow As CynoDor.Data.Tables.User.Syncronisationsverwaltung.SyncManagerRow, ByRef msg As String, statusSetter As StatusSetterDelegate) As Boolean
            Dim bl = GetSynchronisationsBL(applicationName, configurationFile)
            Return bl IsNot Nothing AndAlso bl.StartExport(syncRow, msg, statusSetter)
        End Function

        Public Function SynchronisationImport(applicationName As String, configurationFile As String, ByRef syncData As CynoDor.Data.Tables.User.Syncronisationsverwaltung.SynchronDataAndObj, ByRef msg As String, statusSetter As StatusSetterDelegate) As Boolean
            Dim bl = GetSynchronisationsBL(applicationName, configurationFile)
            Return bl IsNot Nothing AndAlso bl.StartImport(syncData, msg, statusSetter)
        End Function

        Public Function SynchronisationVerwerfen(applicationName As String, configurationFile As String, ByRef syncData As CynoDor.Data.Tables.User.Syncronisationsverwaltung.SynchronDataAndObj, ByRef msg As String) As Boolean
            Dim bl = GetSynchronisationsBL(applicationName, configurationFile)
            Return bl IsNot Nothing AndAlso bl.ExportVerwefen(syncData, msg)
        End Function

        ''' <summary>
        ''' The synchronisation from the configuration's sync start table, initialised; Nothing when Initialize refused
        ''' (it has shown why).
        ''' </summary>
        Private Function GetSynchronisationsBL(applicationName As String, configurationFile As String) As SynchronisationsBL
            SetAppName(applicationName)
            Dim cfg As New Gcf(GetGcfPath(configurationFile))
            Dim bl As New SynchronisationsBL
            AddHandler bl.ShowMessage, Sub(msg) CynoDor.Win.Dialogs.MessageBox.ShowInfo(msg)
            AddHandler bl.DlgYesNoMessages, Sub(msg As String, ByRef dlgres As Boolean) dlgres = (CynoDor.Win.Dialogs.MessageBox.ShowYesNo(msg) = System.Windows.Forms.DialogResult.Yes)
            If bl.Initialize(GetSyncStartTable(cfg), cfg, DataGis) Then Return bl
            Return Nothing
        End Function

    End Class

End Namespace
