' Synchronises a set of GIS tables with an exchange folder in both directions. StartExport writes
' every row tagged with a sync id to files in the folder, together with the lookup and history
' tables. StartImport reads such a folder back, checks its structure and keys, replaces the tagged
' rows and archives the files into a zip. Initialize must run first: it fills the table
' dictionary, the lookup, import-only and no-sync lists, the history-table info and the
' LinkedTables helper that every later call reads. Steps report failure through a ByRef message
' and user questions go out through the DlgYesNoMessages event, while a shared writer records a
' text protocol and the nested ColumnUpdate class renumbers clashing numeric keys across linked
' columns.
Imports System.IO
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Gis.MI
Imports CynoDor.Shared.Tools
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Project.ManagementData.Config.Tables
Imports CynoDor.Data.Tables.GisMiMeta
Imports CynoDor.Data.Tables.User
Imports CynoDor.Data.Tables.User.Syncronisationsverwaltung
Imports CynoDor.Resources.Resources
Imports CynoDor.Data.DataTools
Imports CynoDor.Shared.Error

Namespace Global.CynoDor.Developer
    ''' <summary>
    ''' Holds all table state between Initialize and the later StartExport, StartImport or
    ''' ExportVerwefen calls, so those calls depend on a successful Initialize on the same instance.
    ''' </summary>
    Public Class SynchronisationsBL
        Inherits SynchronisationsBaseBL

        ''' <summary>
        ''' Raised with the finished text whenever a check stops a public operation; the text
        ''' already carries the prefix or the trailing WRN_0063 line added at the call site.
        ''' </summary>
        Public Event ShowMessage(msg As String)
        ''' <summary>
        ''' The handler answers through the ByRef flag. If no handler is attached, RaiseEvent does
        ''' nothing and the flag keeps the value the caller set beforehand, for example True for the
        ''' commit question from Initialize and False for the overwrite question in CheckExportPath.
        ''' </summary>
        Public Delegate Sub DlgYesNoMessagesEventHandler(msg As String, ByRef dlgres As Boolean)
        Public Event DlgYesNoMessages As DlgYesNoMessagesEventHandler
        ''' <summary>
        ''' Keyed by table name and filled once by LinkedTables.SetListAllBaseTables during
        ''' Initialize. Every loop over all tables walks this dictionary, and the TableType of each
        ''' entry decides whether a table is synced, only imported or treated as a lookup. Indexing
        ''' it with a name that is not a key throws KeyNotFoundException.
        ''' </summary>
        Private ReadOnly _allBaseTablesAllLayers As Dictionary(Of String, TabellenInfo) = New Dictionary(Of String, TabellenInfo)
        Private WithEvents _linkedTables As LinkedTables
        ''' <summary>
        ''' Refers to the writer of whichever protocol is being written: StartExport assigns its
        ''' Using writer and StartImport creates its own. ProtokollAddLine writes through it, so it
        ''' may only be used while one of those runs is active.
        ''' </summary>
        Private _protocolFile As StreamWriter
        Private _linkBL As GcfLink
        Private _gcf As Gcf
        Private _dataGis As IGisData
        ''' <summary>
        ''' The table the synchronisation is built around; on export its file receives the sync id
        ''' in its metadata, and on import that id is read back from the same table's file.
        ''' </summary>
        Private _startTable As String
        ''' <summary>
        ''' A value-type structure held in a field, so its members are changed in place through the
        ''' field. The alias and the column list are filled only during an import, the path only by
        ''' CheckExportPath.
        ''' </summary>
        Private _historyTableInfo As HistorienTabInfo
        ''' <summary>
        ''' Lookup tables from CreateNachschlageTabListe; CheckExportPath also uses this list to
        ''' place each lookup table's file in the export folder.
        ''' </summary>
        Private _lookupTableList As List(Of String)
        Private _importOnlyTableList As List(Of String)
        ''' <summary>
        ''' Set by every ProtokollAddLine call that counts as relevant; at the end of StartImport,
        ''' an import protocol without such lines is deleted.
        ''' </summary>
        Private _protokollHatWichtigeEintagungen As Boolean
        Private _noSyncTables As List(Of String)
        ''' <summary>
        ''' UserStatus of the start table's group, read in Initialize; AllTablesCheckIdCol refuses
        ''' to add a missing sync column when this value is greater than 1.
        ''' </summary>
        Private _userGroupRights As Integer

        Private Structure HistorienTabInfo
            Friend HasHistTable As Boolean
            Friend HistorienTabelle As String
            Friend HistorienTabelleAlias As String
            Friend HistorienTabellePfad As String
            Friend HistorienTabelleColumns As List(Of String)
        End Structure

        ''' <summary>
        ''' Prepares the instance for one start table and returns True only when every check passes.
        ''' The lookup, import-only and no-sync lists must exist before LinkedTables is constructed
        ''' because they are passed to it. _historyTableInfo is set before the open, editable and
        ''' save checks because each of those also covers the history table. The checks then run in
        ''' the order open, editable, save pending changes, sync column, and the first failure stops
        ''' the rest.
        ''' </summary>
        Public Function Initialize(startTable As String, cfg As Gcf, gis As IGisData) As Boolean
            Dim msg As String = ""
            Dim syncVerwaltung = New Syncronisationsverwaltung
            Dim syncId = GetSyncId(startTable, gis)
            ' A non-zero id from GetSyncId ends initialisation with False and no message, before
            ' any field of the instance is set.
            If syncId <> 0 Then Return False
            _dataGis = gis

            ' Two scalar queries: first the group id of the start table from Relationen, then that
            ' group's UserStatus. Integer.Parse throws if either result is not a whole number.
            Dim groupId As Integer = Integer.Parse(_dataGis.Table("Relationen").ExecuteScalar("Select Gruppen_ID from Relationen where Tabelle = " & _dataGis.HandleQuotes(startTable), True))
            _userGroupRights = Integer.Parse(_dataGis.Table("Gruppen").ExecuteScalar("Select UserStatus from Gruppen where Gruppen_id = " & groupId, True))
            _gcf = cfg
            _startTable = startTable
            _linkBL = _gcf.LinkBL
            _lookupTableList = CreateNachschlageTabListe()
            _importOnlyTableList = CreateImportOnlyTabListe()

            _noSyncTables = CreateNoSyncTabListe()
            _linkedTables = New LinkedTables(_startTable, _linkBL, _dataGis, _lookupTableList, _importOnlyTableList, _noSyncTables)

            ' Every failure message after this point is prefixed with WRN_0076 and a blank line,
            ' except the sync-column failure, which is shown without the prefix.
            Dim pref As String = $"{WRN_0076}{System.Environment.NewLine}"

            If syncVerwaltung.SyncTableExists = False Then
                msg = WRN_0077
                msg = String.Format(msg, "Synchronisation", System.Environment.NewLine)
                RaiseEvent ShowMessage($"{pref}{System.Environment.NewLine}{msg}")
                Return False
            End If

            ' SetListAllBaseTables fills the dictionary passed to it; a False result stops with
            ' WRN_0078 before the open checks, which read that dictionary.
            If _linkedTables.SetListAllBaseTables(_allBaseTablesAllLayers) = False Then
                RaiseEvent ShowMessage($"{pref}{System.Environment.NewLine}{WRN_0078}")
                Return False
            End If

            Dim appInfo As GcfApplicationInfo = _gcf.GetApplicationInfo()
            ' An empty or whitespace-only HistorieTabelle setting means there is no history table,
            ' and every later history branch is skipped.
            Dim historieTabelle As String = appInfo.HistorieTabelle.Trim
            _historyTableInfo.HasHistTable = False
            _historyTableInfo.HistorienTabelle = historieTabelle
            If historieTabelle <> "" Then _historyTableInfo.HasHistTable = True

            If AllTablesOpen(msg) = False Then
                msg = $"{pref}{System.Environment.NewLine}{msg}"
                RaiseEvent ShowMessage(msg)
                Return False
            End If

            If AllTablesEditable(msg) = False Then
                msg = $"{pref}{System.Environment.NewLine}{msg}"
                RaiseEvent ShowMessage(msg)
                Return False
            End If

            ' Called with showAskDlg and allowCommit both True, so the user is asked once whether
            ' pending edits may be committed before synchronising. A No answer makes it return
            ' False with WRN_0081.
            If AllTablesSaveChanges(True, True, msg) = False Then
                msg = $"{pref}{System.Environment.NewLine}{msg}"
                RaiseEvent ShowMessage(msg)
                Return False
            End If

            Dim cancel As Boolean
            ' syncId is always 0 here because a non-zero id returned earlier. cancel is set only
            ' when adding the sync column was attempted but the column still does not exist, and
            ' then WRN_0063 is appended.
            If AllTablesCheckIdCol(msg, syncId, cancel) = False Then
                If cancel Then msg &= $"{System.Environment.NewLine}{WRN_0063}"
                RaiseEvent ShowMessage(msg)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Collects lookup tables from three sources without duplicates: meta-relations whose
        ''' SyncType is Lookup, the last table of each link box's link chain, and the list table of
        ''' each drop table control. For a link box, the chain is resolved from the LinkId item and
        ''' the table of the dialog that owns the control. linkInfos(Length - 1) takes the final
        ''' NachTab, so a chain A to B to C contributes only C, and the array must hold at least one
        ''' entry.
        ''' </summary>
        Private Function CreateNachschlageTabListe() As List(Of String)
            Dim tabellenListe As New List(Of String)
            'GcfMetaRelation-Einträge prüfen
            Dim metaRelations() As GcfMetaRelationenInfo = _gcf.GetMetaRelationenInfosByKeysValues(GcfMetaRelationenInfo.Keys.SyncType.ToString, GcfMetaRelationenInfo.ValueSyncType.Lookup.ToString)
            If Not metaRelations Is Nothing Then
                For Each gcfMt As GcfMetaRelationenInfo In metaRelations
                    Dim nachschlagetab = gcfMt.Table
                    If Not tabellenListe.Contains(nachschlagetab) Then
                        tabellenListe.Add(nachschlagetab)
                    End If
                Next
            End If

            'Linklisten prüfen
            Dim cntrNfos As List(Of IGcfControlInfo) = _gcf.GetControlInfosByTyp(Gcf.CTL_LINKBOX)
            If cntrNfos IsNot Nothing Then
                For Each ci As GcfControlInfo In cntrNfos
                    Dim linkIdStr As String = ci.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkId)
                    ' The LinkId text is parsed as Long and then converted with CInt, which throws
                    ' OverflowException for values beyond the Integer range.
                    Dim linkId As Integer = CInt(Long.Parse(linkIdStr))
                    Dim dlgId As Long = ci.DialogId
                    Dim dlgInfo As GcfDialogInfo = _gcf.GetDialogInfo(dlgId)
                    Dim tabelle As String = dlgInfo.Tabelle
                    Dim linkInfos() As ILink.LinkInfo = _linkBL.GetLinkInfos(linkId, tabelle)
                    Dim nachschlagetab As String = linkInfos(linkInfos.Length - 1).NachTab
                    If Not tabellenListe.Contains(nachschlagetab) Then
                        tabellenListe.Add(nachschlagetab)
                    End If
                Next
            End If

            ' Drop table controls contribute the table named in their ListTable item directly,
            ' without resolving any link.
            cntrNfos = _gcf.GetControlInfosByTyp(Gcf.CTL_DROPTABLE)
            If Not cntrNfos Is Nothing Then
                For Each ctrNfo As GcfControlInfo In cntrNfos
                    Dim nachschlagetab = ctrNfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListTable)
                    If Not tabellenListe.Contains(nachschlagetab) Then
                        tabellenListe.Add(nachschlagetab)
                    End If
                Next
            End If
            Return tabellenListe
        End Function

        ''' <summary>
        ''' Built the same way as the lookup list, but only from meta-relations whose SyncType is
        ''' ImportOnly; the result is an empty list, not Nothing, when there are none.
        ''' </summary>
        Private Function CreateImportOnlyTabListe() As List(Of String)
            Dim tabellenListe As New List(Of String)
            'GcfMetaRelation-Einträge prüfen
            Dim metaRelations() As GcfMetaRelationenInfo = _gcf.GetMetaRelationenInfosByKeysValues(GcfMetaRelationenInfo.Keys.SyncType.ToString, GcfMetaRelationenInfo.ValueSyncType.ImportOnly.ToString)
            If Not metaRelations Is Nothing Then
                For Each gcfMt As GcfMetaRelationenInfo In metaRelations
                    Dim importOnlyTab = gcfMt.Table
                    If Not tabellenListe.Contains(importOnlyTab) Then
                        tabellenListe.Add(importOnlyTab)
                    End If
                Next
            End If
            Return tabellenListe
        End Function

        ''' <summary>
        ''' Tables whose meta-relation SyncType is NoSync; CheckTabellenkonstellation ignores links
        ''' into them.
        ''' </summary>
        Private Function CreateNoSyncTabListe() As List(Of String)
            Dim tabellenListe As New List(Of String)
            'GcfMetaRelation-Einträge prüfen
            Dim metaRelations() As GcfMetaRelationenInfo = _gcf.GetMetaRelationenInfosByKeysValues(GcfMetaRelationenInfo.Keys.SyncType.ToString, GcfMetaRelationenInfo.ValueSyncType.NoSync.ToString)
            If Not metaRelations Is Nothing Then
                For Each gcfMt As GcfMetaRelationenInfo In metaRelations
                    Dim noSyncTab = gcfMt.Table
                    If Not tabellenListe.Contains(noSyncTab) Then
                        tabellenListe.Add(noSyncTab)
                    End If
                Next
            End If
            Return tabellenListe
        End Function

        ''' <summary>
        ''' Stops at the first table that is not open and names it with DLG_0222; the history table
        ''' is checked after all base tables.
        ''' </summary>
        Private Function AllTablesOpen(ByRef msg As String) As Boolean
            For Each table As String In _allBaseTablesAllLayers.Keys
                If _dataGis.Table(table).Open = False Then
                    msg = String.Format(DLG_0222, table)
                    Return False
                End If
            Next
            If _historyTableInfo.HasHistTable Then
                If _dataGis.Table(_historyTableInfo.HistorienTabelle).Open = False Then
                    msg = String.Format(DLG_0222, _historyTableInfo.HistorienTabelle)
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Lookup tables are exempt. All other base tables and the history table must be writable,
        ''' since later steps such as RemoveDataRows, AddDataRows and VerwerfeExportId write to
        ''' them.
        ''' </summary>
        Private Function AllTablesEditable(ByRef msg As String) As Boolean
            For Each basInfo As TabellenInfo In _allBaseTablesAllLayers.Values
                If basInfo.TableType <> TableType.NachschlageTabelle Then
                    Dim tableName As String = basInfo.Name
                    If _dataGis.Table(tableName).ReadOnly Then
                        msg = String.Format(WRN_0062, tableName)
                        Return False
                    End If
                End If
            Next
            If _historyTableInfo.HasHistTable Then
                If _dataGis.Table(_historyTableInfo.HistorienTabelle).ReadOnly Then
                    msg = String.Format(WRN_0062, _historyTableInfo.HistorienTabelle)
                    Return False
                End If
            End If
            Return True
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Makes sure every base table except lookups and import-only tables has the sync column
        ''' named by LinkedTables.GetColNameAuftragsId. Users with _userGroupRights above 1 get
        ''' WRN_0125. Otherwise the yes/no question WRN_0117 is asked once for all tables, and a No
        ''' ends with WRN_0118. After columns were added the method does not return True but throws
        ''' WarningException with WRN_0119, so Initialize ends with that exception rather than with
        ''' a result.
        ''' </summary>
        Private Function AllTablesCheckIdCol(ByRef msg As String, syncId As Integer, ByRef cancel As Boolean) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim allowChangeUser As Boolean = False
            Dim askChangeAllTables As Boolean = False
            Dim changeAllTables As Boolean = False
            Dim userChanged As Boolean = False
            ' The SyncUserEdit entry of section Allgemein is read only when syncId is 0. An empty
            ' or missing value, or TRUE, leaves allowChangeUser False; any other text, for example
            ' FALSE, sets it True, which switches INSYSTEM off for each non-lookup table in the
            ' loop below.
            If syncId = 0 Then
                Dim editInEditableState As String = ApplicationInfoDev.GetInfo.Ini.GetString("Allgemein", "SyncUserEdit", "")
                If editInEditableState Is Nothing Then editInEditableState = ""
                editInEditableState = editInEditableState.Trim()
                If editInEditableState = "" OrElse editInEditableState.IsEqual("TRUE", True) Then
                    allowChangeUser = False
                Else
                    allowChangeUser = True
                End If
            End If
            For Each baseinfo As TabellenInfo In _allBaseTablesAllLayers.Values
                ' Lookup tables are skipped entirely, so they neither lose INSYSTEM nor get a sync
                ' column.
                If baseinfo.TableType = TableType.NachschlageTabelle Then Continue For
                Dim tableName As String = baseinfo.Name
                If allowChangeUser Then
                    _dataGis.Table(tableName).SetTable(IGisData.TableSet.INSYSTEM, False)
                End If
                ' ImportOnly tables may have INSYSTEM switched off above, but this method never
                ' gives them a sync column.
                If baseinfo.TableType <> TableType.ImportOnly Then
                    If _dataGis.Table(tableName).Column(LinkedTables.GetColNameAuftragsId).Exists = False Then
                        If _userGroupRights > 1 Then
                            msg = WRN_0125
                            Return False
                        End If
                        'frage nur 1 mal 
                        If Not askChangeAllTables Then
                            askChangeAllTables = True
                            RaiseEvent DlgYesNoMessages(WRN_0117, changeAllTables)
                        End If
                        If Not changeAllTables Then
                            msg = WRN_0118
                            Return False
                        End If
                        _dataGis.Table(tableName).Columns.Add(LinkedTables.GetColNameAuftragsId, IGisData.ITable.IColumn.ColDataType.caDtInteger, 0, 0, True)
                        userChanged = True
                        ' The column is looked up again after Add. If it still does not exist, the
                        ' table and column names go into WRN_0079 and cancel is set so that
                        ' Initialize appends WRN_0063.
                        If _dataGis.Table(tableName).Column(LinkedTables.GetColNameAuftragsId).Exists = False Then
                            msg = WRN_0079
                            msg = String.Format(msg, tableName, LinkedTables.GetColNameAuftragsId)
                            cancel = True
                            Return False
                        End If
                    End If
                End If
            Next
            If userChanged Then
                msg = WRN_0119
                msg = String.Format(msg, ApplicationInfoDev.GetInfo.AppName)
                Throw New WarningException(msg)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Rolls back uncommitted edits of every base table and of the history table. It is called
        ''' from Finally blocks, so each exit path of export, import and discard ends with this
        ''' rollback.
        ''' </summary>
        Private Sub AllTablesRollBack()
            If Not _allBaseTablesAllLayers Is Nothing AndAlso _allBaseTablesAllLayers.Count > 0 Then
                For Each table As String In _allBaseTablesAllLayers.Keys
                    _dataGis.Table(table).Rollback()
                Next
            End If
            If _historyTableInfo.HasHistTable Then
                _dataGis.Table(_historyTableInfo.HistorienTabelle).Rollback()
            End If
        End Sub

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Commits every base table, and the history table, that HasChanged reports as changed.
        ''' With showAskDlg True, the question WRN_0080 is raised once, at the first changed table,
        ''' and its answer replaces allowCommit for all remaining tables. A False answer returns
        ''' WRN_0081 at that first table before anything is committed, and tables without changes
        ''' are skipped.
        ''' </summary>
        Private Function AllTablesSaveChanges(showAskDlg As Boolean, allowCommit As Boolean, ByRef msg As String) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim tableNames() As String = Nothing
            ' Sizes the name array by count: with three tables, cnt is 3 and ReDim gives indexes 0
            ' to 2 for the keys, and a history table widens it to 0 to 3 and takes index 3. With
            ' no base tables, cnt - 1 is -1, which gives an empty array.
            Dim cnt As Long = _allBaseTablesAllLayers.Count
            ReDim Preserve tableNames(cnt - 1)
            _allBaseTablesAllLayers.Keys.CopyTo(tableNames, 0)
            If _historyTableInfo.HasHistTable Then
                ReDim Preserve tableNames(cnt)
                tableNames(cnt) = _historyTableInfo.HistorienTabelle
            End If
            For Each tableName As String In tableNames
                If _dataGis.Table(tableName).HasChanged Then
                    If showAskDlg Then
                        msg = WRN_0080
                        msg = String.Format(msg, System.Environment.NewLine)
                        ' allowCommit is the ByRef target, so the answer overrides the value
                        ' passed in for the rest of the loop.
                        RaiseEvent DlgYesNoMessages(msg, allowCommit)
                        showAskDlg = False
                    End If
                    If allowCommit Then
                        _dataGis.Table(tableName).Commit()
                    Else
                        msg = WRN_0081
                        Return False
                    End If
                End If
            Next
            Return True
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Writes the rows tagged with the sync id of syncDatas to its ExportVerzeichnis. The order
        ''' matters. The selection and link checks come first. Then the folder is checked, its old
        ''' protocols are removed, and CheckExportPath fixes each table's target path. Only then are
        ''' the export protocol opened, keys checked, rows marked, tagged rows and lookup tables
        ''' exported and changes committed. Every failing step shows its message and leaves the Try,
        ''' the Finally rolls back and closes the export query tables on every path, and the result
        ''' is True only after the final commit call.
        ''' </summary>
        Public Function StartExport(ByRef syncDatas As SyncManagerRow, ByRef msg As String, statusSetter As StatusSetterDelegate) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim success As Boolean = False
            Try
                statusSetter($"{System.Environment.NewLine}Export wird voirbereitet ...")
                Dim pfadListe As New Dictionary(Of String, String)
                Dim nachschlageTabpfadListe As New Dictionary(Of String, String)
                msg = ""
                If _linkedTables.CheckSelection(msg) = False Then
                    msg &= $"{System.Environment.NewLine}{WRN_0063}"
                    RaiseEvent ShowMessage(msg)
                    Exit Try
                End If
                If CheckExportTabellenkonstellation(msg) = False Then
                    msg &= $"{System.Environment.NewLine}{WRN_0063}"
                    RaiseEvent ShowMessage(msg)
                    Exit Try
                End If

                Dim exportPath As String = syncDatas.ExportVerzeichnis
                ' A blank ExportVerzeichnis, or one that does not exist, stops the export with
                ' WRN_0015 before anything is written.
                If exportPath.Trim = "" OrElse Not Directory.Exists(exportPath) Then
                    msg = WRN_0015
                    msg = String.Format(msg, exportPath) & System.Environment.NewLine & WRN_0063
                    RaiseEvent ShowMessage(msg)
                    Exit Try
                End If

                ' Old import and export protocols in the folder are removed so that the new export
                ' protocol starts fresh and no import protocol from an earlier cycle remains
                ' beside the new files.
                Dim protokollPath As String = Path.Combine(exportPath, ImportProtokollFileName)
                If File.Exists(protokollPath) Then File.Delete(protokollPath)

                Dim exportProtokollPath As String = Path.Combine(exportPath, ExportProtokollFilename)
                If File.Exists(exportProtokollPath) Then File.Delete(exportProtokollPath)

                If CheckExportPath(exportPath, msg, pfadListe, nachschlageTabpfadListe) = False Then
                    msg &= System.Environment.NewLine & WRN_0063
                    RaiseEvent ShowMessage(msg)
                    Exit Try
                End If

                Dim syncId As Integer
                ' A missing row or a SyncId of 0 is not returned as False but thrown as
                ' WarningException; the Finally still rolls back before the exception leaves the
                ' method.
                If IsNothing(syncDatas) OrElse syncDatas.SyncId = 0 Then
                    msg = msg & System.Environment.NewLine & WRN_0082 & System.Environment.NewLine & WRN_0063
                    Throw New WarningException(msg)
                End If
                syncId = syncDatas.SyncId

                ' CheckPrimaryKey expects import-style entries, so each table is entered with its
                ' own name as both alias and base name. With isImport False, the key checks then
                ' run on the live tables themselves instead of on opened import files.
                Dim tableInfos As New Dictionary(Of String, ImportTableInfos)
                For Each td In _allBaseTablesAllLayers
                    Dim info As New ImportTableInfos
                    Dim tablename As String = td.Key
                    info.AliasTablename = td.Value.Name
                    info.BaseTablename = td.Value.Name
                    tableInfos.Add(tablename, info)
                Next

                ' The export protocol uses code page 1252, the same encoding used for the import
                ' protocol and for the key-error file.
                Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                Using sw As StreamWriter = New StreamWriter(exportProtokollPath, False, enc)
                    ' _protocolFile refers to this writer only while the Using block runs; leaving
                    ' the block, by Exit Try or at its end, disposes the writer.
                    _protocolFile = sw
                    ProtokollAddHeader("Export")

                    ' On export, CheckPrimaryKey reports zero keys, duplicate keys and link
                    ' conflicts but repairs nothing, because all of its repairs are guarded by
                    ' isImport.
                    If CheckPrimaryKey(tableInfos, msg, syncId, False, syncDatas.ExportVerzeichnis, statusSetter) = False Then
                        msg &= $"{WRN_0063}{System.Environment.NewLine}"
                        Dim anzeigeText As String = $"{msg}{WRN_0065}{exportProtokollPath}"
                        ProtokollAddLine(WRN_0063)
                        RaiseEvent ShowMessage(anzeigeText)
                        Exit Try
                    End If

                    ' MarkiereExportSelection receives syncId before ExportMarkierteDaten runs,
                    ' and ExportMarkierteDaten copies the rows whose sync column equals that id,
                    ' so the two steps must stay in this order.
                    If _linkedTables.MarkiereExportSelection(msg, syncId) = False Then
                        AllTablesRollBack()
                        _linkedTables.CloseExportQueryTabs()
                        msg &= $"{System.Environment.NewLine}{WRN_0063}"
                        syncDatas.Beschreibung = msg
                        RaiseEvent ShowMessage(msg)
                        Exit Try
                    End If

                    If ExportMarkierteDaten(syncId, pfadListe, msg, statusSetter) = False Then
                        msg &= $"{System.Environment.NewLine}{WRN_0063}"
                        syncDatas.Beschreibung = msg
                        RaiseEvent ShowMessage(msg)
                        AllTablesRollBack()
                        Exit Try
                    End If

                    If ExportNachschlagetabellen(msg, nachschlageTabpfadListe, statusSetter) = False Then
                        msg &= $"{System.Environment.NewLine}{WRN_0063}"
                        syncDatas.Beschreibung = msg
                        RaiseEvent ShowMessage(msg)
                        AllTablesRollBack()
                        Exit Try
                    End If
                    ' With showAskDlg False and allowCommit True, this call commits every changed
                    ' table and cannot return False.
                    AllTablesSaveChanges(False, True, msg)
                    success = True
                    ProtokollAddLine("Der Export wurde erfolgreich durchgeführt")
                End Using
            Finally
                ' Runs after the Using block has closed the protocol, including after an Exit Try
                ' or after the WarningException thrown above.
                AllTablesRollBack()
                _linkedTables.CloseExportQueryTabs()
            End Try
            Return success
        End Function

        ''' <summary>
        ''' Copies each base table's rows for this sync id into its target file from pfadListe,
        ''' through a temporary table named tmpExport that is closed before each table and again in
        ''' the Finally. Lookup tables are skipped here because ExportNachschlagetabellen writes
        ''' them, and ImportOnly tables are filtered on RowId = -1 instead of on the sync column.
        ''' The start table's file also gets the sync id in its metadata, and without the start
        ''' table the method fails with WRN_0085.
        ''' </summary>
        Private Function ExportMarkierteDaten(auftragsId As Integer, pfadListe As Dictionary(Of String, String), ByRef msg As String, statusSetter As StatusSetterDelegate) As Boolean
            Dim successOrganismus As Boolean = False
            Dim tempTable As IGisData.ITable = _dataGis.Table("tmpExport")
            Try
                For Each tblInfo In _allBaseTablesAllLayers.Values
                    Dim tableName As String = tblInfo.Name
                    statusSetter($"{System.Environment.NewLine}Exportiere {tableName.Highlight} ...")
                    ' pfadListe is keyed by the dictionary keys while this loop looks it up by
                    ' TabellenInfo.Name, so the two must be equal for every table.
                    Dim pfad As String = pfadListe(tableName)
                    tempTable.Close()
                    Dim where As String

                    If tblInfo.TableType <> TableType.NachschlageTabelle Then
                        If tblInfo.TableType = TableType.ImportOnly Then
                            where = $"{_dataGis.RowId}=-1"
                        Else
                            where = $"{LinkedTables.GetColNameAuftragsId} = {auftragsId}"
                        End If
                        ' CreateTempTable returns the new table object, and tempTable is replaced
                        ' with it so that the next iteration and the Finally close the table
                        ' actually created.
                        tempTable = _dataGis.CreateTempTable(tableName, tempTable.Name, where)

                        If tempTable Is Nothing Then
                            msg = WRN_0083
                            msg = String.Format(msg, tableName)
                            Return False
                        End If
                        Try
                            ' Commit receives the target file path from pfadListe; any exception
                            ' is turned into WRN_0084 naming this table.
                            tempTable.Commit(pfad)
                        Catch
                            msg = WRN_0084
                            msg = String.Format(msg, tableName)
                            Return False
                        End Try
                    End If
                    ' The start table is matched by trimmed name, and its file's metadata receives
                    ' the id under ConstMetaKey; for example, id 17 is stored as the text 17,
                    ' which GetImportAuftragsid later parses back.
                    If tableName.Trim.IsEqual(_startTable.Trim, True) Then
                        Dim metaData As New MetaData(pfad)
                        metaData.SetValue(ConstMetaKey, auftragsId.ToString)
                        metaData.Update()
                        successOrganismus = True
                    End If
                Next
                If successOrganismus = False Then
                    msg = WRN_0085
                    Return False
                End If
                Return True
            Catch e As Exception
                msg = e.Message
                Return False
            Finally
                If tempTable IsNot Nothing Then tempTable.Close()
            End Try
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Rejects a folder that holds any file other than .zip and .txt files, then builds the
        ''' target path of each base table, lookup table and the history table as the folder plus a
        ''' file name. readOnlyOrDeleted keeps the worst case seen: 0 when no target exists, 1 when
        ''' at least one exists and is writable, and 2 as soon as one is read-only. Because 1 is set
        ''' only from 0, a later writable file never lowers 2. State 1 asks WRN_0087 and returns
        ''' False on No, and state 2 fails with WRN_0089.
        ''' </summary>
        Private Function CheckExportPath(ByRef exportPath As String, ByRef msg As String, ByRef pfadListe As Dictionary(Of String, String), ByRef nachschlageTabpfadListe As Dictionary(Of String, String)) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim readOnlyOrDeleted As Integer = 0
            Dim folder As New DirectoryInfo(exportPath)
            Dim files As FileInfo() = folder.GetFiles()
            ' Zip archives and .txt protocols left by earlier runs may stay; any other file ends
            ' the check with a fixed message before any path is built.
            Dim zitInfos As List(Of FileInfo) = files.Where(Function(f) Path.GetExtension(f.Name).IsEqual(".zip", True) = False AndAlso Path.GetExtension(f.Name).IsEqual(".txt", True) = False).ToList
            If zitInfos.Any = True Then
                msg = "Das Exportverzeichnis ist nicht leer"
                Return False
            End If

            exportPath = exportPath.Trim
            ' A trailing backslash is added because the paths below are built by plain
            ' concatenation, so C:\Export becomes C:\Export\, and the ByRef parameter hands the
            ' normalised folder back to the caller.
            If exportPath.EndsWith("\") = False Then exportPath = exportPath & "\"
            For Each table As String In _allBaseTablesAllLayers.Keys
                Dim pfad As String = exportPath & _dataGis.Table(table).FileName
                If File.Exists(pfad) Then
                    ' The attribute is tested bitwise because ReadOnly can be combined with other
                    ' flags such as Archive.
                    If (File.GetAttributes(pfad) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        readOnlyOrDeleted = 2
                        msg = WRN_0086
                        msg = String.Format(msg, pfad, System.Environment.NewLine)
                    Else
                        If readOnlyOrDeleted = 0 Then readOnlyOrDeleted = 1
                    End If
                End If
                pfadListe.Add(table, pfad)
            Next
            If Not _lookupTableList Is Nothing Then
                For Each table As String In _lookupTableList
                    Dim pfad As String = $"{exportPath}{_dataGis.Table(table).FileName}"
                    If File.Exists(pfad) Then
                        If (File.GetAttributes(pfad) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                            readOnlyOrDeleted = 2
                            msg = WRN_0086
                            msg = String.Format(msg, pfad, System.Environment.NewLine)
                        Else
                            If readOnlyOrDeleted = 0 Then readOnlyOrDeleted = 1
                        End If
                    End If
                    nachschlageTabpfadListe.Add(table, pfad)
                Next
            End If
            If _historyTableInfo.HasHistTable Then
                Dim table As String = _historyTableInfo.HistorienTabelle
                ' The history file name is built from the table name plus .tab, unlike the other
                ' targets, which take the FileName of the open table.
                Dim pfad As String = exportPath & table & ".tab"
                If File.Exists(pfad) Then
                    If (File.GetAttributes(pfad) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        readOnlyOrDeleted = 2
                        msg = WRN_0086
                        msg = String.Format(msg, pfad, System.Environment.NewLine)
                    Else
                        If readOnlyOrDeleted = 0 Then readOnlyOrDeleted = 1
                    End If
                End If
                _historyTableInfo.HistorienTabellePfad = pfad
            End If

            If readOnlyOrDeleted = 1 Then
                Dim dlgRes As Boolean
                Dim dlgText As String = WRN_0087
                dlgText = String.Format(dlgText, exportPath, System.Environment.NewLine)
                RaiseEvent DlgYesNoMessages(dlgText, dlgRes)
                If dlgRes = False Then Return False
            ElseIf readOnlyOrDeleted = 2 Then
                msg = WRN_0089
                msg = String.Format(msg, exportPath, System.Environment.NewLine)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Commits every lookup table to its target path and then marks that file's metadata
        ''' read-only. The history table is written afterwards through tmpExport with a RowId = -1
        ''' filter, to HistorienTabellePfad, which only CheckExportPath sets, so that method must
        ''' run first.
        ''' </summary>
        Private Function ExportNachschlagetabellen(ByRef msg As String, ByRef nachschlageTabpfadListe As Dictionary(Of String, String), statusSetter As StatusSetterDelegate) As Boolean
            For Each tabname As String In nachschlageTabpfadListe.Keys
                Dim pfad As String = nachschlageTabpfadListe(tabname)
                statusSetter($"{System.Environment.NewLine}Exportiere {pfad.Highlight} ...")
                Try
                    ' Lookup tables are committed by name, not through a filtered temporary table,
                    ' so no row filter applies to them.
                    _dataGis.Table(tabname).Commit(pfad)
                Catch
                    msg = WRN_0084
                    msg = String.Format(msg, tabname)
                    Return False
                End Try
                ' The read-only mark is set only after a successful commit, because a failed
                ' commit returns before reaching it.
                Dim metaData2 As New MetaData(pfad)
                metaData2.SetValueReadOnly(True)
                metaData2.Update()
            Next
            ' tmpExport is closed before and after use because ExportMarkierteDaten used the same
            ' name for its temporary tables.
            If _historyTableInfo.HasHistTable Then
                _dataGis.Table("tmpExport").Close()
                _dataGis.CreateTempTable(_historyTableInfo.HistorienTabelle, "tmpExport", $"{_dataGis.RowId}=-1")
                Dim pfad As String = _historyTableInfo.HistorienTabellePfad
                Try
                    _dataGis.Table("tmpExport").Commit(pfad)
                Catch
                    msg = WRN_0084
                    msg = String.Format(msg, _historyTableInfo.HistorienTabelle)
                    Return False
                End Try
                _dataGis.Table("tmpExport").Close()
            End If
            Return True
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Imports the folder recorded for the expected sync id, which must match the id stored in
        ''' the start table's file. After the structure, key and parent-data checks pass, existing
        ''' rows with that id are deleted, the imported rows are inserted, changes are committed and
        ''' the import date is saved. The files are then zipped and deleted. Any failure returns
        ''' False, and the Finally closes the import tables, rolls back, closes the protocol and
        ''' removes temporary and empty protocol files on every path.
        ''' </summary>
        Public Function StartImport(ByRef syncDatas As SynchronDataAndObj, ByRef msg As String, statusSetter As StatusSetterDelegate) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim tableList As New Dictionary(Of String, ImportTableInfos)

            statusSetter($"{System.Environment.NewLine}Import wird vorbereitet ...")
            msg = ""

            If AllTablesOpen(msg) = False Then
                Dim msg2 As String = WRN_0064 & System.Environment.NewLine & WRN_0063
                msg &= msg2
                RaiseEvent ShowMessage(msg)
                Return False
            End If

            Dim auftragsId As Integer
            ' SynchronizeDataStruct.Auftragsid is the expected id, and GetSyncManagerRowBySyncId
            ' uses it to find the row whose ExportVerzeichnis is the import folder.
            Dim sollAuftragsId As Long = syncDatas.SynchronizeDataStruct.Auftragsid
            Dim syncRow As SyncManagerRow = syncDatas.SynchronizeDt.GetSyncManagerRowBySyncId(sollAuftragsId)
            Dim impFolder As String = syncRow.ExportVerzeichnis

            ' The same folder rule as on export applies: a blank or missing folder stops with
            ' WRN_0015.
            If syncRow.ExportVerzeichnis.Trim = "" OrElse Not Directory.Exists(impFolder) Then
                msg = WRN_0015
                msg = String.Format(msg, impFolder)
                RaiseEvent ShowMessage(msg)
                Return False
            End If

            ' On failure, the aliases already opened are closed again before returning; the
            ' protocol is not open yet at this point, so nothing is logged.
            Dim opened = OpenImportDatenpfad(impFolder, msg, tableList)
            If opened = False Then
                msg = msg & WRN_0063
                RaiseEvent ShowMessage(msg)
                CloseImportDaten(tableList)
                Return False
            End If

            Dim importProtokollPath As String = Path.Combine(impFolder, ImportProtokollFileName)
            Dim exportProtokollPath As String = Path.Combine(impFolder, ExportProtokollFilename)

            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

            Try
                _protokollHatWichtigeEintagungen = False
                ' Opened with append False, so an earlier import protocol in the folder is
                ' overwritten. The flag is reset first so that only this run's lines decide
                ' whether the file survives the Finally.
                _protocolFile = New StreamWriter(importProtokollPath, False, enc)
                ProtokollAddHeader("Import")
                If GetImportAuftragsid(msg, auftragsId, tableList) = False Then
                    msg = msg & WRN_0063
                    RaiseEvent ShowMessage(msg)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' For example, a folder exported for id 17 but selected as 18 stops here with
                ' WRN_0106 formatted with 17 and 18.
                If sollAuftragsId <> auftragsId Then
                    msg = WRN_0106
                    msg = String.Format(msg, auftragsId, sollAuftragsId) & System.Environment.NewLine
                    msg &= WRN_0063
                    RaiseEvent ShowMessage(msg)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' Copies the start table's live rows already tagged with this id into TmpSynctest.
                ' Zero rows requires the user's consent through WRN_0107, and because the answer
                ' defaults to False, the import stops when no handler is attached. Returning False
                ' there leaves that question text in msg, and the Finally writes it to the
                ' protocol.
                _dataGis.CreateTempTable(_startTable, "TmpSynctest", $"{ColumAuftragsId} =  {auftragsId}")
                If _dataGis.Table("TmpSynctest").Rows.Count = 0 Then
                    _dataGis.Table("TmpSynctest").Close()
                    msg = WRN_0107
                    msg = String.Format(msg, _startTable, System.Environment.NewLine, auftragsId)
                    Dim yesno As Boolean
                    RaiseEvent DlgYesNoMessages(msg, yesno)
                    If yesno = False Then Return False
                End If
                _dataGis.Table("TmpSynctest").Close()

                statusSetter($"{System.Environment.NewLine}Prüfe Datenstruktur ...")
                ' CheckDatenstruktur also stores each table's shared column list, which
                ' AddDataRows uses as its insert columns, so it must run before the insert.
                If CheckDatenstruktur(tableList) = False Then
                    msg = msg & WRN_0063 & System.Environment.NewLine
                    Dim anzeigeText As String = msg & WRN_0065 & importProtokollPath
                    RaiseEvent ShowMessage(anzeigeText)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' With isImport True, the key checks may change the import alias tables:
                ' inconsistent sync ids are set to 0, zero keys are renumbered and clashing link
                ' values are renumbered, all before any live row is touched.
                If CheckPrimaryKey(tableList, msg, auftragsId, True, impFolder, statusSetter) = False Then
                    msg &= $"{WRN_0063}{System.Environment.NewLine}"
                    Dim anzeigeText As String = $"{msg}{WRN_0065}{importProtokollPath}"
                    RaiseEvent ShowMessage(anzeigeText)
                    CloseImportDaten(tableList)
                    Return False
                End If

                If CheckLinkedData(tableList, msg, statusSetter) = False Then
                    msg &= $"{WRN_0063}{System.Environment.NewLine}"
                    Dim anzeigeText As String = $"{msg}{WRN_0065}{importProtokollPath}"
                    RaiseEvent ShowMessage(anzeigeText)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' The archive list is built while the aliases are still open; the files are zipped
                ' only after the import tables are closed.
                Dim filesToZip = GetFilesToZip(tableList, impFolder)

                ' Old rows tagged with the id are deleted first. The inserted rows arrive with the
                ' sync column at 0, so afterwards no row of the synced tables carries this id.
                If RemoveDataRows(tableList, auftragsId, statusSetter) = False Then
                    msg &= $"{WRN_0063}{System.Environment.NewLine}"
                    Dim anzeigeText As String = $"{msg}{WRN_0065}{importProtokollPath}"
                    RaiseEvent ShowMessage(anzeigeText)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' AddDataRows only returns True, so failures there arrive as exceptions and are
                ' handled by the Finally alone.
                If AddDataRows(tableList, auftragsId, statusSetter) = False Then
                    msg &= $"{WRN_0063}{System.Environment.NewLine}"
                    Dim anzeigeText As String = $"{msg}{WRN_0065}{importProtokollPath}"
                    RaiseEvent ShowMessage(anzeigeText)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' ConstMetaKey is cleared in the start table's import file before the commit, and
                ' SetImportAuftragsId writes the id back after the sync row has been saved.
                If RemoveImportAuftragsId(msg, tableList) = False Then
                    msg &= $"{WRN_0063}{System.Environment.NewLine}"
                    Dim anzeigeText As String = $"{msg}{WRN_0065}{importProtokollPath}"
                    RaiseEvent ShowMessage(anzeigeText)
                    CloseImportDaten(tableList)
                    Return False
                End If

                ' AllTablesSaveChanges with allowCommit True never returns False, so this branch
                ' shows no message in practice.
                If AllTablesSaveChanges(False, True, msg) = False Then
                    RaiseEvent ShowMessage(msg)
                End If

                ' The current time is stored as the import date on the sync row, and SaveChanges
                ' persists the sync table.
                syncRow.ImportDate = System.DateTime.Now
                syncDatas.SynchronizeDt.SaveChanges()

                SetImportAuftragsId(tableList, auftragsId.ToString)

                CloseImportDaten(tableList)
                ProtokollAddLine("Import erfolgreich durchgeführt.", False)
                msg = String.Empty
                ' The protocol is closed before zipping so that the archive can include it; the
                ' Finally closes it a second time, which a StreamWriter accepts.
                _protocolFile.Close()
                statusSetter($"{System.Environment.NewLine}Archiviere Importdateien ...")

                ZipFiles(filesToZip, impFolder, sollAuftragsId)
                Return True
            Finally
                ' On success msg is empty here and nothing is added. After a failure, the final
                ' message is appended to the protocol, which also marks the protocol relevant so
                ' that it is kept.
                If msg.Trim <> "" Then ProtokollAddLine(msg)
                CloseImportDaten(tableList)
                AllTablesRollBack()
                _protocolFile.Close()
                ' An import protocol holding only header and success lines is deleted, the export
                ' protocol that travelled with the data is removed when present, and the tmp_
                ' key-error file is deleted whether or not it was written; File.Delete does
                ' nothing for a missing file.
                If _protokollHatWichtigeEintagungen = False Then File.Delete(importProtokollPath)
                If File.Exists(exportProtokollPath) Then File.Delete(exportProtokollPath)
                File.Delete(Path.Combine(impFolder, "tmp_" & ExportProtokollFilename))
            End Try
        End Function

        ''' <summary>
        ''' Lists the files in the import folder whose names start with a table's base name followed
        ''' by a dot, so a table Wege contributes Wege.tab, Wege.dat and any other extension. The
        ''' history table is added only when no imported table already carries its name, which keeps
        ''' its files from being listed twice.
        ''' </summary>
        Private Function GetFilesToZip(tableList As Dictionary(Of String, ImportTableInfos), path As String) As List(Of FileInfo)
            Dim dirInfo As New DirectoryInfo(path)
            Dim directoryFileInfo As New List(Of FileInfo)

            For Each td In tableList.Values
                directoryFileInfo.AddRange(dirInfo.GetFiles($"{td.BaseTablename}.*"))
            Next

            If _historyTableInfo.HasHistTable And Not tableList.Values.Where(Function(t) t.BaseTablename = _historyTableInfo.HistorienTabelle).Any() Then
                directoryFileInfo.AddRange(dirInfo.GetFiles($"{_historyTableInfo.HistorienTabelle}.*"))
            End If

            directoryFileInfo.AddRange(dirInfo.GetFiles(ExportProtokollFilename))
            directoryFileInfo.AddRange(dirInfo.GetFiles(ImportProtokollFileName))
            Return directoryFileInfo
        End Function

        ''' <summary>
        ''' The archive is named after the expected sync id and the current time, for example 17
        ''' followed by the yyyyMMdd_hhmmss values and .zip. The listed files are deleted one by one
        ''' only after Zip.Create returns, so if it throws they stay in place.
        ''' </summary>
        Private Sub ZipFiles(filesToZip As List(Of FileInfo), exportpath As String, sollauftragsid As Long)
            Dim zipFileName = Path.Combine(exportpath, $"{sollauftragsid.ToString()}_{DateTime.Now.ToString("yyyyMMdd_hhmmss")}.zip")
            Zip.Create(filesToZip, zipFileName, False)
            For Each f In filesToZip
                f.Delete()
            Next
        End Sub

        ''' <summary>
        ''' Opens each base table's file from the import folder under the aliases tmpSync1, tmpSync2
        ''' and so on, in dictionary order, and the history file under the next number; three base
        ''' tables give tmpSync1 to tmpSync3, and tmpSync4 for history. Each alias is closed first
        ''' so that a table left open under that name is replaced. An entry is added to
        ''' tableNameList only after its file opened, so CloseImportDaten closes the base aliases
        ''' that were opened. A missing file gives WRN_0066 and a failed open gives WRN_0067.
        ''' </summary>
        Private Function OpenImportDatenpfad(importPath As String, ByRef msg As String, ByRef tableNameList As Dictionary(Of String, ImportTableInfos)) As Boolean
            Dim aliasTable As String = Nothing
            Dim tab As String
            Dim tabFile As String
            Dim cnt As Integer = 0
            Try
                For Each tblInfo In _allBaseTablesAllLayers.Values
                    tab = tblInfo.Name
                    tabFile = Path.Combine(importPath, _dataGis.Table(tab).FileName)
                    cnt += 1
                    aliasTable = $"tmpSync{cnt.ToString()}"
                    ' The file name is taken from the live table, so export and import must use
                    ' the same FileName for each table.
                    If File.Exists(tabFile) = False Then
                        msg = WRN_0066
                        msg = String.Format(msg, tab)
                        Return False
                    End If
                    _dataGis.Table(aliasTable).Close()
                    ' The return value of OpenTable is not used; success is judged afterwards by
                    ' the alias's Open property.
                    Dim open As Boolean = _dataGis.Table(aliasTable).OpenTable(tabFile, False, True)
                    If _dataGis.Table(aliasTable).Open = False Then
                        msg = WRN_0067
                        msg = String.Format(msg, tab)
                        Return False
                    End If
                    Dim itInfo As New ImportTableInfos
                    itInfo.BaseTablename = tab
                    itInfo.AliasTablename = aliasTable
                    tableNameList.Add(tab, itInfo)
                Next
                If _historyTableInfo.HasHistTable Then
                    tab = _historyTableInfo.HistorienTabelle
                    tabFile = Path.Combine(importPath, _dataGis.Table(tab).FileName)
                    cnt += 1
                    _historyTableInfo.HistorienTabelleAlias = $"tmpSync{cnt.ToString()}"
                    If File.Exists(tabFile) = False Then
                        msg = WRN_0066
                        msg = String.Format(msg, tab)
                        Return False
                    End If
                    _dataGis.Table(_historyTableInfo.HistorienTabelleAlias).Close()
                    Dim open As Boolean = _dataGis.Table(_historyTableInfo.HistorienTabelleAlias).OpenTable(tabFile, False, True)
                    If _dataGis.Table(_historyTableInfo.HistorienTabelleAlias).Open = False Then
                        msg = WRN_0067
                        msg = String.Format(msg, tab)
                        Return False
                    End If
                End If
                Return True
            Catch e As Exception
                msg = e.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Closes every alias in the list plus the history alias; StartImport calls it on each
        ''' failure and again in its Finally, so it runs more than once on the same list.
        ''' </summary>
        Private Sub CloseImportDaten(ByRef tableNameList As Dictionary(Of String, ImportTableInfos))
            For Each tblInfo In tableNameList.Values
                Dim aliasName As String = tblInfo.AliasTablename
                _dataGis.Table(aliasName).Close()
            Next
            If _historyTableInfo.HasHistTable Then
                _dataGis.Table(_historyTableInfo.HistorienTabelleAlias).Close()
            End If
        End Sub

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Checks every imported table even after a failure, so the protocol lists all differences
        ''' in one run. It also stores, for each table, the columns found in both the live and the
        ''' imported table, in the live table's order.
        ''' </summary>
        Private Function CheckDatenstruktur(tableNameList As Dictionary(Of String, ImportTableInfos)) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim result As Boolean = True
            For Each elem As KeyValuePair(Of String, ImportTableInfos) In tableNameList
                Dim colNamesListe As New List(Of String)
                If CheckDatenstrukturSingle(elem.Key, elem.Value.AliasTablename, colNamesListe) = False Then result = False
                elem.Value.Columns = colNamesListe
            Next
            If _historyTableInfo.HasHistTable Then
                Dim colNamesListe As New List(Of String)
                If CheckDatenstrukturSingle(_historyTableInfo.HistorienTabelle, _historyTableInfo.HistorienTabelleAlias, colNamesListe) = False Then result = False
                _historyTableInfo.HistorienTabelleColumns = colNamesListe
            End If

            Return result
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Compares the columns of the live table with those of the opened import file by name and
        ''' by type. For example, live columns A, B, C and import columns A, C, D give
        ''' vorhandeneCols A, C. D, left in tempColsList, is logged after WRN_0068, and B, left in
        ''' allBaseColsList, after WRN_0069. Any of A or C whose DataTyp differs is logged after
        ''' WRN_0070. Any of these cases, or a different column count, makes the result False.
        ''' </summary>
        Private Function CheckDatenstrukturSingle(baseTableName As String, tmpTableName As String, ByRef vorhandeneCols As List(Of String)) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim boolResult As Boolean = True
            Dim cntColsBase, cntColsTemp As Integer
            Dim tempColsList As List(Of String)
            Dim allBaseColsList As List(Of String)
            Dim msg As String
            Dim differentTypeCols As New List(Of String)

            allBaseColsList = _dataGis.Table(baseTableName).Columns.GetList
            tempColsList = _dataGis.Table(tmpTableName).Columns.GetList

            vorhandeneCols = New List(Of String)
            cntColsBase = _dataGis.Table(baseTableName).Columns.Count
            cntColsTemp = _dataGis.Table(tmpTableName).Columns.Count
            If cntColsBase <> cntColsTemp Then
                boolResult = False
            End If
            ' Loops over a copy made by ToArray because matched names are removed from
            ' allBaseColsList inside the loop, and removing items from the list being enumerated
            ' would throw.
            For Each s As String In allBaseColsList.ToArray
                If tempColsList.Contains(s) Then
                    tempColsList.Remove(s)
                    allBaseColsList.Remove(s)
                    vorhandeneCols.Add(s)
                End If
            Next
            If tempColsList.Count > 0 Then
                boolResult = False
                msg = WRN_0068
                msg = String.Format(msg, baseTableName)
                ProtokollAddLine(msg)
                For Each s As String In tempColsList
                    ProtokollAddLine(s)
                Next
            End If
            If allBaseColsList.Count > 0 Then
                boolResult = False
                msg = WRN_0069
                msg = String.Format(msg, baseTableName)
                ProtokollAddLine(msg)
                For Each s As String In allBaseColsList
                    ProtokollAddLine(s)
                Next
            End If
            differentTypeCols.Clear()
            For Each col In vorhandeneCols
                ' Only columns present on both sides are compared by type.
                If _dataGis.Table(baseTableName).Column(col).DataTyp <> _dataGis.Table(tmpTableName).Column(col).DataTyp Then
                    differentTypeCols.Add(col)
                End If
            Next
            If differentTypeCols.Count > 0 Then
                boolResult = False
                msg = WRN_0070
                msg = String.Format(msg, baseTableName)
                ProtokollAddLine(msg)
                For Each s As String In differentTypeCols
                    msg = s
                    ProtokollAddLine(msg)
                Next
            End If
            Return boolResult
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Checks the key columns of each table in tableNameList, and on import partly repairs
        ''' them; these are the opened import aliases on import and the live tables themselves on
        ''' export. Failures accumulate in boolResult and msg, so every table is checked and logged
        ''' before False is returned. For the primary key named by the table's PrimaryKey
        ''' meta-relation, it runs the sync-id consistency check (import only), the zero or empty
        ''' key check and the duplicate check. For synced tables, each link column and the key then
        ''' go through CheckTabellenkonstellation, and clashing values are renumbered or reported.
        ''' </summary>
        Private Function CheckPrimaryKey(ByRef tableNameList As Dictionary(Of String, ImportTableInfos), ByRef msg As String, auftragsId As Integer, isImport As Boolean, zielverzeichnis As String, statusSetter As StatusSetterDelegate) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim boolResult As Boolean = True
            Dim protokollMsg As String
            Try
                For Each elem As KeyValuePair(Of String, ImportTableInfos) In tableNameList
                    Dim infos As ImportTableInfos = elem.Value
                    Dim tableName As String = infos.BaseTablename
                    ' Tables without a PrimaryKey meta-relation skip all key checks below and keep
                    ' primaryKey empty, so only their link columns are checked later.
                    Dim metaInfo As GcfMetaRelationenInfo = _gcf.GetMetaRelationenInfo(tableName, GcfMetaRelationenInfo.Keys.PrimaryKey.ToString)
                    Dim primaryKey As String = ""
                    Dim aliasTable As String = infos.AliasTablename
                    If Not metaInfo Is Nothing Then
                        primaryKey = metaInfo.Value
                        Dim mi As New CynoDor.Gis.MapInfo.Data
                        Dim sql As String
                        ' The key's type is read from the live table and decides numeric or text
                        ' handling in all three Select blocks.
                        Dim type As IGisData.ITable.IColumn.ColDataType = _dataGis.Table(tableName).Column(primaryKey).DataTyp

                        ' The name tmpPreSelect is reused for the consistency join, the zero-key
                        ' selection, the count and the clash check, so it is closed before each
                        ' new use.
                        _dataGis.Table("tmpPreSelect").Close()
                        If isImport Then
                            ' Joins live and imported rows with the same primary key whose sync
                            ' ids differ while the imported id is not 0, for example key 12 tagged
                            ' 5 in the live table but 7 in the import. Found rows go to the
                            ' protocol and to a tmp_ file in the target folder, which is opened
                            ' with notepad.exe. OK in the message box sets ImportSyncID to 0 on
                            ' the selection and commits the import alias, and Cancel makes the
                            ' check fail.
                            sql = $"Select {tableName}.{primaryKey} ""Primarykey"",{tableName}.{ConstMetaKey} ""OrgSyncID"",{aliasTable}.{ConstMetaKey} ""ImportSyncID"" from {tableName}, {aliasTable} where {tableName}.{primaryKey} = {aliasTable}.{primaryKey} and {tableName}.{ConstMetaKey}<>{aliasTable}.{ConstMetaKey} and {aliasTable}.{ConstMetaKey}<>0 into {"tmpPreSelect"} Noselect "
                            'Falls die ImportSyncId = Exportsyncid -> 0 setzen
                            mi.Mido(sql)
                            Try
                                If mi.Table("tmpPreSelect").Rows.Count > 0 Then
                                    Dim importError = mi.Table("tmpPreSelect").GetDataTable()
                                    Dim msgError = $"Beim Abgleich von Primärschlüssel und SyncID in der Tabelle ({tableName}) sind Inkonsistenzen aufgetreten!"
                                    Dim errorMsg As String = ""
                                    ProtokollAddLine(msgError)

                                    For Each row As System.Data.DataRow In importError.Rows
                                        errorMsg &= $"Primärschlüssel:{GetRecValueS(row, "Primarykey")}  SyncID:  Bestand={GetRecValueS(row, "OrgSyncID")} , Import={GetRecValueS(row, "ImportSyncID")}" & System.Environment.NewLine
                                    Next
                                    ProtokollAddLine(errorMsg)
                                    Dim errorProtokoll As String = Path.Combine(zielverzeichnis, "tmp_" & ExportProtokollFilename)

                                    Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                                    Using ep = New StreamWriter(errorProtokoll, False, enc)
                                        ep.WriteLine(msgError)
                                        ep.WriteLine(errorMsg)
                                    End Using
                                    Process.Start("notepad.exe", errorProtokoll)

                                    Dim dlg = MsgBox(msgError & System.Environment.NewLine & "Diese werden automatisch repariert.", MsgBoxStyle.OkCancel, "CynoDor Syncronisation")
                                    If dlg = MsgBoxResult.Ok Then
                                        sql = $"update {"tmpPreSelect"} set ""ImportSyncID""=0"
                                        mi.Mido(sql)
                                        mi.Table(aliasTable).Commit()
                                    Else
                                        boolResult = False
                                    End If
                                End If
                            Finally
                                mi.Table("tmpPreSelect").Close()
                            End Try
                        End If

                        Select Case type
                            Case IGisData.ITable.IColumn.ColDataType.caDtInteger, IGisData.ITable.IColumn.ColDataType.Float, IGisData.ITable.IColumn.ColDataType.caDtSmallInteger, IGisData.ITable.IColumn.ColDataType.Decimal
                                ' Selects the rows whose key is 0 for numeric types, or an empty
                                ' string for other types, into tmpPreSelect.
                                sql = $"SELECT * FROM {aliasTable} WHERE {primaryKey} = {0} INTO {"tmpPreSelect"} NOSELECT"
                            Case Else
                                sql = $"SELECT * FROM {aliasTable} WHERE {primaryKey} = {mi.HandleQuotes("")} INTO {"tmpPreSelect"} NOSELECT"
                        End Select

                        mi.Mido(sql)

                        ' Only numeric keys are handled. On import, those rows get new keys
                        ' counting up from the live table's maximum, so a maximum of 40 and three
                        ' zero rows give 41, 42 and 43, saved back through the selection; on
                        ' export, zero keys fail the check. Empty text keys pass unchanged because
                        ' the Select has no case for them.
                        If _dataGis.Table("tmpPreSelect").Rows.Count > 0 Then
                            Select Case type
                                Case IGisData.ITable.IColumn.ColDataType.caDtInteger, IGisData.ITable.IColumn.ColDataType.Float, IGisData.ITable.IColumn.ColDataType.caDtSmallInteger, IGisData.ITable.IColumn.ColDataType.Decimal
                                    If isImport Then
                                        mi.Mido($"SELECT MAX({primaryKey}){mi.HandleQuotes("MaxID")} FROM {tableName} INTO {"tmpPreSelect2"} NOSELECT")
                                        Dim maxVal As String = CStr(mi.Table("tmpPreSelect2").GetRawValue("MaxID", 0))
                                        _dataGis.Table("tmpPreSelect2").Close()
                                        Dim selectedTable As System.Data.DataTable = mi.Table("tmpPreSelect").GetDataTable()

                                        ' maxVal must be integer text; a fractional maximum makes
                                        ' Integer.Parse throw.
                                        Dim startValue As Integer = Integer.Parse(maxVal) + 1
                                        For i As Integer = 0 To selectedTable.Rows.Count - 1
                                            selectedTable.Rows(i)(primaryKey) = startValue
                                            startValue += 1
                                        Next
                                        mi.Table("tmpPreSelect").SaveDataTable(selectedTable)
                                    Else
                                        boolResult = False
                                        protokollMsg = $"Tabelle: {infos.BaseTablename} der Primärschlüssel: {primaryKey} enthält Nullwerte!"
                                        msg &= $"{protokollMsg}{System.Environment.NewLine}"
                                        ProtokollAddLine(protokollMsg)
                                    End If
                            End Select
                        End If

                        _dataGis.Table("tmpPreSelect").Close()
                        ' Counts rows per key value; the next query reads the result by position,
                        ' Col1 being the count and Col2 the key, and keeps the keys seen more than
                        ' once. For numeric keys, 0 is excluded because zero keys were handled
                        ' above.
                        mi.Mido($"select Count(*), {primaryKey} from {aliasTable} where {_dataGis.RowId} group by {primaryKey} into tmpPreSelect Noselect")
                        _dataGis.Table("tmpPreSelect2").Close()

                        Dim doNotSelectZeroWhere As String = ""
                        Select Case type
                            Case IGisData.ITable.IColumn.ColDataType.caDtInteger, IGisData.ITable.IColumn.ColDataType.Float, IGisData.ITable.IColumn.ColDataType.caDtSmallInteger, IGisData.ITable.IColumn.ColDataType.Decimal
                                doNotSelectZeroWhere = " and Col2 <> 0 "
                        End Select
                        mi.Mido($"select col2 from tmpPreSelect where col1 > 1 {doNotSelectZeroWhere}  into tmpPreSelect2 Noselect")
                        Dim schluesselArray As ArrayList = _dataGis.Table("tmpPreSelect2").Column(primaryKey).GetValueList()
                        _dataGis.Table("tmpPreSelect2").Close()

                        ' Duplicates fail the check, and each repeated value is written to the
                        ' protocol on its own line.
                        If schluesselArray.Count > 0 Then
                            boolResult = False
                            protokollMsg = $"Tabelle: {infos.BaseTablename} der Primärschlüssel: {primaryKey} ist nicht eindeutig!"
                            msg &= $"{protokollMsg}{System.Environment.NewLine}"
                            Dim errorMsg As String = ""
                            For i As Integer = 0 To schluesselArray.Count - 1
                                errorMsg &= schluesselArray(i).ToString & System.Environment.NewLine
                            Next
                            ProtokollAddLine(protokollMsg)
                            protokollMsg = $"{System.Environment.NewLine}mehrfach vorhandene(r) Primärschlüsselwert(e) in Spalte({primaryKey}) {System.Environment.NewLine}{errorMsg}"
                            ProtokollAddLine(protokollMsg)
                        End If
                    End If

                    ' This lookup requires each BaseTablename in tableNameList to be a key of
                    ' _allBaseTablesAllLayers. Lookup and import-only tables skip the link checks.
                    Dim tblInfo As TabellenInfo = _allBaseTablesAllLayers(tableName)
                    If tblInfo.TableType <> TableType.NachschlageTabelle AndAlso
                       tblInfo.TableType <> TableType.ImportOnly Then
                        ' The key is appended to the table's link columns, only when missing, so
                        ' that it is checked the same way and not twice.
                        Dim collist As List(Of String) = _linkBL.GetLinkCollist(tableName)
                        If primaryKey <> "" Then
                            If collist.Contains(primaryKey) = False Then collist.Add(primaryKey)
                        End If
                        For Each col As String In collist
                            Dim columnBool As Boolean
                            Dim ad As Boolean
                            Dim msgAd As String = ""
                            columnBool = CheckTabellenkonstellation(msgAd, tableName, col, ad)
                            If columnBool = False Then
                                boolResult = False
                                msg &= msgAd
                                ProtokollAddLine(msg)
                            End If
                            ' On import, for a column whose links reach no lookup or import-only
                            ' table, values in the import that also occur in live rows of other
                            ' sync ids count as clashes. tmpPreSelect holds the live rows whose
                            ' sync column differs from this id. TmpSchluesselcheck holds the
                            ' imported rows, also not tagged with this id, whose value is among
                            ' them, grouped to one row per value. Numeric clashes are renumbered
                            ' through KorrigiereNummerischeSpalten; any other type fails with
                            ' WRN_0072 and WRN_0073, and the values are logged.
                            If isImport AndAlso ad AndAlso columnBool Then
                                'Zuerst feststellen welche Schlüssel doppelt sind:
                                Dim where As String = $"{LinkedTables.GetColNameAuftragsId}<>{auftragsId}"
                                _dataGis.CreateTempTable(tableName, "tmpPreSelect", where)
                                where = $"SELECT {col} FROM {"tmpPreSelect"}"
                                Dim where2 As String = $"{col} IN ({where}) AND {LinkedTables.GetColNameAuftragsId}<>{auftragsId} GROUP BY {col}"
                                _dataGis.CreateTempTable(aliasTable, "TmpSchluesselcheck", where2)
                                If _dataGis.Table("TmpSchluesselcheck").Rows.Count > 0 Then
                                    Dim fldType As IGisData.ITable.IColumn.ColDataType = _dataGis.Table(tableName).Column(col).DataTyp
                                    Dim schluesselArray As ArrayList = _dataGis.Table("TmpSchluesselcheck").Column(col).GetValueList()
                                    Select Case fldType
                                        Case IGisData.ITable.IColumn.ColDataType.caDtInteger, IGisData.ITable.IColumn.ColDataType.Float, IGisData.ITable.IColumn.ColDataType.caDtSmallInteger, IGisData.ITable.IColumn.ColDataType.Decimal
                                            'Löschung zulassen > zielschlüssel wird in nächsten abfragen auf eigd. gesetzt
                                            If KorrigiereNummerischeSpalten(msg, tableName, col, tableNameList, schluesselArray) = False Then
                                                boolResult = False
                                                msgAd = WRN_0071
                                                msgAd = String.Format(msgAd, tableName, col)
                                                msg &= msgAd & System.Environment.NewLine
                                                ProtokollAddLine(msgAd)
                                            End If
                                        Case Else
                                            boolResult = False
                                            msgAd = WRN_0072 & System.Environment.NewLine
                                            msgAd = String.Format(msgAd, tableName, col)
                                            ProtokollAddLine(msgAd)

                                            msgAd = WRN_0073
                                            msgAd = String.Format(msgAd, tableName, col)
                                            msg &= msgAd
                                            For Each schluesselValue In schluesselArray
                                                ProtokollAddLine(schluesselValue.ToString)
                                            Next
                                    End Select
                                End If
                            End If
                        Next
                    End If
                Next
            Finally
                _dataGis.Table("tmpPreSelect").Close()
            End Try
            Return boolResult
        End Function

        ''' <summary>
        ''' Delegates the parent-row check to LinkedTables.CheckParentData and writes its protocol
        ''' text even on success. On failure the user decides: Yes logs the removal note and lets
        ''' the import continue, No stops it, and without a handler the answer stays False.
        ''' </summary>
        Private Function CheckLinkedData(tableNameList As Dictionary(Of String, ImportTableInfos), ByRef msg As String, statusSetter As StatusSetterDelegate) As Boolean
            Dim protokollMsg As String = String.Empty
            Dim checked As Boolean = _linkedTables.CheckParentData(tableNameList, msg, protokollMsg, statusSetter, _dataGis.ToMIDataGis)
            ProtokollAddLine(protokollMsg)
            If checked = False Then
                ' The question is msg with a fixed German question appended.
                Dim dlgMsg As String = $"{msg}Wollen die Einträge entfernen und den Import fortsetzen?"
                Dim res As Boolean
                RaiseEvent DlgYesNoMessages(dlgMsg, res)
                If res Then ProtokollAddLine("Nicht benötigte Einträge wurden entfernt.")
                Return res
            End If
            Return checked
        End Function

        ''' <summary>
        ''' Runs before any export file is written, so that a link column mixing lookup or
        ''' import-only targets with synced targets stops the export early; it returns at the first
        ''' bad column with that column's message.
        ''' </summary>
        Private Function CheckExportTabellenkonstellation(ByRef msg As String) As Boolean
            For Each baseTable In _allBaseTablesAllLayers
                Dim tblInfo As TabellenInfo = baseTable.Value
                If tblInfo.TableType <> TableType.NachschlageTabelle AndAlso
                    tblInfo.TableType <> TableType.ImportOnly Then
                    Dim tab As String = tblInfo.Name
                    Dim collist As List(Of String) = _linkBL.GetLinkCollist(tab)
                    For Each col As String In collist
                        If CheckTabellenkonstellation(msg, tab, col) = False Then
                            Return False
                        End If
                    Next
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Passes Nothing for the flag, which Visual Basic converts to a discarded False temporary,
        ''' so export callers get only the pass or fail result.
        ''' </summary>
        Private Function CheckTabellenkonstellation(ByRef msg As String, startTable As String, column As String) As Boolean
            Return CheckTabellenkonstellation(msg, startTable, column, Nothing)
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Sorts the tables a link column points to into lookup or import-only tables and others,
        ''' ignoring no-sync tables. A column linking to both kinds fails with WRN_0090, for example
        ''' a column linked to lookup L and synced table C. keinNachschlageTabLink comes back True
        ''' unless at least one lookup or import-only target was found, and CheckPrimaryKey
        ''' renumbers clashing values only when it is True. Every target that is not ignored must be
        ''' a key of _allBaseTablesAllLayers, or the indexer throws.
        ''' </summary>
        Private Function CheckTabellenkonstellation(ByRef msg As String, startTable As String, column As String, ByRef keinNachschlageTabLink As Boolean) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim linkedTableList As ArrayList
            Dim foundNachschlageTabs As Boolean = False
            Dim foundOtherTabs As Boolean = False
            keinNachschlageTabLink = True
            linkedTableList = _linkBL.GetLinkedTables(startTable, column)
            ' Repeated targets do no harm because only the two flags are kept.
            For Each linktable As String In linkedTableList
                Dim syncTabCheck As Boolean = True
                If Not _noSyncTables Is Nothing Then
                    If _noSyncTables.Contains(linktable) Then syncTabCheck = False
                End If
                If syncTabCheck Then
                    Dim info As TabellenInfo = _allBaseTablesAllLayers(linktable)
                    If (info.TableType = TableType.NachschlageTabelle OrElse info.TableType = TableType.ImportOnly) Then
                        foundNachschlageTabs = True
                    Else
                        foundOtherTabs = True
                    End If
                End If
            Next

            If foundNachschlageTabs = True Then
                keinNachschlageTabLink = False
                If foundOtherTabs = True Then
                    msg = WRN_0090
                    msg = String.Format(msg, startTable, column, System.Environment.NewLine)
                    Return False
                End If
            End If
            Return True
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Gives each clashing value of the start column a fresh number above every value used
        ''' anywhere in the linked columns. It then writes the new number through all linked columns
        ''' of the imported data and through the history entries. ColumnUpdate builds the tree of
        ''' linked columns first, and GetMaxKeyValue finds the largest value across live and import
        ''' tables. For example, a maximum of 120 and clashes 5 and 7 turn 5 into 121 and 7 into
        ''' 122.
        ''' </summary>
        Private Function KorrigiereNummerischeSpalten(ByRef msg As String, startTable As String, column As String, ByRef tableNameList As Dictionary(Of String, ImportTableInfos), schluesselArray As ArrayList) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            Dim updateCol As ColumnUpdate
            Dim maxKey As Double
            Dim msgSingle As String = ""
            Dim historienTableAlias As String = ""
            Dim mMsg As String

            ' Constructing the tree also resets the shared state used by every ColumnUpdate
            ' instance.
            updateCol = New ColumnUpdate(startTable, column, _linkBL, _dataGis, tableNameList)

            If updateCol.GetMaxKeyValue(msgSingle, maxKey) = False Then
                msg &= msgSingle & System.Environment.NewLine & WRN_0091 & WRN_0063
                ProtokollAddLine(msg)
                Return False
            End If

            If _historyTableInfo.HasHistTable Then historienTableAlias = _historyTableInfo.HistorienTabelleAlias.Trim
            mMsg = WRN_0092
            mMsg = String.Format(mMsg, startTable, column, System.Environment.NewLine)
            ProtokollAddLine(mMsg)

            For Each schlVal In schluesselArray
                Dim oldVal As Double
                ' Each value is parsed from its text form, so keys are handled as Double whatever
                ' their numeric column type.
                oldVal = Double.Parse(CStr(schlVal))
                maxKey += 1
                ' The history alias is passed only when a history table exists; an empty string
                ' makes UpDateColumn skip the history updates.
                If updateCol.UpDateColumn(msg, oldVal, maxKey, historienTableAlias, _protocolFile) = False Then
                    mMsg = WRN_0093
                    mMsg = String.Format(mMsg, startTable, column)
                    msg &= mMsg
                    ProtokollAddLine(msg)
                    Return False
                End If
            Next
            Return True
        End Function

#Disable Warning BC42105
        ''' <summary>
        ''' Reads the sync id that ExportMarkierteDaten stored under ConstMetaKey in the start
        ''' table's exported file, located through the file path of its import alias. An empty value
        ''' fails with WRN_0094, and a non-numeric value makes Integer.Parse throw. The start table
        ''' must be in tableNameList, or the lookup throws.
        ''' </summary>
        Private Function GetImportAuftragsid(ByRef msg As String, ByRef auftrId As Integer, ByRef tableNameList As Dictionary(Of String, ImportTableInfos)) As Boolean
            Dim importInfo = tableNameList(_startTable)
            Dim tableAlias As String = importInfo.AliasTablename
            Dim pfad As String = _dataGis.Table(tableAlias).FilePath
            Dim metaData As New MetaData(pfad)
            Dim auftragString As String = metaData.GetValue(ConstMetaKey)
            auftragString = auftragString.Trim

            If String.IsNullOrEmpty(auftragString) Then
                msg = WRN_0094
                msg = String.Format(msg, pfad, System.Environment.NewLine, ConstMetaKey)
                Return False
            End If

            Dim auftrIdLocal As Integer = Integer.Parse(auftragString)
            auftrId = auftrIdLocal
            Return True
        End Function
#Enable Warning BC42105

#Disable Warning BC42105
        ''' <summary>
        ''' Blanks ConstMetaKey in the start table's import file; a failed metadata update gives
        ''' WRN_0096, formatted with the key, the path and a line break.
        ''' </summary>
        Private Function RemoveImportAuftragsId(ByRef msg As String, tableNameList As Dictionary(Of String, ImportTableInfos)) As Boolean
            Dim importInfo = tableNameList(_startTable)
            Dim tableAlias As String = importInfo.AliasTablename
            Dim pfad As String = _dataGis.Table(tableAlias).FilePath
            Dim metaData As New MetaData(pfad)
            metaData.SetValue(ConstMetaKey, "")
            Dim success As Boolean = metaData.Update()
            If success = False Then
                msg = WRN_0096
                msg = String.Format(msg, ConstMetaKey, pfad, System.Environment.NewLine)
                Return False
            End If
            Return True
        End Function
#Enable Warning BC42105

        ''' <summary>
        ''' Deletes, in each synced live table, the rows whose sync column equals the import's id,
        ''' selected through the temporary TmpRemoveRows and removed with DeleteAllRows; lookup and
        ''' import-only tables keep their rows. Exceptions are not caught here and reach
        ''' StartImport's Finally after this Finally closes TmpRemoveRows.
        ''' </summary>
        Private Function RemoveDataRows(tableNameList As Dictionary(Of String, ImportTableInfos), auftragsid As Integer, statusSetter As StatusSetterDelegate) As Boolean
            Try
                Dim where As String = $"{LinkedTables.GetColNameAuftragsId} = {auftragsid.ToString}"
                For Each elem As KeyValuePair(Of String, ImportTableInfos) In tableNameList
                    Dim tableName As String = elem.Value.BaseTablename
                    statusSetter($"{System.Environment.NewLine}Bereinige {tableName.Highlight} ...")
                    Dim tblInfo As TabellenInfo = _allBaseTablesAllLayers(tableName)
                    If tblInfo.TableType <> TableType.NachschlageTabelle AndAlso
                        tblInfo.TableType <> TableType.ImportOnly Then
                        _dataGis.CreateTempTable(tableName, "TmpRemoveRows", where)
                        _dataGis.Table("TmpRemoveRows").DeleteAllRows()
                    End If
                Next
                Return True
            Finally
                _dataGis.Table("TmpRemoveRows").Close()
            End Try
        End Function

        ''' <summary>
        ''' Writes the sync id back under ConstMetaKey after the commit; StartImport does not check
        ''' the result.
        ''' </summary>
        Private Function SetImportAuftragsId(tableNameList As Dictionary(Of String, ImportTableInfos), syncId As String) As Boolean
            Dim importInfo = tableNameList(_startTable)
            Dim tableAlias As String = importInfo.AliasTablename
            Dim pfad As String = _dataGis.Table(tableAlias).FilePath
            Dim metaData As New MetaData(pfad)
            metaData.SetValue(ConstMetaKey, syncId)
            Dim success As Boolean = metaData.Update()
            If success = False Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Appends imported rows to each non-lookup live table, using the shared column list from
        ''' CheckDatenstruktur so that columns missing on either side are left out. For synced
        ''' tables, the sync column of the import alias is set to 0 first, so inserted rows carry no
        ''' sync id. When InvalidIds is set, rows whose JoinCol value is in that list are filtered
        ''' out through tmpFiltered, so ids 3 and 9 give not in (3,9). History rows are appended
        ''' last.
        ''' </summary>
        Private Function AddDataRows(tableNameList As Dictionary(Of String, ImportTableInfos), auftragsid As Integer, statusSetter As StatusSetterDelegate) As Boolean
            Dim mi As CynoDor.Gis.MapInfo.Data = _dataGis.ToMIDataGis
            mi.Table("tmpFiltered").Close()
            For Each elem As ImportTableInfos In tableNameList.Values
                Dim tableName As String = elem.BaseTablename
                statusSetter($"{System.Environment.NewLine}Importiere Daten in {tableName.Highlight} ...")
                Dim tblInfo As TabellenInfo = _allBaseTablesAllLayers(tableName)
                If tblInfo.TableType <> TableType.NachschlageTabelle Then
                    Dim aliasTable = elem.AliasTablename
                    Dim cols As List(Of String) = elem.Columns
                    If tblInfo.TableType <> TableType.ImportOnly Then
                        mi.Table(aliasTable).Column(LinkedTables.GetColNameAuftragsId).UpdateWithValue("0")
                    End If
                    If elem.InvalidIds Is Nothing Then
                        mi.InsertIntoTable(tableName, aliasTable, cols)
                    Else
                        mi.Mido($"Select * From {elem.AliasTablename} where rowid  and {elem.JoinCol} not in ({elem.InvalidIds.Join(",")}) into {"tmpFiltered"} Noselect ")
                        mi.InsertIntoTable(tableName, "tmpFiltered", cols)
                        mi.Table("tmpFiltered").Close()
                    End If
                End If
            Next

            If _historyTableInfo.HasHistTable Then
                statusSetter($"{System.Environment.NewLine}Importiere {_historyTableInfo.HistorienTabelle.Highlight} ...")
                mi.InsertIntoTable(_historyTableInfo.HistorienTabelle, _historyTableInfo.HistorienTabelleAlias, _historyTableInfo.HistorienTabelleColumns)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Header lines are written with the relevant flag False, so an import protocol holding
        ''' only the header and the success line counts as empty and is deleted. The header names
        ''' the application and the run type and includes the current time.
        ''' </summary>
        Private Sub ProtokollAddHeader(typ As String)
            ProtokollAddLine("_________________________________________________________________", False)
            Dim anwenderName As String = "CynoDor " & ApplicationInfoDev.GetInfo.AppName & " Synchronisations-" & typ & " " & System.DateTime.Now
            ProtokollAddLine(anwenderName, False)
            ProtokollAddLine("_________________________________________________________________", False)
        End Sub

        Private Sub ProtokollAddLine(line As String)
            ProtokollAddLine(line, True)
        End Sub

        ''' <summary>
        ''' Every line goes through _protocolFile, so these methods may only run while a protocol
        ''' writer is open during an export or an import.
        ''' </summary>
        Private Sub ProtokollAddLine(line As String, relevanteEintragungen As Boolean)
            If relevanteEintragungen Then _protokollHatWichtigeEintagungen = True
            _protocolFile.WriteLine(line)
        End Sub

        ''' <summary>
        ''' Discards an export: the sync column of every row tagged with the id is reset to 0, and
        ''' changes are committed without asking. The sync row receives WRN_0115 as its description
        ''' and the current time as its import date. The Finally rolls back whatever was not
        ''' committed.
        ''' </summary>
        Public Function ExportVerwefen(ByRef syncDatas As SynchronDataAndObj, ByRef msg As String) As Boolean
            msg = ""
            If AllTablesOpen(msg) = False Then
                Dim msg2 As String = WRN_0064 & System.Environment.NewLine & WRN_0063
                msg &= msg2
                RaiseEvent ShowMessage(msg)
                Return False
            End If

            ' The same Auftragsid is used both to find the sync row and as the id to discard.
            Dim auftragsId As Long = syncDatas.SynchronizeDataStruct.Auftragsid
            Dim syncRow As SyncManagerRow = syncDatas.SynchronizeDt.GetSyncManagerRowBySyncId(auftragsId)
            Try
                ' CInt throws OverflowException for ids beyond the Integer range.
                If VerwerfeExportId(CInt(auftragsId), msg) = False Then
                    msg = msg & WRN_0063 & System.Environment.NewLine
                    RaiseEvent ShowMessage(msg)
                    Return False
                End If
                If AllTablesSaveChanges(False, True, msg) = False Then RaiseEvent ShowMessage(msg)
                syncRow.Beschreibung = WRN_0115
                syncRow.ImportDate = System.DateTime.Now
                syncDatas.SynchronizeDt.SaveChanges()
                Return True
            Finally
                AllTablesRollBack()
            End Try
        End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
        ''' <summary>
        ''' Resets the sync column to 0 in each synced table's rows tagged with auftragsId, one
        ''' table at a time through tmpExport. tempTable is replaced by each new temporary table and
        ''' closed in the Finally. A failing update gives WRN_0114 naming the table, and any other
        ''' exception becomes its own message.
        ''' </summary>
        Private Function VerwerfeExportId(auftragsId As Integer, ByRef msg As String) As Boolean
            Dim tempTable As IGisData.ITable = _dataGis.Table("tmpExport")
            Try
                Dim where2 As String = $"{LinkedTables.GetColNameAuftragsId} = {auftragsId}"

                For Each elem As KeyValuePair(Of String, TabellenInfo) In _allBaseTablesAllLayers
                    Dim tblInfo As TabellenInfo = elem.Value
                    If tblInfo.TableType <> TableType.NachschlageTabelle AndAlso
                        tblInfo.TableType <> TableType.ImportOnly Then
                        Dim tableName As String = tblInfo.Name
                        ' tempTable.Name supplies the name tmpExport for each new temporary table.
                        tempTable = _dataGis.CreateTempTable(tableName, tempTable.Name, where2)
                        If tempTable Is Nothing Then
                            msg = String.Format(WRN_0083, tableName)
                            Return False
                        End If
                        Try
                            tempTable.Column(LinkedTables.GetColNameAuftragsId).UpdateWithValue("0")
                        Catch
                            msg = String.Format(WRN_0114, tableName)
                            Return False
                        End Try
                    End If
                Next
                Return True
            Catch e As Exception
                msg = e.Message
                Return False
            Finally
                If tempTable IsNot Nothing Then tempTable.Close()
            End Try
        End Function
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert

        ''' <summary>
        ''' A tree of key columns reached by following join links from one start column, built
        ''' recursively by the constructors. The link, data and table-list objects are Shared, so
        ''' all nodes use the ones given to the public constructor, and building a new tree replaces
        ''' them for every existing instance.
        ''' </summary>
        Private Class ColumnUpdate

            Private Structure ColumnInfo
                Friend Table As String
                Friend Column As String
            End Structure

            ''' <summary>
            ''' Set each time the public constructor runs; the private child constructors rely on
            ''' these fields already being set.
            ''' </summary>
            Private Shared _linkBL As GcfLink
            Private Shared _dataGis As IGisData
            Private _columnTable As ColumnInfo
            Private ReadOnly _updateCol As List(Of ColumnUpdate) = New List(Of ColumnUpdate)
            Private Shared _tableList As Dictionary(Of String, ImportTableInfos)
            ''' <summary>
            ''' Stack of table.column names along the current path from the root, shared by all
            ''' nodes and cleared by the public constructor.
            ''' </summary>
            Private Shared ReadOnly _pathColumns As New List(Of String)

            ''' <summary>
            ''' Clears the path stack and starts the recursion at the given column, with no parent
            ''' table or column.
            ''' </summary>
            Friend Sub New(baseTable As String, ByRef column As String, ByRef linkbl As GcfLink, ByRef gis As IGisData, tableList As Dictionary(Of String, ImportTableInfos))
                _linkBL = linkbl
                _dataGis = gis
                _tableList = tableList
                _pathColumns.Clear()
                Initialize(baseTable, column, "", "")
            End Sub

            Private Sub New(baseTable As String, baseColumn As String, ByRef parentTable As String, parentcol As String)
                Initialize(baseTable, baseColumn, parentTable, parentcol)
            End Sub

            ''' <summary>
            ''' Records this node's column, asks GetJoinLinkedTables for the columns joined to it
            ''' and creates a child node for each qualifying target. The node's own name is pushed
            ''' on _pathColumns before the children are built and popped afterwards, so only columns
            ''' on the current path are excluded. A column reachable by two different routes, such
            ''' as C.x through A.id and through B.aid, therefore appears in both branches.
            ''' </summary>
            Private Sub Initialize(baseTable As String, baseKeyColumn As String, parentTable As String, parentColumn As String)
                Dim linkInfos As New List(Of ILink.LinkInfo)
                Dim col As ColumnInfo
                _columnTable.Table = baseTable
                _columnTable.Column = baseKeyColumn
                linkInfos.Clear()
                _linkBL.GetJoinLinkedTables(baseTable, baseKeyColumn, linkInfos)
                _pathColumns.Add(baseTable & "." & baseKeyColumn)
                For Each linkinfo In linkInfos
                    col.Table = linkinfo.NachTab
                    col.Column = linkinfo.NachTabKey
                    ' A link is followed unless both its table and its column match the parent's
                    ' or any column above it, so the walk never returns to a column of its path.
                    If (col.Table <> parentTable OrElse col.Column <> parentColumn) AndAlso Not _pathColumns.Contains(col.Table & "." & col.Column) Then
                        Dim colupdate As New ColumnUpdate(col.Table, col.Column, baseTable, baseKeyColumn)
                        _updateCol.Add(colupdate)
                    End If
                Next
                _pathColumns.RemoveAt(_pathColumns.Count - 1)
            End Sub

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            ''' <summary>
            ''' Walks the tree post-order: the children update maxKey first, then this node takes
            ''' the larger of its column's maximum in the live table and in the import alias. maxKey
            ''' ends as the largest value in the whole tree, so live 80 and import 95 at the root
            ''' with 120 in a child give 120. A larger starting maxKey from the caller is kept, and
            ''' a child failure stops the walk.
            ''' </summary>
            Friend Function GetMaxKeyValue(ByRef msg As String, ByRef maxKey As Double) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
                Dim maxVal As Double
                For Each col As ColumnUpdate In _updateCol
                    If col.GetMaxKeyValue(msg, maxKey) = False Then
                        Return False
                    End If
                Next

                Dim tabName As String = _columnTable.Table
                Dim colName As String = _columnTable.Column
                ' Every table in the tree must have an entry in the import table list; otherwise
                ' this indexer throws KeyNotFoundException.
                Dim impt As ImportTableInfos = _tableList(tabName)
                Dim aliasName As String = impt.AliasTablename

                Dim maxBestand As Double = _dataGis.Table(tabName).Column(colName).ExecuteScalarAggregateDouble(IGisData.ITable.IColumn.AggregateFunction.Max)
                Dim maxImport As Double = _dataGis.Table(aliasName).Column(colName).ExecuteScalarAggregateDouble(IGisData.ITable.IColumn.AggregateFunction.Max)

                If maxBestand > maxImport Then
                    maxVal = maxBestand
                Else
                    maxVal = maxImport
                End If
                If maxVal > maxKey Then maxKey = maxVal
                Return True
            End Function

#Disable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
            ''' <summary>
            ''' Rewrites oldValue to newValue in every child column first and then in this node's
            ''' column of the import alias, logging each change with WRN_0075. With a history alias,
            ''' it also rewrites PrimaerSchluessel and FremdSchluessel in history rows that name
            ''' this table and column with the old value, passed through HandleQuotes as text. Only
            ''' import aliases and the history alias are changed; live tables are read only for
            ''' maxima.
            ''' </summary>
            Friend Function UpDateColumn(ByRef msg As String, oldValue As Double, newValue As Double, histTable As String, protocolFile As StreamWriter) As Boolean
#Enable Warning BC42105 ' Die Funktion erzeugt nicht an allen Steuerelementspfaden einen Wert
                ' An empty histTable after trimming disables the history updates in this node and
                ' in all of its children.
                histTable = histTable.Trim
                For Each col As ColumnUpdate In _updateCol
                    If col.UpDateColumn(msg, oldValue, newValue, histTable, protocolFile) = False Then
                        Return False
                    End If
                Next

                Dim tabName As String = _columnTable.Table
                Dim colName As String = _columnTable.Column
                Dim impt As ImportTableInfos = _tableList(tabName)

                Dim aliasName As String = impt.AliasTablename
                Dim where As String
                Dim tabEntry As String

                _dataGis.Table("TmpUpdateColl").Close()
                tabEntry = WRN_0075
                tabEntry = String.Format(tabEntry, tabName, colName, oldValue, newValue)
                ' Written straight to the writer, bypassing ProtokollAddLine; the relevant flag is
                ' still set because KorrigiereNummerischeSpalten has already logged WRN_0092
                ' through ProtokollAddLine.
                protocolFile.WriteLine(tabEntry)
                ' TmpUpdateColl is closed before each CreateTempTable so that the name is free;
                ' the filter uses oldValue's default string form, so 5.0 appears as 5.
                _dataGis.CreateTempTable(aliasName, "TmpUpdateColl", colName & " = " & oldValue)
                _dataGis.Table("TmpUpdateColl").Column(colName).UpdateWithValue(newValue.ToString)

                If histTable <> "" Then
                    _dataGis.Table("TmpUpdateColl").Close()
                    ' Matches history rows where this table and column are the primary side; the
                    ' next query does the same for the foreign side.
                    where = $"PrimaerTabelle = {_dataGis.HandleQuotes(tabName)} and PrimaerSpalte = {_dataGis.HandleQuotes(colName)} and  PrimaerSchluessel = {_dataGis.HandleQuotes(oldValue.ToString)}"
                    _dataGis.CreateTempTable(histTable, "TmpUpdateColl", where)
                    _dataGis.Table("TmpUpdateColl").Column("PrimaerSchluessel").UpdateWithValue(newValue.ToString)

                    _dataGis.Table("TmpUpdateColl").Close()
                    where = $"FremdTabelle = {_dataGis.HandleQuotes(tabName)} and FremdSpalte = {_dataGis.HandleQuotes(colName)} and FremdSchluessel = {_dataGis.HandleQuotes(oldValue.ToString)}"
                    _dataGis.CreateTempTable(histTable, "TmpUpdateColl", where)
                    _dataGis.Table("TmpUpdateColl").Column("FremdSchluessel").UpdateWithValue(newValue.ToString)
                End If
                _dataGis.Table("TmpUpdateColl").Close()
                Return True
            End Function

        End Class

    End Class
End Namespace
