' Builds the temporary selection tables behind a dialog's record browser and its print output, and
' turns them into DataSets. CreateBrowseTables copies the current or whole selection of the
' dialog's main table into a "_Wahl" temp table. It then follows forward links depth-first,
' creating one uniquely named temp table per linked table and collecting BrowseTable entries that
' GetBrowseTables later loads. PrintSubDataSet takes one source row, lets PrintCreateTempTable
' derive linked temp tables for it, and turns each non-empty one into a printable DataTable with
' captions, link label text and Ja/Nein values. Link lists come from Gcf.LinkBL and from handlers
' of the GetLinkInfos event.
Option Strict On
Option Explicit On

Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis

Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Gis
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Project.Management.Shared.Generic
Imports Contracts = CynoDor.Contracts
Imports DataModels = CynoDor.Data.Database.EntityFrameworks.Models
Imports CynoDor.Contracts.Project.ManagementData.Config


Partial Public Class KarteiBL
       Implements Contracts.Developer.IKarteiBl

       ''' <summary>
       ''' Pairs a temp selection name with the table it was built from. BaseName is set only when
       ''' the constructor derives the name itself, so it stays Nothing whenever an explicit
       ''' selection name is passed in.
       ''' </summary>
       Public Class BrowseTable
		''' <summary>
		''' Suffix of every derived selection name; PrintCreateTempTable swaps it for "_Wakt" when
		''' it narrows a selection to a single row.
		''' </summary>
		Public Const Wahl As String = "_Wahl"
		Public Const Wakt As String = "_Wakt"

           Public ReadOnly BaseName As String
		Public SelName As String
		''' <summary>
		''' Set by CreateBrowseTables for tables listed under the Dateiablagepfad meta relation;
		''' GetBrowseTables skips such entries unless hidden tables are requested.
		''' </summary>
		Public Hide As Boolean

		''' <summary>
		''' A non-empty baseSelname is used verbatim. Otherwise the name is derived from the table
		''' name: umlauts and ß are transliterated, the result is cut to 20 characters, and "_Wahl"
		''' is appended. For example, "Straßenbeleuchtungsanlagen" becomes
		''' "Strassenbeleuchtungsanlagen" (27 characters), which is cut to "Strassenbeleuchtungs"
		''' and gives "Strassenbeleuchtungs_Wahl".
		''' </summary>
		Friend Sub New(baseSelname As String, baseTableName As String)

               If StringExtensions.IsNotEmpty(baseSelname) Then
                   SelName = baseSelname
               Else
                   BaseName = baseTableName

                   baseTableName = baseTableName.Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue").Replace("ß", "ss")

                   If baseTableName.Length > 20 Then
                       SelName = baseTableName.Substring(0, 20) & Wahl
                   Else
                       SelName = baseTableName & Wahl
                   End If
               End If
		End Sub

		Public Overrides Function ToString() As String
			Return SelName
		End Function
	End Class

       ''' <summary>
       ''' Fills ds with one PrintInfo per linked temp table that holds rows for the given source
       ''' row. hideTables is replaced by the tables that have the Dateiablagepfad meta relation, so
       ''' the caller learns which tables to keep out of view. Entries are added in the sorted order
       ''' of their temp table names, not in link order.
       ''' </summary>
       Public Sub PrintSubDataSet(sourceSelname As String, row As DataRow, ByRef ds As List(Of PrintInfo), rowIndex As Integer, ByRef hideTables As List(Of String))
           hideTables = Gcf.GetMetaRelationenTablesByKeyValue(GcfMetaRelationenInfo.Keys.Dateiablagepfad, True)
           Dim selNman As New SelectionManager
           PrintCreateTempTable(sourceSelname, row, selNman, rowIndex)

           ' The SelectionManager was filled only by PrintCreateTempTable, so this list holds only
           ' the destination tables created for this row.
           Dim tmpList = selNman.GetTempTableNames
           tmpList.Sort()
           For Each s In tmpList
               Dim dt = DataGis.Table(s).GetDataTable

               If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                   ' Renaming to the base table name lets GetDialogInfo below find the dialog
                   ' configured for that table.
                   dt.TableName = selNman.GetBaseTableName(s)

                   RemoveNonPrintableColumnsFromDataTable(dt)

                   Dim dlgI = Gcf.GetDialogInfo(dt.TableName)
                   If dlgI IsNot Nothing Then
                       'Checkboxen anstelle von True und False- nz-yes,ja)
                       PrintChangeColCaption(dlgI, dt)
                       PrintCheckValues(dlgI, dt)
                   End If

                   Dim p As New PrintInfo
                   p.SourceSelName = s
                   p.DataTbl = dt

                   ds.Add(p)
               End If
           Next
       End Sub

       ''' <summary>
       ''' Loads the controls for the dialog id, passing 0L as the second argument, and applies
       ''' their texts as column captions.
       ''' </summary>
       Private Sub PrintChangeColCaption(pDlgInfo As IGcfDialogInfo, dt As DataTable)
           Dim ctrlInfos = Gcf.GetControlInfos(pDlgInfo.Id, 0L)
           PrintChangeColCaption(ctrlInfos, dt)
       End Sub

       ''' <summary>
       ''' Each non-label control supplies a caption from Text1, or from Text2 when Text1 is empty.
       ''' The target column is the control's DbSpalte; controls without one map to a computed
       ''' column named "tmpFktValue" plus the control id. Controls whose caption would be empty,
       ''' and columns not in the table, are skipped, because the name indexer returns Nothing for a
       ''' missing column.
       ''' </summary>
       Private Sub PrintChangeColCaption(ctrlInfos As IEnumerable(Of IGcfControlInfo), dt As DataTable)
           If ctrlInfos IsNot Nothing Then
               For Each ci As GcfControlInfo In ctrlInfos
                   If ci.Typ = "Label" Then Continue For

                   Dim sb As String = ci.Text1
                   If sb = "" Then
                       sb = ci.Text2
                   End If
                   Dim sd As String = ci.DbSpalte
                   If sd = "" Then sd = "tmpFktValue" & ci.Id

                   If sb <> "" Then
                       Dim co As DataColumn = dt.Columns(sd)
                       If co IsNot Nothing Then
                           If co.Caption <> sb Then
                               co.Caption = sb & "_"
                               co.Caption = sb
                           End If
                       End If
                   End If
               Next
           End If
       End Sub

       ''' <summary>
       ''' Makes stored values readable for printing. LinkBox key values are replaced by the text of
       ''' their LinkLabel controls from the linked table, and under a German UI culture Boolean
       ''' columns get Ja/Nein text columns. value is shared by both parts and reassigned before
       ''' every use.
       ''' </summary>
       Private Sub PrintCheckValues(pDlgInfo As IGcfDialogInfo, dt As DataTable)
           Dim value = ""
           Dim dtLink As DataTable

           '*****************************
           'Für LinkBoxen Wert auslesen
           '*****************************
           Dim lbI = Gcf.GetControlInfosByTyp(pDlgInfo.Id, "LinkBox")
           If lbI IsNot Nothing Then
               ' Caches linked lookup tables by target table name, so each target is loaded from
               ' the GIS once per call and reused for every row and control.
               Dim dSet As New DataSet
               For Each ci As IGcfControlInfo In lbI

                   For Each dr As DataRow In dt.Rows
                       Dim linkI = ci.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Verknüpfungsnummer)
                       Dim lnkArr = Gcf.LinkBL.GetLinkInfos(CInt(linkI), pDlgInfo.Tabelle)

                       If lnkArr IsNot Nothing Then
                           If dSet.Tables(lnkArr(0).NachTab) IsNot Nothing Then
                               dtLink = dSet.Tables(lnkArr(0).NachTab)
                           Else
                               ' The temp name is the target table prefixed with "TmpPrint" and
                               ' limited to 30 characters.
                               Dim n = "TmpPrint" & lnkArr(0).NachTab
                               If Not String.IsNullOrEmpty(n) Then

                                   If n.Length > 30 Then
                                       n = n.Substring(0, 30)
                                   End If
                               End If

                               Try
                                   DataGis.CreateTempTable(lnkArr(0).NachTab, n, "")
                                   dtLink = DataGis.Table(n).GetDataTable
                                   ' The copy is renamed to the target table so that the dSet
                                   ' lookup above finds it again on later rows.
                                   dtLink.TableName = lnkArr(0).NachTab
                               Finally
                                   DataGis.Table(n).Close()
                               End Try

                               tools.AddDataTable(dtLink, dSet)
                           End If

                           Dim lDv As New DataView(dtLink)
                           ' The filter puts the trimmed field value unquoted after the key
                           ' column, e.g. "NachTabKey=42", so it matches the key as a number.
                           ' Empty fields leave the row's value unchanged.
                           Dim fldValue = DataTools.GetTrimmedRecValueS(dr, ci.DbSpalte)
                           If fldValue.IsNotEmpty Then
                               Dim fil As String = lnkArr(0).NachTabKey & "=" & fldValue
                               lDv.RowFilter = fil

                               If lDv.Count > 0 Then
                                   ' The child controls of the LinkBox are loaded; each LinkLabel
                                   ' child lists one or more linked columns separated by
                                   ' semicolons.
                                   Dim l = Gcf.GetControlInfos(pDlgInfo.Id, ci.Id)
                                   value = ""
                                   If l IsNot Nothing Then
                                       For Each c As IGcfControlInfo In l
                                           If c.Typ = "LinkLabel" Then
                                               Dim p = c.DbSpalte
                                               ' Columns of one label are joined with spaces, and
                                               ' labels are joined with "; ". For example, labels
                                               ' "Typ;Nr" and "Art" on a match with Typ=A, Nr=12
                                               ' and Art=B give "; A 12; B", which becomes "A 12;
                                               ' B" after the leading separator is removed.
                                               Dim arr = p.Split(";"c)
                                               p = ""
                                               For n = 0 To arr.Length - 1
                                                   If p <> "" Then p = p & " "
                                                   p = p & lDv(0)(arr(n)).ToString
                                               Next
                                               value = value & "; " & p
                                           End If
                                       Next
                                       If value <> "" Then value = value.Remove(0, 2) 'enfernt das erste "; "
                                   End If

                                   ' Text can only be stored in a string column. For other types a
                                   ' "tmp" column is added once; it is a string column because
                                   ' Add(name) creates one. The caption moves to this column and
                                   ' the original column's caption is cleared.
                                   If dt.Columns(ci.DbSpalte).DataType.FullName <> GetType(String).FullName Then

                                       If dt.Columns("tmp" & ci.DbSpalte) Is Nothing Then
                                           dt.Columns.Add("tmp" & ci.DbSpalte)
                                           dt.Columns("tmp" & ci.DbSpalte).Caption = dt.Columns(ci.DbSpalte).Caption
                                           dt.Columns(ci.DbSpalte).Caption = ""
                                       End If

                                       dr("tmp" & ci.DbSpalte) = value
                                   Else
                                       dr(ci.DbSpalte) = value
                                   End If
                               End If
                           End If
                       End If
                   Next
               Next
           End If

           '*****************************
           'Boolean Werte in "ja" und "nein" umwandeln
           '*****************************
           If Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "de" Then
               ' Collects the Boolean columns first and gives each one a "tmp" text column. As
               ' with link values, the caption moves to the text column and the original column's
               ' caption is cleared.
               Dim boolCols As New ArrayList

               For n = 0 To dt.Columns.Count - 1
                   If dt.Columns(n).DataType.FullName = "System.Boolean" Then
                       boolCols.Add(dt.Columns(n).ColumnName)
                       If dt.Columns("tmp" & dt.Columns(n).ColumnName) Is Nothing Then
                           dt.Columns.Add("tmp" & dt.Columns(n).ColumnName)
                           dt.Columns("tmp" & dt.Columns(n).ColumnName).Caption = dt.Columns(n).Caption
                           dt.Columns(n).Caption = ""
                       End If
                   End If
               Next

               If boolCols.Count > 0 Then
                   For Each r As DataRow In dt.Rows
                       For Each bC As String In boolCols
                           ' Every value that GetBoolean reads as False, called here with False as
                           ' its third argument, is printed as "Nein"; only True gives "Ja".
                           Dim fieldvalue = DataRowExtensions.GetBoolean(r, bC, False, DataRowVersion.Default)
                           If fieldvalue = False Then
                               value = "Nein"
                           Else
                               value = "Ja"
                           End If

                           r("tmp" & bC) = value
                       Next
                   Next
               End If
           End If
       End Sub

       ''' <summary>
       ''' Creates the linked temp tables for one row of a selection and registers them in
       ''' selManager and in _printTables. Links come from two places: forward links of the row's
       ''' table, and links from the multi-editor controls via the GetLinkInfos event. Only
       ''' single-step links that are not meta relations are used. When the dialog has a separate
       ''' image table and the row belongs to the main table, "TmpPrintGrafiksel" holds the image
       ''' records linked to the selection, and multi-editor links start from it.
       ''' </summary>
       Private Sub PrintCreateTempTable(sourceSelname As String, row As DataRow, ByRef selManager As SelectionManager, rowId As Integer)
           Dim tmpDataTempTables As New List(Of String)
           Dim tmpTables As New List(Of TableLink)
           Dim tmpTableLink As TableLink

           Dim mainIsMultiTable As Boolean = False
           Dim imageTable As String = DlgInfo.Grafiktabelle
           Dim mainTable As String = DlgInfo.Tabelle
           Dim mainSelTbl As BrowseTable

           Dim currentTbl = row.Table.TableName

           If imageTable <> "" AndAlso mainTable <> imageTable AndAlso mainTable = currentTbl Then
               mainIsMultiTable = True
               ' mainSelTbl is assigned only in this branch and is read only when mainIsMultiTable
               ' is True.
               mainSelTbl = New BrowseTable(sourceSelname, currentTbl)
           End If

           ' Starts the list of used names with the raw table name. Source and destination
           ' selection names are added later, so new destination names avoid all of them.
           tmpDataTempTables.Add(currentTbl)

           Dim arr = Gcf.LinkBL.GetForwardLinkedTables(currentTbl)

           For Each s As String In arr
               Dim tmpLinkInfos As List(Of LinkInfo()) = Gcf.LinkBL.GetLinkInfosList(currentTbl, s)
               For Each l As LinkInfo() In tmpLinkInfos
                   If l.Length <= 1 Then
                       If l(0).Verbindung <> LinkVerbindung.Metabeziehung Then
                           tmpTableLink.Linkinfo = l
                           tmpTableLink.IsMultieditor = False
                           tmpTables.Add(tmpTableLink)
                       End If
                   End If
               Next
           Next

           ' Multi-editor links are taken only when printing from the main table. Links that end
           ' back at the main table are left out.
           If MultiEditorBoxBL IsNot Nothing Then
               If currentTbl = mainTable Then
                   Dim tmpList = New List(Of LinkInfo())
                   RaiseEvent GetLinkInfos(tmpList)
                   For Each lArr As LinkInfo() In tmpList
                       If lArr.Length <= 1 Then
                           If lArr(0).Verbindung <> LinkVerbindung.Metabeziehung Then
                               Dim vonTbl = lArr(lArr.Length - 1).NachTab
                               If vonTbl <> mainTable Then
                                   tmpTableLink.Linkinfo = lArr
                                   tmpTableLink.IsMultieditor = True
                                   tmpTables.Add(tmpTableLink)
                               End If
                           End If
                       End If
                   Next
               End If
           End If

           If mainIsMultiTable Then
               Dim linkB = Gcf.LinkBL.GetLinkInfos(mainTable, imageTable)
               DataGis.CreateTempTable(mainSelTbl.SelName, "TmpPrintGrafiksel", linkB)
           End If

           ' k is not reset per link, and each collision appends the next number to the name that
           ' already has one. For example, "Leitung_Wahl" taken becomes "Leitung_Wahl1", and if
           ' that is taken too it becomes "Leitung_Wahl12".
           Dim k As Integer = 1
           For Each tL As TableLink In tmpTables
               Dim l = tL.Linkinfo
               Dim bT = l(l.Length - 1).NachTab
               Dim srcSelTbl As New BrowseTable(sourceSelname, currentTbl)
               Dim descSelTbl As New BrowseTable("", bT)

               tmpDataTempTables.Add(srcSelTbl.SelName)
               While tmpDataTempTables.Contains(descSelTbl.SelName)
                   descSelTbl.SelName = descSelTbl.SelName & k
                   k += 1
               End While
               tmpDataTempTables.Add(descSelTbl.SelName)

               Dim tmpTempTable As String

               ' With more than one row in the source table, the selection is first narrowed to
               ' the row given by rowId in a "_Wakt" table, so linked tables only follow that
               ' record. The image selection is rebuilt from the narrowed table as well.
               If row.Table.Rows.Count > 1 Then
                   tmpTempTable = srcSelTbl.SelName.Replace("_Wahl", "_Wakt")
                   DataGis.CreateTempTable(srcSelTbl.SelName, tmpTempTable, rowId)
                   SelectionNameManager.Add(tmpTempTable, srcSelTbl.BaseName)
                   _printTables.Add(tmpTempTable)

                   If mainIsMultiTable Then
                       Dim linkB = Gcf.LinkBL.GetLinkInfos(mainTable, imageTable)
                       DataGis.CreateTempTable(tmpTempTable, "TmpPrintGrafiksel", linkB)
                   End If

               Else
                   tmpTempTable = srcSelTbl.SelName
               End If

               If tL.IsMultieditor AndAlso mainIsMultiTable Then
                   tmpTempTable = "TmpPrintGrafiksel"
               End If

               ' Only destinations whose creation returned an object are registered for printing.
               If DataGis.CreateTempTable(tmpTempTable, descSelTbl.SelName, l).IsNotNull Then
                   selManager.Add(descSelTbl.SelName, descSelTbl.BaseName)
                   _printTables.Add(descSelTbl.SelName)
               End If
           Next

           ' The shared image selection is needed only while the destinations are created, so it
           ' is closed once all links are processed.
           DataGis.Table("TmpPrintGrafiksel").Close()
       End Sub

       ''' <summary>
       ''' Removes columns whose lowercased name appears in BaseDataGis.HiddenColumns. The matches
       ''' are copied to a list first, because removing columns while enumerating the same
       ''' collection would throw.
       ''' </summary>
       Private Sub RemoveNonPrintableColumnsFromDataTable(mainDt As DataTable)
           Dim toRemove = mainDt.Columns.Cast(Of Object).
               Where(Function(col) BaseDataGis.HiddenColumns.Contains(DirectCast(col, System.Data.DataColumn).ColumnName.ToLower)).ToList
           For Each col As DataColumn In toRemove
               mainDt.Columns.Remove(col)
           Next
       End Sub

       ''' <summary>
       ''' Public entry point. It builds the browse tables without extra primary key columns and
       ''' drops linked tables that have no rows.
       ''' </summary>
       Public Function CreateBrowseTables(description As String, alle As Boolean,
                                 ByRef lstBrowseTables As List(Of BrowseTable)) As Boolean

           Return CreateBrowseTables(description, alle, lstBrowseTables, False, False)
       End Function

       ''' <summary>
       ''' Replaces lstBrowseTables with a new list: the main table's entry first, then the linked
       ''' tables gathered by CreateBrowseSubTables. It marks the tables with the Dateiablagepfad
       ''' meta relation as hidden. The result is always True.
       ''' </summary>
       Friend Function CreateBrowseTables(description As String, showAll As Boolean,
                                         ByRef lstBrowseTables As List(Of BrowseTable),
                                         addObjectLinkPrimaryCol As Boolean,
                                         useHiddenTables As Boolean) As Boolean

           Dim tabName As String = Nothing
           Dim arrLinkInfos As New ArrayList
           Dim selNames As New ArrayList

           lstBrowseTables = New List(Of BrowseTable)

           CreateMainBrowseTable(description, showAll, tabName)
           Dim mainTab As New BrowseTable("", DlgInfo.Tabelle)
           selNames.Add(mainTab.SelName)
           lstBrowseTables.Add(mainTab)

           ' Alle Browsertabelleninfos holen
           GetBrowserInfos(arrLinkInfos)

           ' Subtabellen erstellen:
           ' Nach jeder Angereichten Tabelle werden alle entsprechenden 
           ' Rückwärtsverknüpfungen ermittelt und das Gleiche noch mal
           If showAll Then
               ' tabName, already set by CreateMainBrowseTable, is fetched again from the same
               ' source. Subtables are therefore built from the original selection rather than
               ' from the main "_Wahl" copy.
               tabName = GetSelectionNameMain()
           Else
               tabName = GetSelectionNameCurrent()
           End If
           CreateBrowseSubTables(DlgInfo.Tabelle, tabName, arrLinkInfos, selNames, lstBrowseTables, addObjectLinkPrimaryCol, useHiddenTables)

           'stellt unsichtbare temporäre Tabellen bereit
           Dim hideTables = Gcf.GetMetaRelationenTablesByKeyValue(GcfMetaRelationenInfo.Keys.Dateiablagepfad, True)

           For Each lt In lstBrowseTables
               If hideTables.Contains(lt.BaseName) Then
                   lt.Hide = True
               End If
           Next

           Return True
       End Function

       ''' <summary>
       ''' Walks the links depth-first, using the last element of each link array. Meta relations
       ''' and links from a table to itself are skipped. Each target gets a temp table created from
       ''' selName and then recurses into its own forward links. Because a table is added to the
       ''' list only after its descendants, the list ends up in post-order below the main table.
       ''' selNames is shared across the recursion, so names stay unique over the whole tree.
       ''' </summary>
       Private Sub CreateBrowseSubTables(tabName As String, selName As String,
                                         ByRef arrLinkInfos As ArrayList,
                                         ByRef selNames As ArrayList,
                                         ByRef lstBrowseTables As List(Of BrowseTable),
                                         addObjectLinkPrimaryCol As Boolean,
                                         useHiddenTables As Boolean)

           For Each l As LinkInfo() In arrLinkInfos

               Dim vonTab As String = l(l.Length - 1).VonTab
               Dim nachTab As String = l(l.Length - 1).NachTab

               If l(l.Length - 1).Verbindung = LinkVerbindung.Metabeziehung Then Continue For
               If vonTab = nachTab Then Continue For

               Dim bt As New BrowseTable("", nachTab)
               Dim j = 1
               ' j restarts at 1 for every link. Collisions append digits to the growing name,
               ' e.g. "Leitung_Wahl" → "Leitung_Wahl1" → "Leitung_Wahl12".
               While selNames.Contains(bt.SelName)
                   bt.SelName = bt.SelName & j
                   j += 1
               End While

               selNames.Add(bt.SelName)
               DataGis.CreateTempTable(selName, bt.SelName, l)
               ' When requested, the parent table's main primary key column, from its
               ' Hauptprimärschlüssel meta relation, is added to the new temp table through the
               ' link, unless the column already exists. The existence check keeps later link
               ' items from adding it twice.
               If addObjectLinkPrimaryCol Then
                   For Each linkItem In l
                       If linkItem.Verbindung = LinkVerbindung.Undefiniert OrElse
                       linkItem.Verbindung = LinkVerbindung.Metabeziehung Then
                           Continue For
                       End If

                       Dim keyinfo = Gcf.GetMetaRelationenInfo(tabName, GcfMetaRelationenInfo.Keys.Hauptprimärschlüssel.ToString)
                       If keyinfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(keyinfo.Value.ToString) Then
                           Dim keyfield As String = keyinfo.Value.ToString
                           If Not MainGis.GisData.Table(bt.SelName).Column(keyfield).Exists Then
                               DataGis.Table(bt.SelName).Column(keyfield).UpdateWithTableColumn(selName, l)
                           End If
                       End If
                   Next
               End If

               Dim arrLinkI As New ArrayList

               GetBrowserInfos(nachTab, arrLinkI)

               CreateBrowseSubTables(nachTab, bt.SelName, arrLinkI, selNames, lstBrowseTables, addObjectLinkPrimaryCol, useHiddenTables)

               AddToBrowseTableList(bt, useHiddenTables, lstBrowseTables)
           Next
       End Sub

       ''' <summary>
       ''' Without useHiddenTables, a linked table enters the list only when its temp table has at
       ''' least one row.
       ''' </summary>
       Private Sub AddToBrowseTableList(bt As BrowseTable, useHiddenTables As Boolean, ByRef lstBrowseTables As List(Of BrowseTable))
           If useHiddenTables Then
               lstBrowseTables.Add(bt)
           Else
               If DataGis.Table(bt.SelName).Rows.Count > 0 Then lstBrowseTables.Add(bt)
           End If
       End Sub

       ''' <summary>
       ''' Loads every non-hidden selection, or all of them when useHiddenTables is True, into one
       ''' DataSet. The default views are editable only with a MapInfo GIS when the dialog is not
       ''' read-only; in every other case add, edit and delete are switched off.
       ''' </summary>
       Public Function GetBrowseTables(lstBrowseTables As IEnumerable(Of BrowseTable), useHiddenTables As Boolean
           ) As DataSet
           Dim tables As New List(Of String)

           For Each bt As BrowseTable In lstBrowseTables
               If useHiddenTables OrElse Not bt.Hide Then
                   tables.Add(bt.SelName)
               End If
           Next


           Dim dsAll = DataGis.GetDataSet(tables)

           If DataGis.GisType <> IGis.GisType.MapInfo OrElse IsReadOnly Then
               For Each dt As DataTable In dsAll.Tables
                   dt.DefaultView.AllowDelete = False
                   dt.DefaultView.AllowEdit = False
                   dt.DefaultView.AllowNew = False
               Next
           End If

           Return dsAll
       End Function

       ''' <summary>
       ''' Copies the whole selection, or only the current object's selection, of the dialog's main
       ''' table into its "_Wahl" temp table and returns the source selection name through tabName.
       ''' When access logging is on, one entry is written per copied row.
       ''' </summary>
       Private Sub CreateMainBrowseTable(descript As String, alle As Boolean, ByRef tabName As String)

           Dim mainTable As New BrowseTable("", DlgInfo.Tabelle)

           'Alle / Aktives Objekt
           If alle Then
               tabName = GetSelectionNameMain()
           Else
               tabName = GetSelectionNameCurrent()
           End If

           DataGis.CreateTempTableFromTable(tabName, mainTable.SelName, mainTable.BaseName)

           If Globals.Info.AccessLog.Enabled Then
               Dim primCol As String = GetPrimaryKeyCol
               Dim dT As DataTable = DataGis.Table(mainTable.SelName).GetDataTable
               For Each dr As DataRow In dT.Rows
                   Dim keyVal As String
                   If Not primCol.IsNullOrEmpty AndAlso dT.Columns.Contains(primCol) Then
                       ' Rows are logged with an empty key when no primary key column is
                       ' configured or the copy lacks it.
                       keyVal = CType(dr(primCol), String)
                   Else
                       keyVal = ""
                   End If
                   ' The dialog name gets the level in brackets only when the level is not zero;
                   ' for example, table "Baum" at level 2 is logged as "Baum (2)".
                   Dim dlgName = String.Format("{0}{1}", DlgInfo.Tabelle, If(DialogLevel = 0, String.Empty, String.Format(" ({0})", DialogLevel)))

                   Globals.Info.AccessLog.WriteLog(descript, dlgName, keyVal)
               Next
           End If
       End Sub

       Private Sub GetBrowserInfos(ByRef arrLinkInfos As ArrayList)
           GetBrowserInfos(DlgInfo.Tabelle, arrLinkInfos)
       End Sub

       ''' <summary>
       ''' Appends to arrLinkInfos instead of replacing it. From Gcf.LinkBL only single-element link
       ''' arrays are taken. Links raised by the GetLinkInfos event are added when their first
       ''' element starts at tblName, whatever their length.
       ''' </summary>
       Private Sub GetBrowserInfos(tblName As String, ByRef arrLinkInfos As ArrayList)
           Dim forwardTabs = Gcf.LinkBL.GetForwardLinkedTables(tblName)

           If forwardTabs IsNot Nothing AndAlso forwardTabs.Count <> 0 Then
               For Each t As String In forwardTabs
                   For Each l As LinkInfo() In Gcf.LinkBL.GetForwardLinkInfosList(tblName, t)
                       If l.GetUpperBound(0) > 0 Then Continue For
                       arrLinkInfos.Add(l)
                   Next
               Next
           End If

           Dim tmpList = New List(Of LinkInfo())
           RaiseEvent GetLinkInfos(tmpList)
           For n = 0 To tmpList.Count - 1
               If tmpList(n)(0).VonTab <> tblName Then Continue For
               arrLinkInfos.Add(tmpList(n))
           Next
       End Sub

	''' <summary>
	''' Builds the help information from the dialog's help id and the global help directory and
	''' version, then resolves the file name.
	''' </summary>
	Public Function GetHelpFile() As HelpFileStruct
           Dim result = New HelpFileStruct()
           result.TopicId = DlgInfo.HelpID
           result.HelpDirectory = Globals.Info.HelpDirectory
           result.Version = Globals.Info.HelpVersion

           Dim helpfile = Gcf.GetApplicationInfo().HelpFile
           ' With no configured help file, a PDF named after the application in AppPath is tried
           ' first. If that is missing, the name falls back to "CynoDor_Modul", and topic 90001
           ' is used when there is no topic.
           If String.IsNullOrEmpty(helpfile) Then
               helpfile = IO.Path.Combine(Globals.Info.AppPath, $"CynoDor_{Globals.Info.AppName}.pdf")
               If Not IO.File.Exists(helpfile) Then
                   helpfile = Gcf.GetApplicationInfo().HelpFile
                   If String.IsNullOrEmpty(helpfile) Then helpfile = "CynoDor_Modul"

                   If result.TopicId <= 0 Then
                       result.TopicId = 90001
                   End If
               End If
           Else
               ' A configured file with an extension other than .xml is made absolute: a path that
               ' is neither UNC ("\\") nor drive-rooted ("X:\") is combined with AppPath, and the
               ' help directory becomes its folder. For example, "Hilfe\Kartei.pdf" gives
               ' AppPath\Hilfe\Kartei.pdf in folder AppPath\Hilfe. Files ending in .xml, and names
               ' without an extension, are used as they stand.
               If IO.Path.HasExtension(helpfile) Then
                   If Not IO.Path.GetExtension(helpfile).IsEqual(".xml", True) Then
                       If Not helpfile.StartsWithIC("\\") AndAlso
                           Not helpfile.IndexOf(":\") = 1 Then
                           helpfile = IO.Path.Combine(Globals.Info.AppPath, helpfile)
                       End If
                       result.HelpDirectory = IO.Path.GetDirectoryName(helpfile)
                   End If
               End If
           End If

           result.FileName = helpfile

           Return result
       End Function

       ''' <summary>
       ''' Lets event handlers fill the given list with the link arrays of the dialog's controls.
       ''' </summary>
       Friend Sub GetLinkInfoFromControls(ByRef arrLinkInfos As List(Of LinkInfo()))
           RaiseEvent GetLinkInfos(arrLinkInfos)
       End Sub

       ''' <summary>
       ''' The CloseDialog handler reports through result whether the dialog closed; the MapBasic
       ''' card index is started only when it reports True.
       ''' </summary>
       Friend Sub ShowMapBasicAutokartei() Implements Contracts.Developer.IKarteiBl.ShowMapBasicAutokartei
           Dim result As Boolean = False
           RaiseEvent CloseDialog(result)
           If result Then
               RaiseEvent RunMapBasicAutokartei()
           End If
       End Sub

       ''' <summary>
       ''' The YesOrNoDialog handler writes the user's answer back into yes.
       ''' </summary>
       Private Sub RaiseYesOrNoDialog(msg As String, ByRef yes As Boolean)
           RaiseEvent YesOrNoDialog(msg, yes)
       End Sub

       Private Sub RaiseShowMessage(msg As String)
           RaiseEvent ShowMessage(msg)
       End Sub

       Private Sub RaiseShowPrimKeyDlg(dialogInfo As GcfDialogInfo, keyVal As String)
           RaiseEvent ShowPrimKeyDlg(dialogInfo, keyVal)
       End Sub

       Public Sub RaiseAfterDialogClosed()
           RaiseEvent AfterDialogClosed()
       End Sub

   End Class
