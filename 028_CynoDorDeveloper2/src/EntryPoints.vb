' Provides the entry points a host GIS application calls to open data card dialogs (Kartei) for a
' selection, open multi-editor pickers, run SQL helpers, start synchronisation or plug-in
' functions, run sewer (Kanal) tools and automatically commit tables or groups. Most card paths
' follow one order: set or copy the GIS selection, build a KarteiBL, initialise it with a
' configuration, disable the GIS window handler, show KarteiDlg modally, then refresh modified
' tables, close multi-join tables and restore the window handler. Gcf and AppName are instance
' state kept between calls, and InitDevApp decides when Gcf is rebuilt. Card methods return the
' Init result when it is not positive, 600 when the business logic requested the MapBasic
' autokartei, otherwise 1. Several entry points show caught exceptions through ApplicationInfo's
' Message and return -1 or False instead of rethrowing.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Developer.Macro
Imports CynoDor.Win.Controls
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.[Shared].Extensions

''' <summary>
''' 
'''	Ansprüche der Plug-In-AnwenderInnen 
'''	==================================== 
'''	in Hinsicht auf die Aufrufverfahren, Ereignisparameter und Ereignisverhalten
''' 
'''
'''	Reaktionsoptionen auf Ereignisse der Plug-In-Library
'''	=====================================================
'''	1-1	Objekt keinen Karteileiste geladen
'''	1-2	Objekt keinen gültigen Karteileisten-Eintrag zugeordnet 
'''	1-3	Objekt als "in der Karteileiste nicht vorhanden" geladen
'''	1-4	keine Netzobjekt-Selektion oder keine Karteileistenselektion
''' 
''' Entscheidungsgrundlagen nach Ereignisbedingungen
''' ================================================
'''	bei Reaktionsoption
''' 1-1	Aktion leeres Karteiblatt
''' 1-2	Aktion neuen Karteileistenbereich anlegen!
'''	1-3	unterschiedliche Aktionsoptionen je nach Programmparameter bzw. Vorgangsweise im CynoDor* 
''' 1-4	Aktion neuen Karteileistenbereich anlegen!
''' </summary>
''' <remarks>
''' Durchsetzung der Reaktionsoptionen bzw. der Ereignisbedingungen durch 
''' versteckte Prozeduraufrufe an die aufrufenden Programme
''' 
'''	PLUGIN_FILE_OLD("Aktion")
''' A 	leeres Karteiblatt
''' N	Aktion neuen Karteileistenbereich anlegen!
''' </remarks>
Public Class EntryPoints

#Region "Protected Properties"
    ''' <summary>
    ''' Configuration built by InitDevApp from ConfigFile and kept across calls; it is passed to
    ''' CheckLicense, to KarteiBL.Init and to the plug-in path, so a stale value survives until
    ''' InitDevApp's rebuild condition holds.
    ''' </summary>
    Protected Property Gcf As Developer.Gcf
#End Region

#Region "Private Fields"
    ''' <summary>
    ''' Stays Nothing until the AppName getter or setter runs; the getter's fallback depends on
    ''' this.
    ''' </summary>
    Private _appName As String
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' On the first read the getter falls back to "CynoDor Developer" and pushes that name to
    ''' AppInfoWin. The setter pushes every new value.
    ''' </summary>
    Public Property AppName As String
        Get
            If _appName Is Nothing Then
                ' Backup for CB functions
                _appName = "CynoDor Developer"
                AppInfoWin.SetAppName(_appName)
            End If
            Return _appName
        End Get
        Private Set(value As String)
            _appName = value
            AppInfoWin.SetAppName(_appName)
        End Set
    End Property

    ''' <summary>
    ''' Updated by InitDevApp only inside its rebuild branch, so it holds the path from which the
    ''' current Gcf was last eligible to be built.
    ''' </summary>
    Private Property ConfigFile As String

    ''' <summary>
    ''' Reset to False before each dialog and set to True by SetRunMapBasicAutokarteiAfterClosing
    ''' when KarteiBL raises RunMapBasicAutokartei; after the dialog it turns the result into 600
    ''' instead of 1.
    ''' </summary>
    Private Property RunMapBasicAutokarteiAfterClosing As Boolean

    ''' <summary>
    ''' Informationen zur aktuellen Anwendung
    ''' </summary>
    Public ReadOnly Property AppInfoWin As ApplicationInfoWin
        Get
            Return ApplicationInfoWin.GetInfoWin
        End Get
    End Property
#End Region

#Region "Public Action Methods"
    ''' <summary>
    ''' Autokartei starten
    ''' selektionsabhängig (Tabelle)
    ''' </summary>
    Public Sub ShowAutoKartei()

        ' Vorgangsweise: 
        ' 1. KEINE Selektion 
        '			return GetDevelopperKartei()
        ' 2. verlinkter Datensatz
        '			return GetDevelopperKartei()
        ' 3. unverlinkter Datensatz
        '			return GetOtherKartei()
        ' 4. INVALID_ROW (0) or INVALID_ROW (-1)
        '			NYE
        ' 5. Multidatensatz
        '			NYE


        Const tempTableName = "tmpGruppen"

        'unter Selection.Name taucht die Selectionbasetable auf
        '--> wird beim KartenpickerMultiedit ausgewertet.
        ' dieses Problem gibt es auch beim Abruf der Kartei bei verlinkten Objekten
        Dim selectionTable = AppInfoWin.DataGis.Selection.BaseTableName
        ' Copies into tmpGruppen the group columns of the Gruppen row whose Gruppen_id equals the
        ' one stored in relationen for the selection's base table; the filter expands to
        ' "Gruppen_id = (SELECT Gruppen_id FROM relationen WHERE relationen.Tabelle = <base table
        ' name after HandleQuotes>)".
        Dim temptable = AppInfoWin.MiDataGis.CreateTempTable("Gruppen", tempTableName, New List(Of String) From {"Gruppenname", "CFG_Datei", "Programm", "UserStatus"}, String.Format("{0} = (SELECT {1} FROM {2} WHERE {3}.{4} = {5})", "Gruppen_id", "Gruppen_id", "relationen", "relationen", "Tabelle", AppInfoWin.MiDataGis.HandleQuotes(selectionTable)))
        ' The rows are read into a DataTable before the temp table is closed, so gruppe stays
        ' usable afterwards.
        Dim gruppe = temptable.GetDataTable
        temptable.Close()
        ' A Nothing DataTable makes the null-conditional comparison Nothing, which If treats as
        ' False, so it ends up like zero rows with an empty name; when several rows match, only
        ' the first counts.
        Dim cfgName = If(gruppe?.Rows.Count > 0, gruppe.Rows(0).GetString("CFG_Datei"), "")
        If cfgName.IsNotEmpty Then
            'GQ und ALB
            Dim sProg = gruppe.Rows(0).GetString("Programm")
            ' Path.Combine returns cfgName unchanged when it is already rooted, so absolute
            ' entries in CFG_Datei bypass AppPath.
            Dim completeCfgName = IO.Path.Combine(ApplicationInfo.GetInfo.AppPath, cfgName)
            Dim applicationName = GetApplicationName(cfgName, sProg)
            ' A UserStatus below 3 is passed as vollLizenz = True; for example 2 gives True, while
            ' 3 (the value given as the GetInt32 fallback) or higher gives False.
            Dim userStatus = gruppe.Rows(0).GetInt32("UserStatus", 3)
            ' An empty list is passed because nothing was saved on this path, unlike
            ' ShowDeveloperKarteiFromMI, which commits a database group first.
            ShowDeveloperKartei(applicationName, completeCfgName, (userStatus < 3), AppInfoWin.DataGis.Selection.BaseTableType, selectionTable, New List(Of String))

        Else
            ' No configuration is linked to the selection's base table, so the user picks through
            ' the multi-editor instead.
            ShowMultiEditorKarteiPicker(AppInfoWin.DataGis.Selection.BaseTableType, selectionTable)
        End If
    End Sub

    ''' <summary>
    ''' Maps a config file to an application name: "ALK_ALB.cfg" or any name containing ALKIS (per
    ''' ContainsIC) gives "ALKIS"; otherwise the program name without extension is used, so
    ''' "Wasser.cfg" with "GQ.exe" gives "GQ"; an empty cfgName gives "" regardless of programm.
    ''' </summary>
    Private Function GetApplicationName(cfgName As String, programm As String) As String
        If cfgName.IsNotEmpty Then
            Dim fileNameOnly = IO.Path.GetFileNameWithoutExtension(cfgName)
            If fileNameOnly.ContainsIC("ALKIS") Then
                Return "ALKIS"
            ElseIf fileNameOnly.ContainsIC("ALK_ALB") Then
                Return "ALKIS"
            Else
                Return IO.Path.GetFileNameWithoutExtension(programm)
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Creates a DeveloperKarteiAccelerator and calls Start, bracketed by BEGIN and END debug
    ''' entries.
    ''' </summary>
    Public Sub AccelerateDeveloperKartei()
        DebugLog("BEGIN", "EntyPoints AccelerateDeveloperKartei")
        Dim developerKarteiAccelerator = New DeveloperKarteiAccelerator
        developerKarteiAccelerator.Start()
        DebugLog("END", "EntyPoints AccelerateDeveloperKartei")
    End Sub

    ''' <summary>
    ''' Datenkarteikarte öffnen
    ''' </summary>
    Public Function ShowDeveloperKarteiFromMI(ByVal applicationName As String, ByVal applicationConfigFile As String, ByVal groupId As String, ByVal vollLizenz As Boolean, Optional ByVal showInitErrors As Boolean = True) As Integer

        Dim gisapp = AppInfoWin.MainGis.GisData
        ' groupId is converted to a Guid with Guid.Empty as the fallback argument before the group
        ' is looked up.
        Dim groupObj = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetGroup(groupId.ConvertTo(Guid.Empty))
        ' When the group is missing, groupObj?.IsDatabase is Nothing and counts as False, giving
        ' an empty list; for a database group SaveGroup commits its changed open tables and its
        ' names become the tables KarteiBL refreshes later.
        Dim tablesToRefresh = If(groupObj?.IsDatabase, SaveGroup(groupObj), New List(Of String))
        ApplicationInfo.GetInfo.AccessLog.EnableLogging(groupObj)

        ' Selection.Set(0, "") precedes CopySelection; the BaseTableType and BaseTableName read
        ' afterwards are what is handed to ShowDeveloperKartei.
        gisapp.Selection.Set(0, "")
        DebugLog("BEFORE CopySelection", "EntyPoints ShowDeveloperKartei")
        gisapp.CopySelection()
        DebugLog("AFTER CopySelection", "EntyPoints ShowDeveloperKartei")

        Return ShowDeveloperKartei(applicationName, applicationConfigFile, vollLizenz, gisapp.Selection.BaseTableType, gisapp.Selection.BaseTableName, tablesToRefresh)
    End Function

    ''' <summary>
    ''' Opens the data card for the given selection and returns -1 on errors caught by the outer
    ''' handler, the Init result when it is zero or less or 500, and otherwise 600 or 1 depending on
    ''' the autokartei request.
    ''' </summary>
    Public Function ShowDeveloperKartei(ByVal applicationName As String, ByVal applicationConfigFile As String, ByVal vollLizenz As Boolean, selectionType As IGis.TableType, selectionBaseTable As String, tablesToRefresh As List(Of String)) As Integer

        Try
            DebugLog("BEGIN", "EntyPoints ShowDeveloperKartei")
            DebugLog($"Karteikarte {applicationName} (Volllizenz: {vollLizenz}).", "EntyPoints ShowDeveloperKartei")
            ' The InfoException is thrown before the inner Try, so the outer Catch shows it and
            ' the method returns -1.
            If String.IsNullOrEmpty(applicationName) Then
                Throw New [Shared].Error.InfoException("Für diese Selektion ist keine Karteikarte definiert.")
            End If

            Dim bl As New Developer.KarteiBL(vollLizenz)
            ' Tables committed before opening are registered so the later RefreshModifiedTables
            ' call includes them.
            bl.SelectionNameManager.AddModifiedTables(tablesToRefresh)

            Dim anymore As Integer
            Dim disableWindowHandler As Boolean
            Dim changedWindowHandler As Boolean
            ' Runs before the inner Try, so a failure here is shown by the outer Catch and returns
            ' -1 while the window handler is still untouched.
            InitDevApp(applicationName, applicationConfigFile)
            Try
                ' A licence failure lands in the inner Catch with anymore still 0, so the method
                ' returns 0 and no dialog appears.
                AppInfoWin.CheckLicense(Gcf)
                Dim gis = AppInfoWin.MainGis
                'KarteiBL basic autokartei handling
                RunMapBasicAutokarteiAfterClosing = False
                AddHandler bl.ShowMessage, AddressOf ShowMessageBox
                AddHandler bl.ShowPrimKeyDlg, AddressOf ShowPrimaryKeyDialog
                DebugLog("BEFORE new KarteiDlg ", "EntyPoints ShowDeveloperKartei")
                Using frmKartei As New Developer.Win.Dialogs.KarteiDlg(bl)
                DebugLog("AFTER new KarteiDlg ", "EntyPoints ShowDeveloperKartei")
                ' The previous DisableWindowHandler value is saved, and changedWindowHandler marks
                ' that the Finally block must restore it.
                disableWindowHandler = gis.GisApplication.DisableWindowHandler
                changedWindowHandler = True
                gis.GisApplication.DisableWindowHandler = True

                DebugLog("BEFORE MainGIS.GisData.Selection.Set ", "EntyPoints ShowDeveloperKartei")
                ' The selection passed in is applied to the main GIS before Init, so Init works on
                ' this selection.
                gis.GisData.Selection.Set(selectionType, selectionBaseTable)
                DebugLog("AFTER MainGIS.GisData.Selection.Set ", "EntyPoints ShowDeveloperKartei")

                DebugLog("BEFORE bl.Init ", "EntyPoints ShowDeveloperKartei")
                ' The last argument is 0 here, while ExecutePlugInFunction passes 1.
                anymore = bl.Init(Gcf, gis, 0)
                DebugLog("AFTER bl.Init ", "EntyPoints ShowDeveloperKartei")
                ' Returning from inside Using and Try still disposes the dialog, runs the Finally
                ' that restores the window handler and logs END; the dialog is never shown for
                ' these values.
                If anymore <= 0 OrElse anymore = 500 Then
                    Return anymore
                End If
                ' The handler is attached only after Init, so RunMapBasicAutokartei events raised
                ' during Init do not set the flag.
                AddHandler bl.RunMapBasicAutokartei, AddressOf SetRunMapBasicAutokarteiAfterClosing
                frmKartei.InitDlg()
                frmKartei.ShowDialog()
                ' The dialog is modal, so the flag set by the event handler during ShowDialog is
                ' read here: 600 if it was requested, otherwise 1.
                anymore = If(RunMapBasicAutokarteiAfterClosing, 600, 1)
                bl.RefreshModifiedTables(Nothing)
                gis.GisData.CloseMultiJoinTables()
                End Using
            Catch ex As Exception
                Dim abort As Exception = ex
                ' InfoException and WarningException are shown unchanged, for example the one from
                ' ShowPrimaryKeyDialog; any other exception is wrapped together with bl in a
                ' DeveloperException.
                If bl IsNot Nothing AndAlso Not TypeOf ex Is [Shared].Error.InfoException AndAlso Not TypeOf ex Is [Shared].Error.WarningException Then
                    abort = New Fehler.DeveloperException(bl, ex)
                End If
                ApplicationInfo.GetInfo.Message.Show(abort)
            Finally
                ' The restore happens only when the value was changed and ApplicationGis still
                ' exists.
                If changedWindowHandler AndAlso AppInfoWin.ApplicationGis IsNot Nothing Then
                    AppInfoWin.ApplicationGis.DisableWindowHandler = disableWindowHandler
                End If
            End Try
            ' After a caught inner exception anymore keeps its last value: 0 before Init, the Init
            ' result after it, or 600 or 1 if the failure came after the dialog.
            Return anymore
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
            Return -1
        Finally
            DebugLog("END", "EntyPoints ShowDeveloperKartei")
        End Try
    End Function

    ''' <summary>
    ''' Gcf is rebuilt when developer mode is on, no Gcf exists, or Gcf.AppName or AppName differs
    ''' from applicationName; reading AppName here can trigger its "CynoDor Developer" fallback on
    ''' first use. A second call with the same name outside developer mode keeps the old Gcf even if
    ''' applicationConfigFile differs.
    ''' </summary>
    Private Sub InitDevApp(applicationName As String, applicationConfigFile As String, Optional initConfig As Boolean = True)
        DebugLog("BEGIN", "EntyPoints INITDevApp")
        If ApplicationInfo.GetInfo().UserSettings.DeveloperMode OrElse Gcf.IsNull() OrElse Gcf.AppName <> applicationName OrElse AppName <> applicationName Then
            ConfigFile = applicationConfigFile
            ' With initConfig False, the config path is updated but Gcf is kept unless developer
            ' mode is on; the callers in this class use the default True.
            If initConfig OrElse ApplicationInfo.GetInfo().UserSettings.DeveloperMode Then
                'Init Gcf
                Gcf = New Developer.Gcf(ConfigFile)
            End If
        End If
        ' Set on every call, which also pushes the name to AppInfoWin.
        AppName = applicationName
        DebugLog("END", "EntyPoints INITDevApp")
    End Sub

    ''' <summary>
    ''' Event handler for KarteiBL.RunMapBasicAutokartei; it only sets the flag, and the calling
    ''' method turns it into the return value 600 after the dialog.
    ''' </summary>
    Private Sub SetRunMapBasicAutokarteiAfterClosing()
        RunMapBasicAutokarteiAfterClosing = True
    End Sub

    Private Sub ShowMessageBox(msg As String)
        MessageBox.Show(msg)
    End Sub

    ''' <summary>
    ''' Handler for KarteiBL.ShowPrimKeyDlg: any result other than OK throws a WarningException; if
    ''' it reaches ShowDeveloperKartei's inner Catch it is shown without DeveloperException
    ''' wrapping.
    ''' </summary>
    Private Sub ShowPrimaryKeyDialog(dlgInfo As Project.ManagementData.Config.GcfDialogInfo, keyVal As String)
        Dim keyDlg = New Developer.Win.Dialogs.PrimaryKeyDLG(dlgInfo, keyVal, AppInfoWin.MainGis)
        If keyDlg.ShowDialog <> DialogResult.OK Then
            Throw New [Shared].Error.WarningException($"Der für das selektierte Objekt definierte Primärschlüssel ({dlgInfo.Schluesselspalte}={keyVal}) kommt mehrfach mal in der Tabelle {dlgInfo.Tabelle} vor.{Environment.NewLine}Die Karteikarte wird geschlossen.{Environment.NewLine}Bitte kontaktieren Sie Ihren Administrator.")
        End If
    End Sub

    ''' <summary>
    ''' The arguments are forwarded in a different order: applicationPath comes before
    ''' configurationFile in the call to AppInfoWin.CheckConfigFile.
    ''' </summary>
    Public Function CheckConfigFile(ByVal applicationName As String, ByVal configurationFile As String, Optional ByVal applicationPath As String = "") As Integer
        Try
            Return AppInfoWin.CheckConfigFile(applicationName, applicationPath, configurationFile)
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
            Return -1
        End Try
    End Function

    Public Function DeleteLinkedData(ByVal applicationName As String, ByVal applicationPath As String, ByVal configurationFile As String, baseTableName As String, selTableName As String, vollversion As Boolean) As Boolean
        Try
            Return AppInfoWin.DeleteLinkedDataMain(applicationName, applicationPath, configurationFile, baseTableName, selTableName, vollversion)
        Catch ex As Exception
            ' The error is shown through ApplicationInfoDev's Message, and False is returned.
            ApplicationInfoDev.GetInfo.Message.Show(ex)
            Return False
        End Try
    End Function

    Public Shared Function DoSql(ByVal sqlCommand As String, ByVal destTableName As String, ByVal noSelect As Boolean, ByVal doLink As Boolean, ByVal hide As Boolean) As Boolean
        Try
            ' A new MacroParser is created for every call; exceptions are shown and turned into
            ' False.
            Dim mcp = New MacroParser
            Return mcp.DoSql(sqlCommand, destTableName, noSelect, doLink, hide)
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the SQL command on the data source of tableName (the mixed data layer: MapInfo or the table's database);
    ''' MapBasic reaches it through 022's ExecuteSQL.
    ''' </summary>
    Public Shared Function ExecuteSQL(ByVal sqlCommand As String, ByVal tableName As String) As Boolean
        Return ApplicationInfoWin.GetInfoWin.MixDataGis.Execute(sqlCommand, tableName)
    End Function

    ''' <summary>
    ''' The single value the SQL command gives on the data source of tableName (022's ExecuteSQLScalar).
    ''' </summary>
    Public Shared Function ExecuteSQLScalar(ByVal sqlCommand As String, ByVal tableName As String) As String
        Return ApplicationInfoWin.GetInfoWin.MixDataGis.ExecuteScalar(sqlCommand, tableName)
    End Function

    Public Shared Function GetSqlQueryColumns(ByVal tableName As String, ByVal useAlias As Boolean) As String
        ' The GetInfoWin instance is held as ApplicationInfoDev to reach GetQueryColumns;
        ' exceptions are not caught here, unlike DoSql.
        Dim ai As ApplicationInfoDev = ApplicationInfoWin.GetInfoWin
        Return ai.GetQueryColumns(tableName, useAlias)
    End Function

    Public Shared Function OpenOrRefreshTableInMi(ByVal tableName As String, ByVal destTableName As String, ByVal sqlCmd As String, ByVal destTablePath As String) As Boolean
        ' Same access pattern as GetSqlQueryColumns, and exceptions propagate to the caller.
        Dim ai As ApplicationInfoDev = ApplicationInfoWin.GetInfoWin
        Return ai.OpenOrRefreshTableInMi(tableName, destTableName, sqlCmd, destTablePath)
    End Function

    ''' <summary>
    ''' Erstellt eine Gruppenauswahl mit Hilfe der Gispicker-Sicht.
    ''' Es sollte dann die Gruppenauswahl und die Auswahl der Tabelle gezeigt werden.
    ''' Der MultiEditor erstellt aus den ausgewählten Datensätzen Datenkarteikarten.
    ''' </summary>
    Public Overridable Function ShowMultiEditorGisPicker(ByVal rechtswert As Double, ByVal hochwert As Double, radius As Double, winId As Integer) As Integer
        ' Only AppInfoWin's name is reset; the _appName field keeps its value, so InitDevApp's
        ' AppName comparison still sees the last card's name.
        AppInfoWin.SetAppName(Nothing)
        Dim gis = AppInfoWin.MainGis
        Dim multiEditor = New Developer.MultiEditorGisPickerBL(gis)
        ' Lets the business logic ask the user for a table through DlgGispickerChooseTable when it
        ' needs one.
        AddHandler multiEditor.ChooseTable, AddressOf DlgGispickerChooseTable
        ' If InitializeBl leaves the business logic uninitialized, 0 is returned and no
        ' dialog is shown.
        multiEditor.InitializeBl(rechtswert, hochwert, radius, winId)
        If Not multiEditor.IsInitialized Then
            Return 0
        End If
        Return GetGispickerDlg(multiEditor)
    End Function

    ''' <summary>
    ''' Same Set(0, "") and CopySelection sequence as ShowDeveloperKarteiFromMI, then the copied
    ''' base table drives the picker.
    ''' </summary>
    Public Function ShowMultiEditorKarteiPickerFromMI() As Integer
        Dim gisapp = AppInfoWin.MainGis.GisData
        gisapp.Selection.Set(0, "")
        gisapp.CopySelection()
        Return ShowMultiEditorKarteiPicker(gisapp.Selection.BaseTableType, gisapp.Selection.BaseTableName)
    End Function

    Public Function ShowMultiEditorKarteiPicker(selectionType As IGis.TableType, baseTableName As String) As Integer
        AppInfoWin.SetAppName(Nothing)
        Dim gis = AppInfoWin.MainGis
        Dim multiEditor = New Developer.MultiEditorGisPickerBL(gis)
        AddHandler multiEditor.ChooseTable, AddressOf DlgGispickerChooseTable
        ' The selection is applied before InitializeBl, which is called without coordinates and so
        ' works from the selection.
        gis.GisData.Selection.Set(selectionType, baseTableName)
        multiEditor.InitializeBl()
        If Not multiEditor.IsInitialized Then
            Return 0
        End If
        Return GetGispickerDlg(multiEditor)
    End Function


    ''' <summary>
    ''' Copies the selection first, then forwards tableName with the copied base table type and
    ''' name.
    ''' </summary>
    Public Function ShowMultiEditorAutoMenuPickerFromMI(tableName As String) As Integer
        Dim gisapp = AppInfoWin.MainGis.GisData
        gisapp.Selection.Set(0, "")
        gisapp.CopySelection()
        Return ShowMultiEditorAutoMenuPicker(tableName, gisapp.Selection.BaseTableType, gisapp.Selection.BaseTableName)
    End Function

    Public Overridable Function ShowMultiEditorAutoMenuPicker(tableName As String, selectionType As IGis.TableType, baseTableName As String) As Integer

        AppInfoWin.SetAppName(Nothing)
        Dim gis = AppInfoWin.MainGis
        Dim multiEditor = New Developer.MultiEditorGisPickerBL(gis)
        AddHandler multiEditor.ChooseTable, AddressOf DlgGispickerChooseTable
        gis.GisData.Selection.Set(selectionType, baseTableName)
        ' tableName is passed on to InitializeBl; if the business logic stays uninitialised, 0 is
        ' returned without a dialog.
        multiEditor.InitializeBl(tableName)
        If Not multiEditor.IsInitialized Then
            Return 0
        End If
        Return GetGispickerDlg(multiEditor)
    End Function

    ''' <summary>
    ''' When the user cancels, chosenTable is left as the caller set it; the chosen index is not
    ''' used.
    ''' </summary>
    Private Sub DlgGispickerChooseTable(tablelist As List(Of String), ByRef chosenTable As String)
        Dim table As String = Nothing
        Dim index = 0
        Dim ok = Win.Dialogs.ChooseDLG.GetChooseDLG(tablelist.ToArray, "Wählen Sie die gewünschte Tabelle", "Auswahl", table, index)
        If Not ok Then
            Return
        End If
        chosenTable = table
    End Sub

    ''' <summary>
    ''' Multi-Datenkarteikartei öffnen
    ''' </summary>
    Private Function GetGispickerDlg(pickerBL As Developer.MultiEditorGisPickerBL) As Integer
        ' Always created with True, and neither InitDevApp nor CheckLicense runs on this path.
        Dim bl As New Developer.KarteiBL(True)         ' Datenkartei-Businesslogik

        Dim gis = AppInfoWin.MainGis
        'Developergcf
        Dim anymore As Integer = bl.Init(pickerBL.GisPickerGcf, gis, 0)
        Dim disableWindowHandler As Boolean
        Dim changedWindowHandler As Boolean
        ' Any positive Init result, 500 included, leads to the dialog here; zero or less is
        ' returned as it is.
        If anymore > 0 Then
            Try
                disableWindowHandler = gis.GisApplication.DisableWindowHandler
                changedWindowHandler = True
                gis.GisApplication.DisableWindowHandler() = True

                'KarteiBL basic autokartei handling
                RunMapBasicAutokarteiAfterClosing = False
                AddHandler bl.RunMapBasicAutokartei, AddressOf SetRunMapBasicAutokarteiAfterClosing

                Using karteiDlg As New Developer.Win.Dialogs.KarteiDlg(bl)      ' Dialog Datenkartei
                    ' The picker's HeaderColumns are passed to InitDlg, unlike the single-card
                    ' path.
                    karteiDlg.InitDlg(pickerBL.HeaderColumns)
                    karteiDlg.ShowDialog()
                End Using
                anymore = If(RunMapBasicAutokarteiAfterClosing, 600, 1)

                bl.RefreshModifiedTables(Nothing)
                gis.GisData.CloseMultiJoinTables()
            Catch ex As Exception
                ' Shown unwrapped; anymore then keeps the Init result if the failure happened
                ' before the 600/1 assignment.
                ApplicationInfo.GetInfo.Message.Show(ex)
            Finally
                ' Restores the saved window handler value only if it was changed and
                ' GisApplication still exists.
                If gis.GisApplication IsNot Nothing AndAlso changedWindowHandler Then
                    gis.GisApplication.DisableWindowHandler() = disableWindowHandler
                End If
            End Try
        End If
        Return anymore
    End Function

    Public Function ShowSyncManager() As Integer
        Try
            ' Exceptions are shown and turned into -1.
            Return AppInfoWin.ShowSyncManager()
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Synchronisation 'tun'...
    ''' </summary>
    Public Function InitSynchronisation(ByVal applicationName As String, ByVal configurationFile As String) As Boolean
        Try
            ' Exceptions are shown and turned into False.
            Return AppInfoWin.InitSynchronisation(applicationName, configurationFile)
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Plug-in Aufruf
    ''' </summary>
    ''' <remarks>kann nur mit Parameterübergabe konfiguriert werden</remarks>
    Public Sub ExecutePlugInFunction(ByVal applicationName As String, ByVal applicationPath As String, ByVal configurationFile As String, ByVal functionName As String)

        ' A configurationFile not found as given (absolute or relative to the current directory)
        ' is combined with applicationPath, without checking again whether it exists.
        If Not IO.File.Exists(configurationFile) Then
            configurationFile = IO.Path.Combine(applicationPath, configurationFile)
        End If

        Dim bl As New Developer.KarteiBL(True)

        ' Unlike ShowDeveloperKartei, there is no Try here, so exceptions from InitDevApp, Init or
        ' the plug-in call reach the caller.
        InitDevApp(applicationName, configurationFile)

        ' The Init result is ignored, and the plug-in function runs regardless.
        bl.Init(Gcf, AppInfoWin.MainGis, 1)
        bl.ExecutePlugInFunction(functionName)

    End Sub

#Region "Kanal"
    ''' <summary>
    ''' Kanalplayer starten
    ''' </summary>
    ''' <remarks>
    ''' !!!! Abhängig von Betriebssystemversion und VC Version
    ''' </remarks>
    Public Function KanalDvd(objektbezeichnung As String, table As String, typ As Integer) As Integer
        Try
            DebugLog("BEGIN", "KanalDVD")

            Throw New NotImplementedException("Kanalplayer muss für 64 Bit neu implementiert werden")

        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' DBase-Info für Benutzer anzeigen
    ''' </summary>
    Public Sub KanalDbInfo()

        ' The Schacht table's database connection is resolved through the main GIS; when none is
        ' found, only an info message is shown.
        Dim kanalDBInfos = New Developer.Kanal.DatabaseInfos(AppInfoWin.MainGis)

        ' DB Info anzeigen
        Dim output = New System.Text.StringBuilder
        If kanalDBInfos.SchachtDatabase.IsNull() Then
            Win.Dialogs.MessageBox.ShowInfo("Konnte keine Datenbankverbindung für Tabelle Schacht ermitteln!" & Environment.NewLine & "Tabelle Schacht möglicherweise nicht geöffnet!")
        Else
            ' Database type, server, name and version are combined into one message box, one line
            ' each.
            output.AppendLine("Datenbanksystem: " & kanalDBInfos.GetDatabaseTyp)
            output.AppendLine("Server: " & kanalDBInfos.GetServer)
            output.AppendLine("Datenbank: " & kanalDBInfos.GetDatabase)
            output.AppendLine("Version: " & kanalDBInfos.GetDBVersion)
            MessageBox.Show(output.ToString(), "Kanal")
        End If
    End Sub

    ''' <summary>
    ''' Startknoten ermitteln
    ''' </summary>
    Public Function KanalLaengsschnitt(ByRef startknoten As String, ByRef endknoten As String) As Integer
        Try
            DebugLog("BEGIN", "KanalLaengsschnitt")
            ' Returns 1 when Verfolgung completes with startknoten and endknoten, and -1 after
            ' showing any exception.
            Dim laengsschnitt As New Developer.Kanal.Laengsschnitt(AppInfoWin.MainGis.GisData)
            Try
                laengsschnitt.Verfolgung(startknoten, endknoten)
                Return 1
            Finally
                If laengsschnitt IsNot Nothing Then
                    laengsschnitt = Nothing
                End If
            End Try
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Strangverfolgung
    ''' </summary>
    Public Function KanalStrangverfolgung(ByVal knoten As Long, ByVal inFliessrichtung As Boolean) As Integer

        Try
            DebugLog("BEGIN", "KanalStrangverfolgung")
            ' Same pattern: 1 after Verfolgung from the given node and direction, -1 after a shown
            ' exception.
            Dim strangverfolgung As New Developer.Kanal.Strangverfolgung(AppInfoWin.MainGis.GisData)
            Try
                strangverfolgung.Verfolgung(knoten, inFliessrichtung)
                Return 1
            Finally
                If strangverfolgung IsNot Nothing Then
                    strangverfolgung = Nothing
                End If
            End Try
        Catch ex As Exception
            ApplicationInfo.GetInfo.Message.Show(ex)
        End Try
        Return -1
    End Function

#End Region ' Kanal

#End Region

#Region "AutomaticCommit"
    Public Function CommitTableOrGroup(ByVal tableId As String) As Boolean
        ' An empty id returns False without logging.
        If tableId.IsEmpty Then
            Return False
        End If
        ApplicationInfo.GetInfo.Debug.Write($"tableid {tableId}", "CommitTable")
        Dim committed = False
        Try
            With ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                ' A missing table returns False from inside the Try.
                Dim table = .GetTable(tableId.ConvertTo(Of Guid)())
                If table.IsNull() Then
                    Return False
                End If
                ' The group reference is loaded before Group is read.
                table.GroupReference.LazyLoad()
                Dim group = table.Group
                ' If the group's AutoCommit equals "Group" (case-insensitive), every open
                ' table of the group is saved; otherwise only this table is saved. Only
                ' database tables or groups are refreshed afterwards. committed becomes True
                ' even when nothing had changed.
                If group.IsNotNull AndAlso (group.AutoCommit).IsEqual("Group", True) Then
                    ApplicationInfo.GetInfo.Debug.Write($"Savegroup {group.Name}", "CommitTable")
                    SaveGroup(group)
                    committed = True
                    If group.IsDatabase Then
                        RefreshGroup(group)
                    End If
                Else
                    ApplicationInfo.GetInfo.Debug.Write($"Savetable {table.DisplayName}", "CommitTable")
                    SaveTable(table)
                    committed = True
                    If table.IsDatabase Then
                        RefreshTable(table)
                    End If
                End If
            End With
        Catch ex As Exception
            ApplicationInfo.GetInfo().Message.Show(ex)
        End Try
        ' committed is set before any refresh, so a failure while refreshing is shown and True is
        ' still returned.
        Return committed
    End Function

    ''' <summary>
    ''' Alle Tabellen einer Gruppe bearbeiten:
    ''' - speichern
    ''' - refreshen
    ''' </summary>
    Private Function SaveGroup(group As Project.ManagementData.Group) As List(Of String)
        ' Collects one entry per open table: the committed name, or "" when unchanged; for example
        ' A changed, B unchanged and C not open gives {"A", ""}.
        Dim result As List(Of String) = New List(Of String)
        If group.IsNull Then
            Return result
        End If
        ' The group's table collection is loaded before iterating.
        group.Table.LazyLoad()

        For Each table In group.Table
            table.DatabasePathReference.LazyLoad()
            If table.OpenInMi Then
                result.Add(SaveTable(table))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Wirft exception, wenn table null ist!
    ''' </summary>
    Private Function SaveTable(table As Project.ManagementData.Table) As String
        ' The MapInfo table is looked up by DisplayName; the returned name is the table object's
        ' Name, not DisplayName.
        Dim tableObj = AppInfoWin.MiDataGis.Table(table.DisplayName)
        If tableObj.HasChanged Then
            tableObj.Commit(True, IGisData.ITable.CommitAutomatic.CommitManual, IGisData.ITable.ConvertObjects.MergeObjects)
            Return tableObj.Name
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Alle Tabellen einer Gruppe bearbeiten:
    ''' - refreshen
    ''' </summary>
    Private Function RefreshGroup(group As Project.ManagementData.Group, Optional tables As List(Of String) = Nothing) As Boolean
        ' Returns False only for a missing group and True otherwise, even when nothing was
        ' refreshed; the callers in this class never pass tables, so only RefreshOnSave decides.
        If group.IsNull Then
            Return False
        End If

        ' Read before refreshing so the loop can tell whether the selection's base table was among
        ' the refreshed tables.
        Dim selBaseTableName As String = AppInfoWin.MiDataGis.Selection.BaseTableName
        Dim refreshed As Boolean
        group.Table.LazyLoad()
        Dim selectionBaseTableRefreshed As Boolean
        For Each table In group.Table
            table.DatabasePathReference.LazyLoad()
            table.TableMetaData.LazyLoad()
            If Not table.IsDatabase Then
                Continue For
            End If
            If table.OpenInMi AndAlso (table.RefreshOnSave OrElse (tables.IsNotNull AndAlso table.DisplayName.IsIn(tables))) Then
                ' The comparison ignores case, and once True the flag stays True.
                selectionBaseTableRefreshed = selectionBaseTableRefreshed OrElse table.DisplayName.IsEqual(selBaseTableName, True)
                ApplicationInfo.GetInfo.Debug.Write($"refresh {table.DisplayName}", "RefreshGroup")
                RefreshTable(table)
                refreshed = True
            End If
        Next
        If refreshed Then
            ' Temp tables are closed only after at least one refresh; the selection is closed too
            ' only when its base table was refreshed.
            CloseMiTempTables(selectionBaseTableRefreshed)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Wirft exception, wenn table null ist!
    ''' </summary>
    Private Sub RefreshTable(table As Project.ManagementData.Table)
        ' Looks up the MapInfo table by DisplayName and refreshes it.
        AppInfoWin.MiDataGis.Table(table.DisplayName).Refresh()
    End Sub

    ''' <summary>
    ''' Alle temporäre Tabellen in MapInfo schließen.
    ''' </summary>
    ''' <param name="closeSelection">Soll die Selektion geschlossen werden?</param>
    Private Sub CloseMiTempTables(closeSelection As Boolean)
        ' Failures are written to the protocol instead of being shown to the user.
        Try
            Dim miApp = AppInfoWin.MiApplicationGis

            For Each tableName In miApp.Tables.GetList(True)
                Dim tableObj = AppInfoWin.MiDataGis.Table(tableName)
                ' Only temporary tables are closed; other open tables remain.
                If tableObj.Temporary Then
                    tableObj.Close
                End If
            Next

            ' Neusel.wor schließen
            miApp.Window(1008).Close

            ' Closing the selection is left to the caller's decision.
            If closeSelection Then
                AppInfoWin.MiDataGis.Selection.Close
            End If
        Catch ex As Exception
            ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' All BEGIN/END and step markers in this class go through here to ApplicationInfo's debug
    ''' output, under the given category.
    ''' </summary>
    Private Sub DebugLog(ByVal message As String, ByVal category As String)
        ApplicationInfo.GetInfo.Debug.Write(message, category)
    End Sub

End Class 'EntryPoints
