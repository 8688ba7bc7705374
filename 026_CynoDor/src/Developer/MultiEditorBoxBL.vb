' Builds and manages the multi-editor selections for a card: linked records of other tables, each
' held as its own temp selection table. CreateControlSelections reads the link table and the
' cfg_Multieditor configuration. For each outgoing link of the main table it creates a temp table
' and stores its data in one of two DataSets, one for dialog boxes and one for document boxes. The
' selection name is the key into three lookups and into SelectionNameManager. The later getters,
' CreateNewSelection, the KarteiBL factories and the document-box methods depend on those entries,
' so CreateControlSelections must run first. Handlers on the owning KarteiBL's events tie saving,
' change detection and link-info collection to that card.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Shared.Error
Imports CynoDor.Resources.Resources

Namespace Developer

    ''' <summary>
    ''' Holds the selections of one control of the owning card; every selection name has the form
    ''' "&lt;control selection name&gt;_&lt;n&gt;".
    ''' </summary>
    Public Class MultiEditorBoxBL

#Region "Fields"

        ''' <summary>
        ''' Control configuration; its Spaltenwert item limits which target tables are used, and its
        ''' Id is part of every selection name.
        ''' </summary>
        ReadOnly _ctlInfo As GcfControlInfo

        ''' <summary>
        ''' Selection table name to the matching cfg_Multieditor row; GetKarteityp,
        ''' CreateNewSelection and the box methods read Info, Bezug, Ziel and KarteiTyp from it.
        ''' </summary>
        Private ReadOnly _multiEditorLookUp As New Dictionary(Of String, DataRow) ' für die direkte linkinfo... später hier raus
        ''' <summary>
        ''' Selection table name to the link-table row the selection was built from; read by
        ''' GetLinkRowByBaseTable.
        ''' </summary>
        Private ReadOnly _linkLookup As New Dictionary(Of String, DataRow)
        ''' <summary>
        ''' Link ID to the chain of link infos; the last entry's NachTab is the base table of the
        ''' selection.
        ''' </summary>
        Private ReadOnly _linkinfoLookup As New Dictionary(Of Integer, ILink.LinkInfo())

        ''' <summary>
        ''' Link rows of the main table without 1:1 links and GCF links, ordered by Sortsequence;
        ''' GcfBL.GetLinkID searches it by Bezug and Ziel.
        ''' </summary>
        Private _linktable As DataTable

        ''' <summary>
        ''' Column names of the cfg_Multieditor table: Bezug is the source table, Ziel the target,
        ''' Info the column list, KarteiTyp the card type as an integer.
        ''' </summary>
        Private Const ColMeBezug = "Bezug"
        Private Const ColMeZiel = "Ziel"
        Private Const ColMeInfo = "Info"
        Private Const ColMeKarteityp = "KarteiTyp"

        ''' <summary>
        ''' Graphic table of the card, or its data table if there is no graphic table; set in
        ''' CreateControlSelections and used as Tab1 of all links.
        ''' </summary>
        Private _mainTableName As String

#End Region

#Region "ctor"

        ''' <summary>
        ''' Takes the GIS objects of the owning card and subscribes to its save, change and
        ''' link-info events, so these handlers run whenever that card raises them.
        ''' </summary>
        Friend Sub New(karteiBL As KarteiBL, ctlInfo As GcfControlInfo)

            Me.KarteiBL = karteiBL

            ' The read-only auto-properties are set through their backing fields, because they
            ' cannot be assigned after construction.
            _MainGis = Me.KarteiBL.MainGis
            _DataGis = Me.KarteiBL.DataGis
            _MiDataGIS = Me.KarteiBL.MiDataGIS
            _ctlInfo = ctlInfo

            AddHandler Me.KarteiBL.SaveInnerDialog, AddressOf SaveInnerDialog
            AddHandler Me.KarteiBL.DataHasChanged, AddressOf DataSetHasChanges
            AddHandler Me.KarteiBL.GetLinkInfos, AddressOf GetLinkinfos
        End Sub
#End Region

#Region "Properties"
        Private Property LinkBL As Data.Tables.Gcf.Link

        Private Property KarteiBL As KarteiBL

        ''' <summary>
        ''' Base table names of all selections that were built, each listed once.
        ''' </summary>
        Public ReadOnly Property SelectionList As New List(Of String)

        ''' <summary>
        ''' Set at the end of CreateControlSelections, even when the main table has no rows.
        ''' </summary>
        Public Property MultiEditorHasSelected As Boolean

        Private ReadOnly Property MainGis As IGisMain

        Private ReadOnly Property DataGis As Contracts.Gis.IGisData

        Private ReadOnly Property MiDataGIS As Gis.MapInfo.Data

        ''' <summary>
        ''' Local name manager for temp and base table names; the owning KarteiBL keeps a second one
        ''' with the same entries.
        ''' </summary>
        Private ReadOnly Property SelectionNameManager As Gis.SelectionManager = New Gis.SelectionManager

        Private Property MainDataTable As DataTable

        ''' <summary>
        ''' Holds the data of selections whose type is not Dokumentenverwaltung, one DataTable per
        ''' selection name.
        ''' </summary>
        Private ReadOnly Property DialogBoxDataSet As New DataSet

        ''' <summary>
        ''' Holds the document-box selections; SaveInnerDialog and the change checks only look at
        ''' this set.
        ''' </summary>
        Private ReadOnly Property DocumentBoxDataSet As New DataSet

        ''' <summary>
        ''' Column list of each document-box selection, keyed by selection name.
        ''' </summary>
        Private ReadOnly Property DocumentBoxInfoList As New Dictionary(Of String, DocumentboxInfo)

#End Region

#Region "Methods"
        ''' <summary>
        ''' Erstellt die Sammelkarteien
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CreateControlSelections()

            ' Without both configuration tables nothing is built, and the earlier state and
            ' MultiEditorHasSelected stay unchanged.
            If Not DataGis.Table("cfg_Multieditor").Open _
                OrElse Not DataGis.Table("link").Open Then
                Exit Sub
            End If
            ' lookup leeren
            _multiEditorLookUp.Clear()
            ' table leeren
            DialogBoxDataSet.Tables.Clear()
            ' All state is reset, so a second call rebuilds the selections and counters start
            ' again at 1.
            DocumentBoxDataSet.Tables.Clear()
            SelectionList.Clear()
            _linkLookup.Clear()
            _linkinfoLookup.Clear()
            DocumentBoxInfoList.Clear()

            ' With a graphic table the graphic selection of the card is used as the main data,
            ' otherwise the data selection.
            _mainTableName = KarteiBL.DlgInfo.Grafiktabelle
            If _mainTableName = "" Then
                _mainTableName = KarteiBL.DlgInfo.Tabelle
                MainDataTable = DataGis.Table(KarteiBL.GetSelectionNameCurrent).GetDataTable

            Else
                MainDataTable = DataGis.Table(KarteiBL.GetSelectionNameCurrentGrafik).GetDataTable
            End If

            ' An empty main selection creates no multi-editor selections; all lookups stay empty.
            If MainDataTable.Rows.Count > 0 Then
                Dim colSpaltenWert = _ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Spaltenwert)
                Dim where = ""
                If Not String.IsNullOrEmpty(colSpaltenWert) Then
                    ' Each comma-separated target is passed through HandleQuotes; for "A,B" the
                    ' loop builds "," & q(A) & "," & q(B), and Remove(0,1) drops the first comma,
                    ' giving "Ziel in (q(A),q(B)) ".
                    Dim req As String() = colSpaltenWert.Split(","c)
                    colSpaltenWert = ""
                    For Each item In req
                        colSpaltenWert &= "," & MiDataGIS.HandleQuotes(item)
                    Next
                    colSpaltenWert = colSpaltenWert.Remove(0, 1)
                    where = String.Format("{0} in ({1}) ", ColMeZiel, colSpaltenWert)
                End If

                ' The configuration rows are copied into a temp table and read into memory, and
                ' the temp table is closed at once.
                Dim tblMultieditor = MiDataGIS.CreateTempTable("cfg_Multieditor", "tmpME", where)
                Dim dtMe = tblMultieditor.GetDataTable
                tblMultieditor.Close()

                'Beziehungsart 1:1 nehmen
                'mit in den where aufnehmen
                where = String.Format("{0}={1} AND NOT {2}={3} ORDER BY Sortsequence", "Tab1", _DataGis.HandleQuotes(_mainTableName), "Verbindung", MiDataGIS.HandleQuotes(ILink.LinkVerbindung.EinsEins.ToString))

                ' The filter keeps the links that start at the main table and are not 1:1, in
                ' Sortsequence order.
                Dim table = MiDataGIS.CreateTempTable("Link", "tmpLink", where)
                _linktable = table.GetDataTable
                table.Close()

                ' GCF links are removed before the Link wrapper is built, so they are never turned
                ' into selections.
                RemoveGcfLinks(_linktable) 'GCFLinks müssen über die GCFBL abgehandelt werdern!!!
                LinkBL = New Data.Tables.Gcf.Link(_linktable)

                Dim dv As New DataView(dtMe)

                ' Each link is matched against the configuration rows whose Bezug is Tab1 and
                ' whose Ziel is Tab2.
                For Each dr As DataRow In _linktable.Rows
                    Dim von = DataTools.GetTrimmedRecValueS(dr, "Tab1")
                    Dim nach = DataTools.GetTrimmedRecValueS(dr, "Tab2")
                    Dim linkid = DataTools.GetRecValueI(dr, "ID")
                    dv.RowFilter = String.Format("{0} = {1} AND {2} = {3}", ColMeBezug, Tools.HQ(von), ColMeZiel, Tools.HQ(nach))

                    If dv.Count > 0 Then
                        If LinkBL.LinkExists(linkid, _mainTableName) Then
                            ' A local declared without an initializer inside a loop keeps its
                            ' value between iterations in VB, so counter counts every existing
                            ' link: 1, 2, 3 and so on, and the selection names stay unique.
                            Dim counter As Integer
                            counter += 1
                            ' Only a link with exactly one configuration row gets a selection;
                            ' with two or more matches it is skipped, but the counter still goes
                            ' up.
                            If dv.Count = 1 Then
                                Dim linkinfos = LinkBL.GetLinkInfos(linkid, _mainTableName)
                                Dim str = DataTools.GetTrimmedRecValueS(dv(0), ColMeInfo)
                                Dim typ = CShort(DataTools.GetRecValueI(dv(0).Row, ColMeKarteityp))
                                Dim meKarteiTyp = GetKarteityp(typ)
                                Dim selectionTablename = CreateMeSelection(linkinfos, counter, str, dr, linkid, meKarteiTyp)
                                ' An empty name means no DataTable was built, and then nothing is
                                ' registered.
                                If selectionTablename <> "" Then
                                    _multiEditorLookUp.Add(selectionTablename, dv(0).Row)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            MultiEditorHasSelected = True

        End Sub

        ''' <summary>
        ''' entfernt alle Gcf Links aus der DataTable
        ''' </summary>
        ''' <param name="linkdt">Table, die gefiltert werden soll</param>
        Private Sub RemoveGcfLinks(ByRef linkdt As DataTable)
            ' A link is dropped when its target table appears as Tab1 or Tab2 in the GCF link
            ' table.
            Dim gcfdt = KarteiBL.Gcf.LinkBL.LinkDataTable
            Dim gcfDv As New DataView(gcfdt)
            Dim value, f As String

            For Each dr As DataRow In linkdt.Rows
                value = DataTools.GetTrimmedRecValueS(dr, "Tab2")
                f = Tools.HQ(value)
                gcfDv.RowFilter = String.Format("{0}={1} OR {2}={3}", "Tab1", f, "Tab2", f)
                If gcfDv.Count > 0 Then dr.Delete()

            Next
            ' Delete only marks the rows; AcceptChanges removes them from the table.
            linkdt.AcceptChanges()
        End Sub


        ''' <summary>
        ''' legt in _lookup die Sammelkarteityhp anhand der Linkinfos fest
        ''' </summary>
        ''' <param name="linkdatarow">Linkdateninformationen</param>
        ''' <param name="counter">Index der Selection</param>
        ''' <param name="spliste">Spaltenliste die angezeigt werden soll anhand der Dialoginformatioen der Sammelkartei</param>
        ''' <param name="selTyp">Tagesinformation zur auszuwertenden Karteitabelle</param>
        ''' <remarks></remarks>
        Private Function CreateMeSelection(linkInfos As ILink.LinkInfo(), counter As Integer, spliste As String, linkDatarow As DataRow, linkid As Integer, selTyp As KarteiTyp) As String


            ' Builds the selection name from the control's selection name, for example "<name>_2"
            ' for counter 2.
            Dim selTableName = String.Concat(KarteiBL.GetSelectionNameControl(_ctlInfo.Id), "_", CStr(counter))
            Dim basetab As String = Nothing

            ' The inner overload may set linkInfos to Nothing when a table is closed; then the
            ' selection is still registered, but no link infos are stored for it.
            Dim dt = CreateMeSelection(selTableName, linkInfos, basetab, spliste, selTyp)
            If dt Is Nothing Then Return ""

            ' Registered in both name managers, so the owning card can resolve the temp name as
            ' well.
            SelectionNameManager.Add(selTableName, basetab)
            KarteiBL.SelectionNameManager.Add(selTableName, basetab)

            ' Datatables hinzufügen
            Dim dtList As DataSet
            ' Document-management selections go into DocumentBoxDataSet, all other types into
            ' DialogBoxDataSet.
            If selTyp = KarteiTyp.Dokumentenverwaltung Then
                dtList = DocumentBoxDataSet
            Else
                dtList = DialogBoxDataSet
            End If

            Tools.AddDataTable(dt, dtList)

            ' The lookups are only filled when the base table is known to the name manager;
            ' existing keys are kept, not overwritten.
            If SelectionNameManager.ContainsBaseTable(basetab) Then
                If Not SelectionList.Contains(basetab) Then SelectionList.Add(basetab)
                If linkDatarow IsNot Nothing Then If Not _linkLookup.ContainsKey(selTableName) Then _linkLookup.Add(selTableName, linkDatarow)
                If Not _linkinfoLookup.ContainsKey(linkid) AndAlso linkInfos IsNot Nothing Then _linkinfoLookup.Add(linkid, linkInfos)
            End If

            Return selTableName

        End Function


        ''' <summary>
        ''' erstellt DatenTabelle anghand der LinkInfo
        ''' </summary>
        ''' <param name="selTableName">Name TempTable</param>
        ''' <param name="linkInfos">Linktabelle</param>
        ''' <param name="basetab">Name der Basistabelle</param>
        ''' <param name="spliste">Spaltenliste die angezeigt werden soll anhand der Dialoginformatioen der Sammelkartei</param>
        ''' <returns>DataTable</returns>
        ''' <remarks></remarks>
        Private Function CreateMeSelection(selTableName As String, ByRef linkInfos As ILink.LinkInfo(), ByRef basetab As String, spliste As String, selTyp As KarteiTyp) As DataTable

            ' Sind alle Tabellen offen
            For Each li In linkInfos
                ' If both tables are closed, the check on tbl2 runs last, so tbl2 is named in the
                ' warning.
                Dim tbl1 As String = li.VonTab, tbl2 As String = li.NachTab
                Dim str As String = ""
                If Not DataGis.Table(tbl1).Open Then str = tbl1
                If Not DataGis.Table(tbl2).Open Then str = tbl2
                If str <> "" Then
                    ' eine Tabelle nicht geöffnet eine Warnung ausgeben
                    Dim dt1 As New DataTable(selTableName)
                    dt1.Columns.Add("INFO")
                    Dim dr1 As DataRow = dt1.NewRow
                    dr1("INFO") = String.Format(WRN_0057, str)
                    dt1.Rows.Add(dr1)
                    dt1.AcceptChanges()
                    dt1.DefaultView.AllowEdit = False
                    ' The base table is still set, so the warning table is registered under the
                    ' right base name.
                    basetab = linkInfos(linkInfos.Length - 1).NachTab
                    ' Because linkInfos is ByRef, this also clears the caller's variable, so the
                    ' caller stores no link infos for this link.
                    linkInfos = Nothing
                    Return dt1
                End If
            Next

            Dim mqTab As String = MainDataTable.TableName
            ' The last link in the chain decides the table whose records are shown.
            basetab = linkInfos(linkInfos.Length - 1).NachTab
            Dim maxsgColumns As String = ""

            Dim collist As List(Of String) = Nothing
            If spliste.Trim <> "" Then
                ' The column list is cleaned against the base table and split on ";"; the max
                ' sort-group columns for it are joined with "," and passed to the temp-table
                ' query.
                collist = DataGis.Table(basetab).GetCleanedColumnList(spliste).Split(";"c).ToList

                ' Felder aus der maxsglist ermitteln ???
                ' werden automatisch per max in den verbund aufgenommen???
                maxsgColumns = DataGis.Table(basetab).GetMaxSortGroupColumns(collist).Join(",")
            End If

            If maxsgColumns.Trim = "" Then
                ' The temp table is built from the main selection along the link chain.
                DataGis.CreateTempTable(mqTab, selTableName, linkInfos)
            Else
                DataGis.CreateTempTable(mqTab, selTableName, linkInfos, maxsgColumns)
            End If

            ' Without a column list, the first three columns are shown; a base table with two
            ' columns gives "1,2", one with five gives "1,2,3".
            If spliste.Trim = "" Then
                Dim iColCount As Integer = DataGis.Table(basetab).Columns.Count
                Dim columns As String = "1"
                If iColCount > 1 Then
                    columns &= ",2"

                    If iColCount > 2 Then
                        columns &= ",3"
                    End If
                End If
                collist = DataGis.Table(basetab).GetCleanedColumnList(columns).Split(";"c).ToList
            End If

            Dim dt As DataTable

            Select Case selTyp
                ' Document boxes read all columns, and their column list is kept in
                ' DocumentBoxInfoList for GetDocumentBoxColumns.
                Case KarteiTyp.Dokumentenverwaltung
                    dt = DataGis.Table(selTableName).GetDataTable
                    Dim dokuinfo As New DocumentboxInfo With {.Collist = collist.ToArray}
                    DocumentBoxInfoList(selTableName) = dokuinfo
                Case Else
                    ' Lese die selektierten Datensätze
                    If collist IsNot Nothing Then
                        ' Other types read only the listed columns.
                        dt = DataGis.Table(selTableName).GetDataTable(collist)
                    Else
                        dt = DataGis.Table(selTableName).GetDataTable
                    End If
            End Select

            Return dt
        End Function

        ''' <summary>
        ''' Erstellt die Sammelkartei mit Hilfe von cfg_Multieditor und fügt Sie hinzu
        ''' </summary>
        ''' <param name="selTablename"></param>
        ''' <remarks></remarks>
        Public Sub CreateNewSelection(selTablename As String)

            Dim basetab As String = Nothing
            ' Needs a selection already made by CreateControlSelections; an unknown name throws
            ' from the dictionary indexer.
            Dim dr = _multiEditorLookUp(selTablename)

            Dim spliste = DataTools.GetTrimmedRecValueS(dr, ColMeInfo)
            ' The link ID is found again from Bezug and Ziel in _linktable, and the stored link
            ' infos for it are reused.
            Dim linkid = (New GcfBL).GetLinkID(DataTools.GetTrimmedRecValueS(dr, ColMeBezug), DataTools.GetTrimmedRecValueS(dr, ColMeZiel), _linktable)
            Dim linkinfos = _linkinfoLookup(linkid)
            Dim selKarteiTyp = GetKarteityp(selTablename)
            Dim dt = CreateMeSelection(selTablename, linkinfos, basetab, spliste, selKarteiTyp)
            Dim dlgSet As DataSet
            If selKarteiTyp = KarteiTyp.Dokumentenverwaltung Then
                dlgSet = DocumentBoxDataSet
            Else
                dlgSet = DialogBoxDataSet
            End If

            ' The old table of the same name is removed first, so the set holds only the rebuilt
            ' one.
            If dlgSet.Tables.Contains(selTablename) Then
                dlgSet.Tables.Remove(selTablename)
            End If

            Tools.AddDataTable(dt, dlgSet)

        End Sub


        ''' <summary>
        ''' liefert von der tempName den BasisNamen
        ''' </summary>
        ''' <param name="tempTableName">temp </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetBaseTableName(tempTableName As String) As String
            Return SelectionNameManager.GetBaseTableName(tempTableName)

        End Function

        ''' <summary>
        ''' liefert den TemTableNamen anhand des Basetabelennamens 
        ''' </summary>
        ''' <param name="baseTableName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetTempTableName(baseTableName As String) As String
            Return SelectionNameManager.GetTempTableName(baseTableName)

        End Function

        ''' <summary>
        ''' Liefert die Datatable der Sammelkartei
        ''' </summary>
        ''' <param name="basetableName">Name der Basetable</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDataTableDlgByBaseName(basetableName As String) As DataTable
            ' Base name to temp name, then the table from DialogBoxDataSet; a name that is not in
            ' the set gives Nothing.
            Dim tmpTableName = SelectionNameManager.GetTempTableName(basetableName)
            Return GetDataTableDlgByTempName(tmpTableName)

        End Function

        Friend Function GetDataTableDlgByTempName(tempTablename As String) As DataTable
            Return DialogBoxDataSet.Tables(tempTablename)
        End Function

        Public Function GetDataTableDocuByBaseName(basetableName As String) As DataTable
            Dim tmpTableName = SelectionNameManager.GetTempTableName(basetableName)
            Return GetDataTableDocuByTempName(tmpTableName)

        End Function

        Private Function GetDataTableDocuByTempName(tempTablename As String) As DataTable
            Return DocumentBoxDataSet.Tables(tempTablename)

        End Function

        ''' <summary>
        ''' Counts the rows of the temp table of a base table; any error, such as a table that
        ''' cannot be found, gives -1.
        ''' </summary>
        Public Function GetDataTableRowCount(tblName As String) As Integer
            Dim selName As String = SelectionNameManager.GetTempTableName(tblName)

            Try
                Return DataGis.Table(selName).Rows.Count
            Catch
                Return -1
            End Try
        End Function


        ''' <summary>
        ''' Reads the card type from the configuration row of the selection; the name must be in
        ''' _multiEditorLookUp.
        ''' </summary>
        Public Function GetKarteityp(selName As String) As KarteiTyp
            Dim linkRow As DataRow = _multiEditorLookUp(selName)
            Dim typ = DataTools.GetRecValueI(linkRow, ColMeKarteityp)
            Return GetKarteityp(typ)
        End Function

        ''' <summary>
        ''' Turns the stored integer into the enum; values outside the known members, for example 5,
        ''' give Undefined.
        ''' </summary>
        Private Function GetKarteityp(typ As Integer) As KarteiTyp
            Select Case typ
                Case KarteiTyp.Autokartei
                    Return KarteiTyp.Autokartei
                Case KarteiTyp.MultiEditor
                    Return KarteiTyp.MultiEditor
                Case KarteiTyp.Dokumentenverwaltung 'Dokusammelkartei
                    Return KarteiTyp.Dokumentenverwaltung
                Case Else
                    Return KarteiTyp.Undefined

            End Select

        End Function

        ''' <summary>
        ''' Karteikarte der Selektion index erzeugen
        ''' </summary>
        ''' <param name="index">Index des gewwünschten Eintrages</param>
        ''' <param name="selName">Name der TempTabelle</param>
        ''' <param name="typ">KarteiTyp</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetKarteiBL(index As Integer, selName As String, typ As KarteiTyp) As KarteiBL
            ' Copies the record at index of the selection into tmpNewDlgSelection and makes it the
            ' current selection on the base table before the card is built.
            Dim basetable As String = SelectionNameManager.GetBaseTableName(selName)
            DataGis.CreateTempTable(selName, "tmpNewDlgSelection", index)
            DataGis.CreateSelectionFromTable("tmpNewDlgSelection", basetable)

            ' Both names are registered, so tmpNewDlgSelection also resolves to the base table.
            SelectionNameManager.Add("tmpNewDlgSelection", basetable)
            SelectionNameManager.Add(selName, basetable)
            Return GetKarteiBL(basetable, typ)
        End Function

        ''' <summary>
        ''' Liefert die fertig initialisierte KarteiBL anhand des Karteityps
        ''' </summary>
        ''' <param name="tableName">Tabellenname</param>
        ''' <param name="typ">KarteiTyp</param>
        ''' <returns>KarteiBL</returns>
        ''' <remarks></remarks>
        Private Function GetKarteiBL(tableName As String, typ As KarteiTyp) As KarteiBL
            ' KarteiTyp.MultiEditor goes to GetAutoKarteiBL, Autokartei to GetMultiEditorBL; any
            ' other type throws NotSupportedException.
            Select Case typ
                Case KarteiTyp.MultiEditor
                    Return GetAutoKarteiBL(tableName)
                Case KarteiTyp.Autokartei
                    Return GetMultiEditorBL(tableName)
                Case Else
                    Throw New NotSupportedException(String.Format(WRN_0052, typ))
            End Select
        End Function

        Private Function GetAutoKarteiBL(tableName As String) As KarteiBL
            Dim withDlgInfo As Boolean
            ' Looks up the .gcf configuration of the table; without one, the MapBasic card is
            ' shown and no KarteiBL is returned.
            Dim gcfpath = ApplicationInfoDev.GetInfoDev.GetGcfPath(tableName, withDlgInfo)

            If gcfpath Is Nothing OrElse Not gcfpath.EndsWithIC(".gcf") Then
                KarteiBL.ShowMapBasicAutokartei()
                Return Nothing
            End If

            ' The flag is set to True after the lookup, whatever GetGcfPath wrote into it.
            withDlgInfo = True
            Dim karteiGcf As New Gcf(gcfpath)
            ' If the application of the gcf is not running, a generated multi-editor card is used
            ' instead.
            If Not MainGis.GisApplication.RunningApplications.Contains(karteiGcf.AppName.ToLower) Then
                Return GetMultiEditorBL(tableName)
            End If

            ' The new card opens one dialog level above the card that owns this control.
            Dim level = KarteiBL.DialogLevel + 1
            Dim kaBL As New KarteiBL(withDlgInfo)
            Dim organisationStatus = kaBL.Init(karteiGcf, MainGis, level, tableName)
            ' A status of 0 or less gives Nothing; 500 means object design is active for the card,
            ' and it throws a warning.
            If organisationStatus > 0 Then
                If organisationStatus = 500 Then
                    Throw New WarningException($"Für die Karteikarte der Tabelle {tableName.Highlight} ist die Objektgestaltung aktiviert und kann daher nicht vom MultiEditor aus gestartet werden.")
                End If

                kaBL.EntryDialogLevel = level

                AddHandler kaBL.RunMapBasicAutokartei, AddressOf KarteiBL.ShowMapBasicAutokartei

                ' A gcf without a dialog configuration is reported as a warning, not as an empty
                ' card.
                If kaBL.DlgInfo.IsNull Then
                    Throw New WarningException($"Für die Tabelle {tableName.Highlight} ist keine Karteikarte konfiguriert.")
                End If

                ' The card opens as a free window, without docking.
                kaBL.DlgInfo.Docking = IGcfDialogInfo.DockingType.None

                Return kaBL
            Else
                Return Nothing
            End If


        End Function

        Private Function GetMultiEditorBL(tableName As String) As KarteiBL
            Dim selTableName = SelectionNameManager.GetTempTableName(tableName)
            ' The card configuration is built from the configuration row, the line spacing of the
            ' owning card and the stored link data.
            Dim meGcf = (New GcfBL).GetMultiEditorGcf(tableName, _multiEditorLookUp(selTableName), DataGis, KarteiBL.DlgInfo.ZeilenAbstand, _linkinfoLookup, _linktable)

            Dim kaBL As New KarteiBL(True)
            kaBL.Init(meGcf, MainGis, KarteiBL.DialogLevel + 1)
            Return kaBL
        End Function

        Public Function GetLinkRowByBaseTable(baseTable As String) As DataRow
            Dim tmpTableName = SelectionNameManager.GetTempTableName(baseTable)
            ' Throws if the base table has no selection with a stored link row.
            Return _linkLookup(tmpTableName)
        End Function

        Public Function TableIsReadonly(name As String) As Boolean
            Return DataGis.Table(name).ReadOnly

        End Function

        Public Function TableIsOpen(name As String) As Boolean
            Return DataGis.Table(name).Open

        End Function

        ''' <summary>
        ''' Sets the caption of each column to its Alias from MetaColumn, if there is one; other
        ''' columns keep their caption, and nothing changes when MetaColumn is closed.
        ''' </summary>
        Public Sub SetColumnCaptionsWithAlias(ByRef dt As DataTable, realTablename As String)
            If Not DataGis.Table("MetaColumn").Open Then Exit Sub
            Dim MetaColumnDateien = DataGis.Table("MetaColumn").GetDataTable
            For Each col As DataColumn In dt.Columns
                Dim dv As DataView = MetaColumnDateien.DefaultView
                dv.RowFilter = String.Format("Table = '{0}' AND Column = '{1}' AND Key = '{2}'", realTablename, col.ColumnName, "Alias")
                If dv.Count > 0 Then
                    col.Caption = dv(0)("Value").ToString
                End If
            Next

        End Sub


        Public Sub AddDocumentBoxValue(tmpTablename As String)

            Dim dt = GetDataTableDocuByTempName(tmpTablename)
            Dim linkRow As DataRow = _multiEditorLookUp(tmpTablename)
            ' Only a 1:N first link is supported; any other link type throws
            ' NotSupportedException.
            Dim linkid = (New GcfBL).GetLinkID(CStr(linkRow(ColMeBezug)), CStr(linkRow(ColMeZiel)), _linktable)
            Dim arrLinkinfos = _linkinfoLookup(linkid)
            If CInt(arrLinkinfos(0).Verbindung) <> ILink.LinkVerbindung.EinsN Then

                Throw New NotSupportedException(ERR_0033)
            End If
            Dim vonkey = arrLinkinfos(0).VonTabKey
            Dim nachkey = arrLinkinfos(0).NachTabKey

            Dim dr As DataRow
            dr = dt.NewRow

            ' The new row gets the key of the first main record in its foreign-key column; it
            ' stays an added row until SaveInnerDialog writes it to the base table.
            dr(nachkey) = MainDataTable.Rows(0)(vonkey)
            dt.Rows.Add(dr)
        End Sub

        Public Function GetMultieditorBoxKarteiBL(tmpTablename As String, typ As KarteiTyp) As KarteiBL
            'Selection anhanden der Settings erzeugen
            'Return KarteiBL mit Configration anhand der SelectionID

            Dim tbl = SelectionNameManager.GetBaseTableName(tmpTablename)

            ' A name that is not in the lookup throws from the indexer.
            Dim dr As DataRow = _multiEditorLookUp(tmpTablename)
            If dr Is Nothing Then Return Nothing

            Dim linkid = (New GcfBL).GetLinkID(DataTools.GetTrimmedRecValueS(dr, ColMeBezug), DataTools.GetTrimmedRecValueS(dr, ColMeZiel), _linktable)
            Dim arrLinkinfos = _linkinfoLookup(linkid)
            If CInt(arrLinkinfos(0).Verbindung) <> ILink.LinkVerbindung.EinsN Then
                Throw New NotSupportedException(ERR_0033)
            End If
            Dim vonkey = arrLinkinfos(0).VonTabKey
            Dim nachkey = arrLinkinfos(0).NachTabKey

            Dim dt As DataTable
            ' The new record gets the key of the first main record and is saved at once to the
            ' base table.
            dt = DataGis.Table(tbl).GetDataTable(-1, -1)

            Dim dr1 As DataRow
            dr1 = dt.NewRow

            dr1(nachkey) = MainDataTable.Rows(0)(vonkey)
            dt.Rows.Add(dr1)
            DataGis.Table(tbl).SaveDataTable(dt)

            ' After saving, the record whose key column equals the row count of the table is
            ' selected and opened as a sub-dialog card.
            Dim selection = CStr(DataGis.Table(tbl).Rows.Count)

            DataGis.CreateTempTable(tbl, "tmpSubDlgSelection", DataGis.KeyColName, selection, True)
            DataGis.CreateSelectionFromTable("tmpSubDlgSelection", tbl)

            Return GetKarteiBL(tbl, typ)

        End Function

        ''' <summary>
        ''' Ermittelt anhand des index und des selName den Namen und den Pfad
        ''' </summary>
        ''' <param name="index"></param>
        ''' <param name="selTabName"></param>
        ''' <param name="fileName">WIRD UPDATED</param>
        ''' <remarks></remarks>
        Public Sub GetDocumentBoxFile(index As Integer, selTabName As String, ByRef fileName As String)


            ' Suche DokumentenverwaltungsFeld 
            ' ist immer nur ein Feld 
            Dim baseTableName = SelectionNameManager.GetBaseTableName(selTabName)
            ' Uses the index in the DefaultView, so the current sort and filter of the view decide
            ' which record is used.
            Dim documentDocumentViews = DocumentBoxDataSet.Tables(selTabName).DefaultView
            ' The file name is taken from the second column of the base table (index 1).
            Dim columnName = DataGis.Table(baseTableName).Column(1).Name
            Dim documentRowView = documentDocumentViews(index)
            ' Namen und Pfad aufbauen
            fileName = KarteiBL.FileName(columnName, baseTableName, documentRowView)
        End Sub

        ''' <summary>
        ''' Gives the folder next to the table file, named after the table; if the table file does
        ''' not exist, the result is "" and no folder is made.
        ''' </summary>
        Friend Function GetDocumentBoxFilePath(tblName As String) As String

            Dim docPath = ""
            Dim filefullname = DataGis.Table(tblName).FilePath

            If IO.File.Exists(filefullname) Then
                Dim krpFI As New IO.FileInfo(filefullname)
                docPath = IO.Path.Combine(krpFI.Directory.FullName, tblName)
            Else
                ' hier kein Ordner anlegen, nur wenn ein KarteiBL geöffnet wird der Ordner angelegt wird
            End If

            Return docPath

        End Function


        ''' <summary>
        ''' Gives the folder of the base table file of a selection, or "" if that file does not
        ''' exist.
        ''' </summary>
        Public Function GetTablePath(seltable As String) As String

            Dim base = SelectionNameManager.GetBaseTableName(seltable)
            Dim filefullname = DataGis.Table(base).FilePath
            If IO.File.Exists(filefullname) Then

                Dim krpFI As New IO.FileInfo(filefullname)
                Return krpFI.Directory.FullName
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Speuichert den Innendialog
        ''' </summary>
        ''' <param name="id">Id des Datensatzes</param>
        ''' <remarks></remarks>
        Friend Sub SaveInnerDialog(id As Long)

            ' hier muss was besonderes gemacht werden
            For Each dt As DataTable In DocumentBoxDataSet.Tables
                ' wer hat geändert?
                If DataTools.DataTableHasChanges(dt) Then

                    ' die auszulösende BeforeSave oder AfterSave ist für die andere Karteikarte!!!!

                    Dim baseTableName = SelectionNameManager.GetBaseTableName(dt.TableName)

                    ' hier muss es normal Gespeichert werden!!!!!
                    DataGis.Table(baseTableName).SaveDataTable(dt)
                    ' wegen der Aktion Kartei sollte nachgesehen werden ob eine neue Zeile eventuell gespeichert wurde
                    KarteiBL.AddModifiedTableToRefresh(baseTableName)

                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns Nothing when the stored column list is empty; the name must have been stored by
        ''' CreateMeSelection.
        ''' </summary>
        Public Function GetDocumentBoxColumns(selname As String) As List(Of GcfDialogInfo.Column)
            Dim dlgcol As List(Of GcfDialogInfo.Column) = Nothing

            Dim docuInfo = DocumentBoxInfoList(selname)
            If docuInfo.Collist.IsNotEmpty Then
                dlgcol = docuInfo.Collist.Select(Function(col) New GcfDialogInfo.Column With {.Name = col}).ToList
            End If

            Return dlgcol

        End Function

        Friend Function DataSetHasChanges() As Boolean
            Return DataTools.DataSetHasChanges(DocumentBoxDataSet)
        End Function

        ''' <summary>
        ''' Handler for DataHasChanged: it only sets the flag to True and never resets it, so the
        ''' result of other handlers is kept.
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
        ''' Handler for GetLinkInfos: appends every stored link chain to the caller's list.
        ''' </summary>
        Private Sub GetLinkinfos(ByRef arrLinkInfos As List(Of ILink.LinkInfo()))

            For Each arrLinkInfo In _linkinfoLookup.Values
                arrLinkInfos.Add(arrLinkInfo)
            Next
        End Sub

        ''' <summary>
        ''' Closes every temp table known to the local name manager.
        ''' </summary>
        Public Sub CleanUp()
            For Each selName In SelectionNameManager.GetTempTableNames
                DataGis.Table(selName).Close()
            Next
        End Sub


#End Region

#Region "Enumerations"

        ''' <summary>
        ''' The stored integer values are 0 to 3 in this order; GetKarteityp(Integer) relies on
        ''' them.
        ''' </summary>
        Public Enum KarteiTyp
            Undefined
            Autokartei
            MultiEditor
            Dokumentenverwaltung
        End Enum

#End Region

#Region "Subclasses"

        ''' <summary>
        ''' Column list that a document-box selection shows.
        ''' </summary>
        Private Structure DocumentboxInfo
            Public Collist() As String
        End Structure

#End Region
    End Class

End Namespace
