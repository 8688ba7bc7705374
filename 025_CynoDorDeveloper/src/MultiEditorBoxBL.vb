' Builds and manages the in-memory tables shown by a card's multi-editor and document boxes, each
' reached from the card's current record through a configured link chain. CreateControlSelections
' must run first. It reads the gmMultieditor and gmLink configuration, creates one temporary GIS
' selection per usable link, and fills the lookups that the other members later index by selection
' name or link id. Two name managers, this class's and the owning KarteiBL's, map each temporary
' selection back to its base table. Sub-cards are opened through GetKarteiBL, and document-box
' edits are written back when the owning card raises its save event.
Imports System.IO
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer

Imports CynoDor.Contracts.Gis

Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared.Error

Public Class MultiEditorBoxBL

    ''' <summary>
    ''' Control description of the box; its Id is the prefix for every temporary selection name
    ''' built here.
    ''' </summary>
    Private ReadOnly _ctlInfo As IGcfControlInfo
    ''' <summary>
    ''' Maps temporary selection name to its gmMultieditor row, which supplies Bezug, Ziel, the
    ''' column list and the card type.
    ''' </summary>
    Private ReadOnly _multiEditorLookUp As New Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Maps temporary selection name to the gmLink row it came from.
    ''' </summary>
    Private ReadOnly _linkLookup As New Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Maps gmLink Id to its resolved link chain; links whose tables were not open are never added.
    ''' </summary>
    Private ReadOnly _linkinfoLookup As New Dictionary(Of Integer, ILink.LinkInfo())
    ''' <summary>
    ''' Filtered gmLink rows for the main table; GcfBL reuses it to look up link ids.
    ''' </summary>
    Private _linktable As DataTable

    ' Spalten der Multieditor Tabelle
    Private Const ColMeBezug As String = "Bezug"
    Private Const ColMeZiel As String = "Ziel"
    Private Const ColMeInfo As String = "Info"
    Private Const ColMeKarteityp As String = "KarteiTyp"
    Private _mainTableName As String

    ''' <summary>
    ''' Copies the GIS handles from the owning card and subscribes to its events, so saving, change
    ''' detection and link-info collection on the card also reach this box.
    ''' </summary>
    Friend Sub New(karteiBL As KarteiBL, ctlInfo As IGcfControlInfo)
        Me.KarteiBL = karteiBL
        _MainGis = Me.KarteiBL.MainGis
        _DataGis = Me.KarteiBL.DataGis
        _MiDataGIS = Me.KarteiBL.MiDataGIS
        _ctlInfo = ctlInfo
        AddHandler Me.KarteiBL.SaveInnerDialog, AddressOf SaveInnerDialog
        AddHandler Me.KarteiBL.DataHasChanged, AddressOf DataSetHasChanges
        AddHandler Me.KarteiBL.GetLinkInfos, AddressOf GetLinkinfos
    End Sub

    Private Property LinkBL As Project.ManagementData.Config.Tables.GcfLink
    Private Property KarteiBL As KarteiBL

    ''' <summary>
    ''' Base table names of all selections created in the last build, without duplicates.
    ''' </summary>
    Public ReadOnly Property SelectionList As New List(Of String)

    ''' <summary>
    ''' Set only after a full build; stays False if the configuration tables were closed.
    ''' </summary>
    Public Property MultiEditorHasSelected As Boolean

    Private ReadOnly Property MainGis As IGisMain
    Private ReadOnly Property DataGis As IGisData
    Private ReadOnly Property MiDataGIS As Gis.MapInfo.Data
    ''' <summary>
    ''' Local name mapping used for lookups here; CreateMeSelection also registers each name with
    ''' the owning card's manager.
    ''' </summary>
    Private ReadOnly Property SelectionNameManager As New Gis.SelectionManager
    Private Property MainDataTable As DataTable

    ''' <summary>
    ''' Rebuilds every box selection from scratch for the card's current record.
    ''' </summary>
    Public Sub CreateControlSelections()
        ' Returns before anything is cleared, so the previous state stays if either configuration
        ' table is closed.
        If Not DataGis.Table("gmMultieditor").Open OrElse Not DataGis.Table("gmLink").Open Then Exit Sub
        _multiEditorLookUp.Clear()
        DialogBoxDataSet.Tables.Clear()
        DocumentBoxDataSet.Tables.Clear()
        SelectionList.Clear()
        _linkLookup.Clear()
        _linkinfoLookup.Clear()
        DocumentBoxInfoList.Clear()

        ' A graphics table takes precedence; only without one are the plain table and its current
        ' selection used.
        _mainTableName = KarteiBL.DlgInfo.Grafiktabelle
        If _mainTableName = "" Then
            _mainTableName = KarteiBL.DlgInfo.Tabelle
            MainDataTable = DataGis.Table(KarteiBL.GetSelectionNameCurrent).GetDataTable
        Else
            MainDataTable = DataGis.Table(KarteiBL.GetSelectionNameCurrentGrafik).GetDataTable
        End If

        ' Without a current record there is nothing to link from, so the lookups stay empty.
        If MainDataTable.Rows.Count > 0 Then
            ' Optional comma-separated restriction of target tables. For "A,B", each name is
            ' quoted, joined with a leading comma, and that first comma is cut off, giving a Ziel
            ' in (...) filter.
            Dim zielTables = _ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.linktable)
            Dim whereClause = ""
            If Not String.IsNullOrEmpty(zielTables) Then
                Dim zielTableNames = zielTables.Split(","c)
                zielTables = ""
                For Each zielTable As String In zielTableNames
                    zielTables &= "," & MiDataGIS.HandleQuotes(zielTable)
                Next
                zielTables = zielTables.Remove(0, 1)
                whereClause = $"{ColMeZiel} in ({zielTables}) "
            End If

            Dim melsttable = MiDataGIS.CreateTempTable("gmMultieditor", "tmpME", whereClause)
            Dim melsttablecontents = melsttable.GetDataTable
            melsttable.Close()

            ' Keeps links starting at the main table, except those of type Uebernehmen, in
            ' Sortsequence order; that order sets the numbering of the boxes.
            whereClause = $"Tab1={DataGis.HandleQuotes(_mainTableName)} AND NOT Verbindung={MiDataGIS.HandleQuotes(ILink.LinkVerbindung.Uebernehmen.ToString)} ORDER BY Sortsequence"
            Dim linkTable = MiDataGIS.CreateTempTable("gmLink", "tmpLink", whereClause)
            _linktable = linkTable.GetDataTable
            linkTable.Close()

            ' Must run before GcfLink is built so that links already handled by the card's own
            ' configuration are not shown twice.
            RemoveGcfLinks(_linktable)
            LinkBL = New Project.ManagementData.Config.Tables.GcfLink(_linktable)

            Dim meCounter = 0
            Dim meRev As New DataView(melsttablecontents)

            For Each linkTableRow As DataRow In _linktable.Rows
                Dim tab1 = GetTrimmedRecValueS(linkTableRow, "Tab1")
                Dim tab2 = GetTrimmedRecValueS(linkTableRow, "Tab2")
                Dim linkID = GetRecValueI(linkTableRow, "Id")

                ' Looks for multi-editor entries whose Bezug and Ziel match this link's two
                ' tables.
                meRev.RowFilter = $"{ColMeBezug} = {HQ(tab1)} AND {ColMeZiel} = {HQ(tab2)}"
                If meRev.Count <= 0 Then Continue For

                Dim linkInfos As ILink.LinkInfo(), spliste As String
                ' Links that GcfLink does not resolve for the main table get no box and no number.
                If Not LinkBL.LinkExists(linkID, _mainTableName) Then Continue For
                ' The counter grows before the ambiguity check, so numbers can skip. If the first
                ' link has two matching entries, it uses 1 and the next box gets suffix _2.
                meCounter += 1
                ' More than one matching entry is ambiguous and gets no box.
                If meRev.Count > 1 Then Continue For
                linkInfos = LinkBL.GetLinkInfos(linkID, _mainTableName)
                spliste = GetTrimmedRecValueS(meRev(0), ColMeInfo)
                Dim typ = CType(GetRecValueI(meRev(0).Row, ColMeKarteityp), Short)
                Dim karteityp = GetKarteityp(typ)
                Dim selName = CreateMeSelection(linkInfos, meCounter, spliste, linkTableRow, linkID, karteityp)
                ' An empty name means no table came back; such entries are left out of the lookup.
                If selName = "" Then Continue For
                _multiEditorLookUp.Add(selName, meRev(0).Row)
            Next
        End If
        MultiEditorHasSelected = True
    End Sub


    ''' <summary>
    ''' Deletes each link whose target table appears as Tab1 or Tab2 in the card's own configured
    ''' links.
    ''' </summary>
    Private Sub RemoveGcfLinks(ByRef linkdt As DataTable)
        Dim gcfLinkTable = KarteiBL.Gcf.LinkBL.LinkDataTable
        Dim GCFLinkview = New DataView(gcfLinkTable)
        For Each linkRow As DataRow In linkdt.Rows
            Dim quotedTable2 = HQ(GetTrimmedRecValueS(linkRow, "Tab2"))
            GCFLinkview.RowFilter = $"Tab1={quotedTable2} OR Tab2={quotedTable2}"
            If GCFLinkview.Count > 0 Then linkRow.Delete()
        Next
        ' Commits the deletions so that later loops over the table no longer see those rows.
        linkdt.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Erzeugt eine neue Tabelle im InMemory-Kontext zur Anzeige im multiEditor, 
    ''' alle Spalten, und den Namen einer temporären Tabelle für die Selektion und Datenhaltung
    ''' </summary>
    ''' <param name="linkInfos">Linkinfos, die in einem MultiEditorbox angezeigt werden</param>
    ''' <param name="counter">Kennzeichnet die Position des aktuellen Multieditors von links nach rechts</param>
    ''' <param name="spliste">Spaltenliste, die angezeigt werden soll</param>
    ''' <param name="linkDatarow">DataRow aus gmLink</param>
    ''' <param name="linkid">Id aus gmLink</param>
    ''' <param name="karteityp">Zu startender Karteityp (Autokartei, Multieditorbox, Dokumentenverwaltung)</param>
    Private Function CreateMeSelection(linkInfos As ILink.LinkInfo(), counter As Integer, spliste As String, linkDatarow As DataRow, linkid As Integer, karteityp As KarteiTyp) As String
        ' Example: control Id 7 and counter 2 give the card's control selection name for 7,
        ' followed by "_2".
        Dim tempSeltabname = KarteiBL.GetSelectionNameControl(_ctlInfo.Id) & "_" & counter
        Dim basetab As String = Nothing
        Dim tmpmedt = CreateMeSelection(tempSeltabname, linkInfos, basetab, spliste, karteityp)
        If tmpmedt Is Nothing Then Return ""
        ' Both managers must know the name: this class uses it for lookups, and the card uses it
        ' for its own handling.
        SelectionNameManager.Add(tempSeltabname, basetab)
        KarteiBL.SelectionNameManager.Add(tempSeltabname, basetab)

        ' Document-management boxes keep their data in a separate set, which SaveInnerDialog
        ' writes back.
        Dim ds = If(karteityp = KarteiTyp.Dokumentenverwaltung, DocumentBoxDataSet, DialogBoxDataSet)
        AddDataTable(tmpmedt, ds)
        ' The lookups are filled only when the base table was registered. Because the overload
        ' below sets linkInfos to Nothing on failure, a warning table never puts its link into
        ' _linkinfoLookup.
        If SelectionNameManager.ContainsBaseTable(basetab) Then
            If Not SelectionList.Contains(basetab) Then SelectionList.Add(basetab)
            If linkDatarow IsNot Nothing Then
                If Not _linkLookup.ContainsKey(tempSeltabname) Then
                    _linkLookup.Add(tempSeltabname, linkDatarow)
                End If
            End If
            If Not _linkinfoLookup.ContainsKey(linkid) AndAlso linkInfos IsNot Nothing Then
                _linkinfoLookup.Add(linkid, linkInfos)
            End If
        End If
        Return tempSeltabname
    End Function

    Private Function CreateMeSelection(selTableName As String, ByRef linkInfos As ILink.LinkInfo(), ByRef basetab As String, spliste As String, karteiTyp As KarteiTyp) As DataTable
        ' Every table along the chain must be open. If several are closed, the last one checked is
        ' named in the warning.
        For Each linkinfo As ILink.LinkInfo In linkInfos
            Dim von = linkinfo.VonTab
            Dim nach = linkinfo.NachTab
            Dim faulTabellenname = ""
            If Not DataGis.Table(von).Open Then faulTabellenname = von
            If Not DataGis.Table(nach).Open Then faulTabellenname = nach
            ' Instead of data, a read-only one-row table with an INFO column carrying the warning
            ' is returned, so the box still shows something.
            If faulTabellenname <> "" Then
                Dim dt As New DataTable(selTableName)
                dt.Columns.Add("INFO")
                Dim dr As DataRow = dt.NewRow
                dr("INFO") = String.Format(Resources.Resources.WRN_0057, faulTabellenname)
                dt.Rows.Add(dr)
                dt.AcceptChanges()
                dt.DefaultView.AllowEdit = False
                ' The base table is always the end of the chain: the NachTab of the last link
                ' step.
                basetab = linkInfos(linkInfos.Length - 1).NachTab
                linkInfos = Nothing
                Return dt
            End If
        Next
        Dim selsqlname = MainDataTable.TableName
        ' Same rule as for the warning case: the base table is the last NachTab of the chain.
        basetab = linkInfos(linkInfos.Length - 1).NachTab
        Dim maxspliste = ""
        Dim spliste2 As List(Of String) = Nothing
        ' A configured column list is cleaned against the base table. Its sort and group columns
        ' are then passed on when the temporary table is created.
        If spliste.Trim <> "" Then
            spliste2 = DataGis.Table(basetab).GetCleanedColumnList(spliste).Split(";"c).ToList
            maxspliste = DataGis.Table(basetab).GetMaxSortGroupColumns(spliste2).Join(",")
        End If
        If maxspliste.Trim = "" Then
            ' Builds the temporary selection by following the link chain from the main table's
            ' current selection.
            DataGis.CreateTempTable(selsqlname, selTableName, linkInfos)
        Else
            DataGis.CreateTempTable(selsqlname, selTableName, linkInfos, maxspliste)
        End If

        ' Without a configured list, at most the first three columns are shown. One column gives
        ' "1", two give "1,2", and five give "1,2,3".
        If spliste.Trim = "" Then
            Dim linknum = DataGis.Table(basetab).Columns.Count
            spliste = "1"
            If linknum > 1 Then
                spliste &= ",2"
                If linknum > 2 Then
                    spliste &= ",3"
                End If
            End If
            spliste2 = DataGis.Table(basetab).GetCleanedColumnList(spliste).Split(";"c).ToList
        End If
        Dim dt1 As DataTable
        ' Document boxes load all columns and remember the chosen ones separately for
        ' GetDocumentBoxColumns. Other boxes load only the chosen columns.
        If karteiTyp = KarteiTyp.Dokumentenverwaltung Then
            dt1 = DataGis.Table(selTableName).GetDataTable()
            Dim docInfo As New DocumentboxInfo With {.Collist = spliste2.ToArray()}
            DocumentBoxInfoList(selTableName) = docInfo
        Else
            If spliste2 IsNot Nothing Then
                dt1 = DataGis.Table(selTableName).GetDataTable(spliste2)
            Else
                dt1 = DataGis.Table(selTableName).GetDataTable()
            End If

        End If
        Return dt1
    End Function


    Public Sub CreateNewSelection(selTablename As String)
        Dim baseTab As String = Nothing
        ' Requires a name created by CreateControlSelections. The Dictionary indexer throws for
        ' unknown names.
        Dim dr As DataRow = _multiEditorLookUp(selTablename)
        Dim spliste = GetTrimmedRecValueS(dr, ColMeInfo)
        Dim linkId = New GcfBL().GetLinkId(GetTrimmedRecValueS(dr, ColMeBezug), GetTrimmedRecValueS(dr, ColMeZiel), _linktable)
        Dim linkInfos = _linkinfoLookup(linkId)
        Dim typ = GetKarteityp(selTablename)
        ' Rebuilds the GIS temporary table and reloads it, then replaces the old in-memory copy
        ' under the same name.
        Dim dt = CreateMeSelection(selTablename, linkInfos, baseTab, spliste, typ)
        Dim ds = If(typ = KarteiTyp.Dokumentenverwaltung, DocumentBoxDataSet, DialogBoxDataSet)
        If ds.Tables.Contains(selTablename) Then
            ds.Tables.Remove(selTablename)
        End If
        AddDataTable(dt, ds)
    End Sub

    Public Function GetBaseTableName(tempTableName As String) As String
        Return SelectionNameManager.GetBaseTableName(tempTableName)
    End Function

    Public Function GetTempTableName(baseTableName As String) As String
        Return SelectionNameManager.GetTempTableName(baseTableName)
    End Function

    ''' <summary>
    ''' Holds the tables of all non-document boxes, keyed by temporary selection name.
    ''' </summary>
    Private ReadOnly Property DialogBoxDataSet As New DataSet

    Public Function GetDataTableDlgByBaseName(basetableName As String) As DataTable
        Dim temptablename = SelectionNameManager.GetTempTableName(basetableName)
        Return GetDataTableDlgByTempName(temptablename)
    End Function

    Friend Function GetDataTableDlgByTempName(tempTablename As String) As DataTable
        Return DialogBoxDataSet.Tables(tempTablename)
    End Function

    ''' <summary>
    ''' Holds the document-box tables; only this set is checked for changes and saved.
    ''' </summary>
    Private ReadOnly Property DocumentBoxDataSet As New DataSet

    Public Function GetDataTableDocuByBaseName(basetableName As String) As DataTable
        Dim temptablename = SelectionNameManager.GetTempTableName(basetableName)
        Return GetDataTableDocuByTempName(temptablename)
    End Function

    Private Function GetDataTableDocuByTempName(tempTablename As String) As DataTable
        Return DocumentBoxDataSet.Tables(tempTablename)
    End Function

    ''' <summary>
    ''' Counts rows in the GIS temporary table, not in the in-memory copy. Any failure, such as an
    ''' unknown name, gives -1.
    ''' </summary>
    Public Function GetDataTableRowCount(tblName As String) As Integer
        Dim temptablename = SelectionNameManager.GetTempTableName(tblName)
        Try
            Return DataGis.Table(temptablename).Rows.Count
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Reads the card type stored in the multi-editor row registered for the selection.
    ''' </summary>
    Public Function GetKarteityp(selName As String) As KarteiTyp
        Dim dr As DataRow = _multiEditorLookUp(selName)
        Dim typ = GetRecValueI(dr, ColMeKarteityp)
        Return GetKarteityp(typ)
    End Function

    ''' <summary>
    ''' Stored codes 1, 2 and 3 map to the enum; every other value gives Undefined.
    ''' </summary>
    Private Function GetKarteityp(typ As Integer) As KarteiTyp
        Select Case typ
            Case 1
                Return KarteiTyp.Autokartei
            Case 2
                Return KarteiTyp.MultiEditor
            Case 3
                Return KarteiTyp.Dokumentenverwaltung
            Case Else
                Return KarteiTyp.Undefined
        End Select
    End Function

    Public Enum KarteiTyp
        Undefined
        Autokartei
        MultiEditor
        Dokumentenverwaltung
    End Enum

    ''' <summary>
    ''' Selektiert aus dem Gis entsprechende Datensätze, legt einen InMemory-Kontext an, gibt eine KarteiBL zurück
    ''' </summary>
    ''' <param name="index">Index des selektierten Datensatzes</param>
    ''' <param name="selName">Name der selektierten Tabelle</param>
    ''' <param name="typ">Typ der KarteiBL</param>
    ''' <returns>Korrespondierende KarteiBL zur selektierten Tabelle</returns>
    Public Function GetKarteiBL(index As Integer, selName As String, typ As KarteiTyp) As KarteiBL
        ' Copies the row at the given index of the box's selection into its own temporary table
        ' and makes it the selection on the base table, so the sub-card opens on that record.
        Dim tableName = SelectionNameManager.GetBaseTableName(selName)
        DataGis.CreateTempTable(selName, "tmpNewDlgSelection", index)
        DataGis.CreateSelectionFromTable("tmpNewDlgSelection", tableName)

        ' Both names point to the same base table, so later name lookups resolve either one.
        SelectionNameManager.Add("tmpNewDlgSelection", tableName)
        SelectionNameManager.Add(selName, tableName)

        Return GetKarteiBL(tableName, typ)
    End Function

    ''' <summary>
    ''' Startet die entsprechende Karteikarte
    ''' </summary>
    ''' <param name="tableName">Name der selektierten Tabelle</param>
    ''' <param name="typ">Typ der KarteiBL</param>
    ''' <returns>Correspondierende KarteiBL zur selektierten Tabelle</returns>
    ''' <remarks>ACHTUNG:  MultiEditor kann Autokartei starten. Nicht umdrehen!</remarks>
    Private Function GetKarteiBL(tableName As String, typ As KarteiTyp) As KarteiBL
        ' Type MultiEditor opens the base table's own card, which may itself fall back to a
        ' multi-editor card. Type Autokartei builds a multi-editor card. Other types throw.
        Select Case typ
            Case KarteiTyp.MultiEditor
                Return GetAutoKarteiBL(tableName)
            Case KarteiTyp.Autokartei
                Return GetMultiEditorBL(tableName)
            Case Else
                Throw New NotSupportedException(String.Format(Resources.Resources.WRN_0052, typ))
        End Select
    End Function

    ''' <summary>
    ''' Returns Nothing when no valid configuration file exists, after asking the card to show the
    ''' MapBasic card instead.
    ''' </summary>
    Private Function GetAutoKarteiBL(tableName As String) As KarteiBL
        Dim readOnlyFlag = Info.GetUserStatus(tableName) < 3
        Dim configfilename = Info.GetConfigFile(tableName)
        If configfilename Is Nothing OrElse Not Gcf.FileIsConfigFile(configfilename) Then
            KarteiBL.ShowMapBasicAutokartei()
            Return Nothing
        End If
        readOnlyFlag = True
        Dim linkGcf = New Gcf(configfilename)
        ' If the configured application is not running, a generated multi-editor card is used
        ' instead.
        If Not MainGis.GisApplication.RunningApplications.Contains(linkGcf.AppName.ToLower) Then
            ' MultiEditorBox läuft automatisch hier
            Return GetMultiEditorBL(tableName)
        End If

        ' The sub-card runs one dialog level below the current card.
        Dim dlgLevel = KarteiBL.DialogLevel + 1
        Dim linkKarteiBL2 = New KarteiBL(readOnlyFlag)
        Dim initResult = linkKarteiBL2.Init(linkGcf, MainGis, dlgLevel, tableName)
        ' Only a positive init result gives a card. 500 raises a warning for object design, and
        ' other results return Nothing.
        If initResult > 0 Then
            If initResult = 500 Then Throw New WarningException($"Für die Karteikarte der Tabelle {tableName.Highlight} ist die Objektgestaltung aktiviert und kann daher nicht vom MultiEditor aus gestartet werden.")
            linkKarteiBL2.EntryDialogLevel = dlgLevel
            AddHandler linkKarteiBL2.RunMapBasicAutokartei, AddressOf KarteiBL.ShowMapBasicAutokartei
            If linkKarteiBL2.DlgInfo.IsNull Then Throw New WarningException($"Für die Tabelle {tableName.Highlight} ist keine Karteikarte konfiguriert.")
            linkKarteiBL2.DlgInfo.Docking = Contracts.Developer.IGcfDialogInfo.DockingType.Dockable
            Return linkKarteiBL2
        End If
        Return Nothing
    End Function

    Private Function GetMultiEditorBL(tableName As String) As KarteiBL
        Dim selname = SelectionNameManager.GetTempTableName(tableName)
        ' The configuration is generated from the multi-editor row and link chains for this base
        ' table, using the current card's row spacing.
        Dim config = New GcfBL().GetMultiEditorGcf(tableName, _multiEditorLookUp(selname), DataGis, KarteiBL.DlgInfo.ZeilenAbstand, _linkinfoLookup, _linktable)
        Dim linkKarteiBL = New KarteiBL(True)
        linkKarteiBL.Init(config, MainGis, KarteiBL.DialogLevel + 1)
        Return linkKarteiBL
    End Function

    ''' <summary>
    ''' Maps base table to temporary name and then to its gmLink row; unknown names throw.
    ''' </summary>
    Public Function GetLinkRowByBaseTable(baseTable As String) As DataRow
        Dim selname = SelectionNameManager.GetTempTableName(baseTable)
        Return _linkLookup(selname)
    End Function

    Public Function TableIsReadonly(name As String) As Boolean
        Return DataGis.Table(name).ReadOnly
    End Function

    Public Function TableIsOpen(name As String) As Boolean
        Return DataGis.Table(name).Open
    End Function

    ''' <summary>
    ''' Replaces column captions with Alias entries from gmMetaColumn for the given table. Columns
    ''' without an entry keep their caption, and nothing changes if gmMetaColumn is closed.
    ''' </summary>
    Public Sub SetColumnCaptionsWithAlias(ByRef dt As DataTable, realTablename As String)
        If Not DataGis.Table("gmMetaColumn").Open Then Exit Sub
        Dim metaDataTable = DataGis.Table("gmMetaColumn").GetDataTable
        For Each column As DataColumn In dt.Columns
            Dim metaView = metaDataTable.DefaultView
            ' The filter is rebuilt for each column; only the first match is used.
            metaView.RowFilter =
                $"TableName = '{realTablename}' AND" &
                $" ColumnName = '{column.ColumnName}' AND" &
                $" Key = '{ColumnMetaDataKey.[Alias].ToString}'"
            If metaView.Count <= 0 Then Continue For
            column.Caption = metaView(0)("Value").ToString
        Next
    End Sub

    ''' <summary>
    ''' Fügt einen Datensatz in die Tabelle ein
    ''' </summary>
    ''' <param name="tmpTablename">temporärer Tabellen-(Selektions-)name</param>
    Public Sub AddDocumentBoxValue(tmpTablename As String)
        ' Adds a row to the in-memory document-box table only; it reaches the GIS when
        ' SaveInnerDialog runs.
        Dim dt As DataTable = GetDataTableDocuByTempName(tmpTablename)
        Dim dr As DataRow = _multiEditorLookUp(tmpTablename)
        Dim linkId = New GcfBL().GetLinkId(CStr(dr(ColMeBezug)), CStr(dr(ColMeZiel)), _linktable)
        Dim linkInfos = _linkinfoLookup(linkId)
        ' Only a direct link of type 0 is supported, because the key can then be copied in one
        ' step.
        If linkInfos(0).Verbindung <> 0 Then Throw New NotSupportedException(Resources.Resources.ERR_0033)
        Dim vonAttName = linkInfos(0).VonTabKey
        Dim nachAttName = linkInfos(0).NachTabKey
        Dim dr2 As DataRow = dt.NewRow
        ' The new row's target key is taken from the von-key of the first row of the main table.
        dr2(nachAttName) = MainDataTable.Rows(0)(vonAttName)
        dt.Rows.Add(dr2)
    End Sub

    ''' <summary>
    ''' Unlike AddDocumentBoxValue, this writes a new linked row straight into the base table,
    ''' selects it and opens a card for it.
    ''' </summary>
    Public Function GetMultieditorBoxKarteiBL(tmpTablename As String, typ As KarteiTyp) As KarteiBL
        Dim tableName = SelectionNameManager.GetBaseTableName(tmpTablename)
        Dim dr As DataRow = _multiEditorLookUp(tmpTablename)
        If dr Is Nothing Then Return Nothing
        Dim linkId = New GcfBL().GetLinkId(GetTrimmedRecValueS(dr, ColMeBezug),
            GetTrimmedRecValueS(dr, ColMeZiel), _linktable)
        Dim linkInfos = _linkinfoLookup(linkId)
        If linkInfos(0).Verbindung <> 0 Then Throw New NotSupportedException(Resources.Resources.ERR_0033)
        ' Loads the base table's structure so that a row with the link key set can be added and
        ' saved.
        Dim dt = DataGis.Table(tableName).GetDataTable(-1, -1)
        Dim dr2 As DataRow = dt.NewRow
        dr2(linkInfos(0).NachTabKey) = MainDataTable.Rows(0)(linkInfos(0).VonTabKey)
        dt.Rows.Add(dr2)

        DataGis.Table(tableName).SaveDataTable(dt)
        Dim rowcount = CStr(DataGis.Table(tableName).Rows.Count)
        ' The row count is read after the save, so it includes the new row.
        DataGis.CreateTempTable(tableName, "tmpSubDlgSelectionMe", DataGis.KeyColName, rowcount, True)
        DataGis.CreateSelectionFromTable("tmpSubDlgSelectionMe", tableName)

        Return GetKarteiBL(tableName, typ)
    End Function


    ''' <summary>
    ''' Resolves the file of a document entry. The index refers to the table's DefaultView, so a
    ''' sort or filter on that view changes which row is used.
    ''' </summary>
    Public Sub GetDocumentBoxFile(index As Integer, selTabName As String, ByRef fileName As String)
        Dim baseTable = SelectionNameManager.GetBaseTableName(selTabName)
        Dim dv = DocumentBoxDataSet.Tables(selTabName).DefaultView
        ' The base table's column at index 1 is passed to KarteiBL.FileName as the file-name
        ' column.
        Dim colName = DataGis.Table(baseTable).Column(1).Name
        Dim currentRow = dv(index)
        fileName = KarteiBL.FileName(colName, baseTable, currentRow)
    End Sub

    ''' <summary>
    ''' Builds the folder next to the table's file, named after the table; returns "" if that file
    ''' does not exist.
    ''' </summary>
    Friend Function GetDocumentBoxFilePath(tblName As String) As String
        Dim docPath = ""
        Dim filefullname = DataGis.Table(tblName).FilePath
        If File.Exists(filefullname) Then
            Dim fileinfo = New FileInfo(filefullname)
            docPath = Path.Combine(fileinfo.Directory.FullName, tblName)
        End If
        Return docPath
    End Function

    ''' <summary>
    ''' Returns the folder of the base table's file, or "" if the file does not exist.
    ''' </summary>
    Public Function GetTablePath(seltable As String) As String
        Dim baseTable = SelectionNameManager.GetBaseTableName(seltable)
        Dim filefullname = DataGis.Table(baseTable).FilePath
        If File.Exists(filefullname) Then
            Dim fileinfo = New FileInfo(filefullname)
            Return fileinfo.Directory.FullName
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Handler for the card's save event: each changed document-box table is written to its base
    ''' table and marked for refresh. The id argument is not used.
    ''' </summary>
    Friend Sub SaveInnerDialog(id As Long)
        For Each dt As DataTable In DocumentBoxDataSet.Tables
            If Not DataTableHasChanges(dt) Then Continue For
            Dim basetableName = SelectionNameManager.GetBaseTableName(dt.TableName)
            DataGis.Table(basetableName).SaveDataTable(dt)
            KarteiBL.AddModifiedTableToRefresh(basetableName)
        Next
    End Sub

    ''' <summary>
    ''' Uses the column list stored when the document box was built. The Dictionary indexer throws
    ''' for unknown names.
    ''' </summary>
    Public Function GetDocumentBoxColumns(selname As String) As List(Of Config.GcfDialogInfo.Column)
        Dim colList As List(Of Config.GcfDialogInfo.Column) = Nothing
        Dim docInfo As DocumentboxInfo = DocumentBoxInfoList(selname)
        ' An empty list gives Nothing, not an empty list.
        If docInfo.Collist.IsNotEmpty() Then
            colList = docInfo.Collist.Select(Function(col) New Config.GcfDialogInfo.Column With {.Name = col}).ToList()
        End If
        Return colList
    End Function

    ''' <summary>
    ''' Only document-box tables count as changes here.
    ''' </summary>
    Friend Function DataSetHasChanges() As Boolean
        Return DataTools.DataSetHasChanges(DocumentBoxDataSet)
    End Function

    ''' <summary>
    ''' Handler for the card's change query: it can only set the flag to True, so a True set by
    ''' other handlers is kept.
    ''' </summary>
    Friend Sub DataSetHasChanges(ByRef hasChanges As Boolean)
        If DataSetHasChanges() Then
            hasChanges = True
        End If
    End Sub

    Public Function GetSelectionTempTableName(baseTableName As String) As String
        Return SelectionNameManager.GetTempTableName(baseTableName)
    End Function
    ''' <summary>
    ''' Holds the columns chosen for one document box.
    ''' </summary>
    Private Structure DocumentboxInfo
        Public Collist As String()

    End Structure

    Private ReadOnly Property DocumentBoxInfoList As New Dictionary(Of String, DocumentboxInfo)

    ''' <summary>
    ''' Handler that appends every stored link chain to the caller's list.
    ''' </summary>
    Private Sub GetLinkinfos(ByRef arrLinkInfos As List(Of ILink.LinkInfo()))
        For Each arrLinkInfo As ILink.LinkInfo() In _linkinfoLookup.Values
            arrLinkInfos.Add(arrLinkInfo)
        Next
    End Sub

    ''' <summary>
    ''' Closes every temporary table the local manager registered, including the sub-card selection
    ''' tables.
    ''' </summary>
    Public Sub CleanUp()
        For Each selname In SelectionNameManager.GetTempTableNames
            DataGis.Table(selname).Close()
        Next
    End Sub

End Class
