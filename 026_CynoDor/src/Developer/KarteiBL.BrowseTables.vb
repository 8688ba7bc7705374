' Builds the temporary selection tables that a dialog's data browser and its print path read, and
' supplies help-file details and event relays for the dialog. CreateBrowseTables copies the dialog
' table's main or current selection into a "_Wahl" table. It then follows forward links
' depth-first through CreateBrowseSubTables, creating one temp table per link target from its
' parent's selection. GetBrowseTables later loads the tables that are not hidden into one DataSet.
' Link chains come from the link configuration and also from the dialog's controls through the
' GetLinkInfos event, so the control links take part only when a handler fills them in.
' PrintCreateTempTable and PrintCheckValues prepare per-row print tables and replace link keys and
' Booleans with readable text.
Imports CynoDor.Contracts.Developer
Imports System.IO
Imports CynoDor.Extensions
Imports CynoDor.Data

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl


#Region "Properties"
    Public Structure HelpFileStruct
        Public FileName As String
        Public TopicId As Integer
        Public HelpDirectory As String
        Public Version As Integer
    End Structure
#End Region

    Public Structure PrintInfo
        Public DataTbl As DataTable
        Public SourceSelName As String
    End Structure

    Public Structure ControlInputMask
        Public DataType As Type
        Public InputMask As String
    End Structure

    Private Enum AppLockSender As Integer
        InitBL = 0
        FetchRec = 1
        SaveData = 2
        DialogBox = 3
    End Enum

    Private Enum DialogBoxHandlerType As Byte
        GetSubKarteiBL = 0
        IndexChangedWithSelection = 1
        IndexChangedNoSelection = 2
    End Enum

    Public Delegate Sub AlterTabBoxPageTitleEventEventHandler(tabBoxId As Long, tabBoxPageId As Long, text As String)
    Public Delegate Sub CleanUpInnerDialogEventHandler(ctrlId As Long)
    ''' <summary>
    ''' The handler writes back through closed; ShowMapBasicAutokartei raises RunMapBasicAutokartei
    ''' only when it comes back True.
    ''' </summary>
    Public Delegate Sub CloseDialogEventHandler(ByRef closed As Boolean)
    Public Delegate Sub DataHasChangedEventHandler(ByRef hasChanged As Boolean)
    Public Delegate Sub DataPositionChangedEventHandler(currentDataPosition As Integer)
    ''' <summary>
    ''' Handlers append link chains known to the dialog's controls; GetBrowserInfos keeps those that
    ''' start at the browsed table, and PrintCreateTempTable keeps the single-step ones.
    ''' </summary>
    Friend Delegate Sub GetLinkInfosEventHandler(ByRef arrLinkInfos As List(Of Contracts.Data.Tables.ILink.LinkInfo()))
    Public Delegate Sub RefreshDataEventHandler(ctrlId As Long)
    Public Delegate Sub RefreshInnerDialogEventHandler(ctrlId As Long, subKarteiBL As KarteiBL)

    ''' <summary>
    ''' Pairs a source table with the temp selection name its browse data is copied into. BaseName
    ''' is set only when the name is derived from a table name; when a selection name is passed in,
    ''' BaseName stays Nothing and the given name is used unchanged.
    ''' </summary>
    Public Class BrowseTable
        ''' <summary>
        ''' "_Wahl" ends a full browse selection; "_Wakt" ends the single-row copy that
        ''' PrintCreateTempTable derives from it by swapping the suffix.
        ''' </summary>
        Public Const Wahl = "_Wahl"
        Public Const Wakt = "_Wakt"
        Public ReadOnly BaseName As String
        Public SelName As String
        Public Hide As Boolean
        Friend Sub New(baseSelname As String, baseTableName As String)
            If baseSelname.IsNotEmpty() Then
                SelName = baseSelname
            Else
                BaseName = baseTableName
                ' Umlauts and ß are spelled out before the suffix is added, e.g. "Aktivitäten"
                ' becomes "Aktivitaeten" and then "Aktivitaeten_Wahl".
                baseTableName = baseTableName.Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue").Replace("ß", "ss")
                ' Only the first 20 characters of the converted name are kept, so a 25-character
                ' table name gives a 25-character selection name (20 plus "_Wahl").
                If baseTableName.Length > 20 Then
                    SelName = baseTableName.Substring(0, 20) + Wahl
                Else
                    SelName = baseTableName + Wahl
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns the selection name, so lists bound to BrowseTable objects display it.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return SelName
        End Function
    End Class

    ''' <summary>
    ''' Public entry that adds no primary key columns and leaves out temp tables that selected no
    ''' rows.
    ''' </summary>
    Public Function CreateBrowseTables(description As String, alle As Boolean, ByRef lstBrowseTables As List(Of BrowseTable)) As Boolean
        Return CreateBrowseTables(description, alle, lstBrowseTables, False, False)
    End Function

    ''' <summary>
    ''' Rebuilds lstBrowseTables from scratch. The main table comes first, and each linked table
    ''' follows after its own descendants, because AddToBrowseTableList runs after the recursion.
    ''' showAll picks the main selection, otherwise the current one. Always returns True.
    ''' </summary>
    Friend Function CreateBrowseTables(description As String, showAll As Boolean, ByRef lstBrowseTables As List(Of BrowseTable), addObjectLinkPrimaryCol As Boolean, useHiddenTables As Boolean) As Boolean
        Dim mainSelName As String = Nothing
        Dim arrLinkInfos As New ArrayList
        Dim selNames As New ArrayList
        lstBrowseTables = New List(Of BrowseTable)

        ' CreateMainBrowseTable already sets mainSelName ByRef; the same rule below picks it again
        ' before the recursion uses it.
        CreateMainBrowseTable(description, showAll, mainSelName)

        ' Gives the same name CreateMainBrowseTable wrote to. It is reserved in selNames so that a
        ' linked table with the same base name gets a numbered name instead of overwriting it.
        Dim mainTableSelName = New BrowseTable("", DlgInfo.Tabelle)
        selNames.Add(mainTableSelName.SelName)
        lstBrowseTables.Add(mainTableSelName)

        GetBrowserInfos(arrLinkInfos)
        If showAll Then
            mainSelName = GetSelectionNameMain()
        Else
            mainSelName = GetSelectionNameCurrent()
        End If

        CreateBrowseSubTables(DlgInfo.Tabelle, mainSelName, arrLinkInfos, selNames, lstBrowseTables, addObjectLinkPrimaryCol, useHiddenTables)

        ' The Hide check compares BaseName, so only tables whose name was derived from a table
        ' name can be marked. GetBrowseTables later drops marked tables unless asked for hidden
        ' ones.
        Dim hideTables As List(Of String) = Gcf.GetMetaRelationenTablesByKeyValue(GcfMetaRelationenInfo.Keys.Hide, True)
        For Each bt In lstBrowseTables
            If hideTables.Contains(bt.BaseName) Then
                bt.Hide = True
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Works depth-first over the given chains. Each target table gets a temp table built from the
    ''' parent selection selName, and then its own forward links are followed from that new temp
    ''' table. selNames is shared across the whole recursion and grows with every name used.
    ''' </summary>
    Private Sub CreateBrowseSubTables(tabName As String, selName As String, ByRef arrLinkInfos As ArrayList, ByRef selNames As ArrayList, ByRef lstBrowseTables As List(Of BrowseTable), addObjectLinkPrimaryCol As Boolean, useHiddenTables As Boolean)
        Dim linkInfo As CynoDor.Contracts.Data.Tables.ILink.LinkInfo()
        For Each linkInfo In arrLinkInfos
            Dim vonTabName As String = linkInfo(linkInfo.Length - 1).VonTab
            Dim nachTabName As String = linkInfo(linkInfo.Length - 1).NachTab


            ' Only the chain's last element decides the skip: simulation links and links from a
            ' table onto itself get no browse table.
            If linkInfo(linkInfo.Length - 1).Verbindung = Contracts.Data.Tables.ILink.LinkVerbindung.Simulation OrElse vonTabName = nachTabName Then
                'tabelle Describe11 führt zu Fehler, wenn Simulationsverbindung
                Continue For
            End If
            Dim bt = New BrowseTable("", nachTabName)

            ' Counters are appended cumulatively. If "Orte_Wahl" and "Orte_Wahl1" are both taken,
            ' the loop tries "Orte_Wahl1" and then "Orte_Wahl12", which it keeps.
            Dim i As Integer = 1
            While selNames.Contains(bt.SelName)
                bt.SelName = bt.SelName + CStr(i)
                i += 1
            End While

            selNames.Add(bt.SelName)
            ' Target rows are selected through linkInfo starting from the parent's temp selection,
            ' so each level is narrowed by the level above it.
            DataGis.CreateTempTable(selName, bt.SelName, linkInfo)

            ' For each step that is a real join (not Keine or Meta), the code looks up the primary
            ' key configured for the parent table tabName. If the new temp table lacks that
            ' column, it is filled from the parent selection.
            If addObjectLinkPrimaryCol Then

                For Each linkData In linkInfo

                    If linkData.Verbindung = Contracts.Data.Tables.ILink.LinkVerbindung.Keine OrElse linkData.Verbindung = Contracts.Data.Tables.ILink.LinkVerbindung.Meta Then
                        Continue For
                    End If

                    Dim metaRelationeninfoPk As GcfMetaRelationenInfo = Gcf.GetMetaRelationenInfo(tabName, GcfMetaRelationenInfo.Keys.PrimaryKey.ToString())
                    If (metaRelationeninfoPk IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(metaRelationeninfoPk.Value.ToString())) Then
                        Dim pkColName As String = metaRelationeninfoPk.Value.ToString()
                        If Not MainGis.GisData.Table(bt.SelName).Column(pkColName).Exists Then
                            'Table muss nicht aktualisiert werden, wenn die PK schon in der TempTable vorhanden ist (Z.B bei Aktivitäten)
                            DataGis.Table(bt.SelName).Column(pkColName).UpdateWithTableColumn(selName, linkInfo)
                        End If
                    End If

                Next
            End If

            ' A fresh list keeps the child table's links apart from the chains this level is still
            ' looping over.
            Dim subArrLinkInfos As New ArrayList
            GetBrowserInfos(nachTabName, subArrLinkInfos)
            CreateBrowseSubTables(nachTabName, bt.SelName, subArrLinkInfos, selNames, lstBrowseTables, addObjectLinkPrimaryCol, useHiddenTables)

            ' Added only after the recursion, so deeper tables come before this one in
            ' lstBrowseTables.
            AddToBrowseTableList(bt, useHiddenTables, lstBrowseTables)
        Next
    End Sub

    ''' <summary>
    ''' Unless useHiddenTables is set, a temp table that selected no rows is left out of the list,
    ''' although its name stays taken in selNames.
    ''' </summary>
    Private Sub AddToBrowseTableList(bt As BrowseTable, useHiddenTables As Boolean, ByRef lstBrowseTables As List(Of BrowseTable))
        If Not useHiddenTables Then
            If DataGis.Table(bt.SelName).Rows.Count > 0 Then
                lstBrowseTables.Add(bt)
            End If
        Else
            lstBrowseTables.Add(bt)
        End If
    End Sub

    ''' <summary>
    ''' Loads the selections of the given browse tables into one DataSet, skipping tables marked
    ''' Hide unless useHiddenTables is set.
    ''' </summary>
    Public Function GetBrowseTables(lstBrowseTables As IEnumerable(Of Developer.KarteiBL.BrowseTable), useHiddenTables As Boolean) As DataSet
        Dim output As New List(Of String)
        For Each bt In lstBrowseTables
            If useHiddenTables OrElse Not bt.Hide Then
                output.Add(bt.SelName)
            End If
        Next

        Dim ds As DataSet = DataGis.GetDataSet(output)

        ' Views stay editable only for the gisGeoMedia type when the dialog is not read-only;
        ' otherwise delete, edit and insert are switched off on every table's default view.
        If (DataGis.GisType <> Contracts.Gis.IGis.GisType.gisGeoMedia OrElse IsReadOnly) Then
            ' -> Db-BaseMap readOnly
            ' -> Browser-Editierung nur erlaubt, wenn Objektlink eingestellt
            'Browser-Tabellen immer ReadOnly
            For Each item As DataTable In ds.Tables
                Dim dv = item.DefaultView
                dv.AllowDelete = False
                dv.AllowEdit = False
                dv.AllowNew = False
            Next
        End If
        Return ds
    End Function


    ''' <summary>
    ''' Copies the main or current selection of the dialog table into its "_Wahl" temp table and
    ''' returns the source selection name through tabName. When access logging is on, one log entry
    ''' is written for each copied row.
    ''' </summary>
    Private Sub CreateMainBrowseTable(descript As String, alle As Boolean, ByRef tabName As String)
        Dim mainTableSelName = New BrowseTable("", DlgInfo.Tabelle)
        If alle Then
            tabName = GetSelectionNameMain()
        Else
            tabName = GetSelectionNameCurrent()
        End If
        DataGis.CreateTempTableFromTable(tabName, mainTableSelName.SelName, mainTableSelName.BaseName)

        'Log
        If ApplicationInfoDev.GetInfo.AccessLog.Enabled Then
            Dim primaryKeyCol As String = GetPrimaryKeyCol
            Dim dt As DataTable = DataGis.Table(mainTableSelName.SelName).GetDataTable()
            Dim primaryKeyValue As String
            For Each row As DataRow In dt.Rows
                ' When no primary key column is known, or the temp table lacks it, the row is
                ' logged with an empty key value.
                If Not primaryKeyCol.IsNullOrEmpty() AndAlso dt.Columns.Contains(primaryKeyCol) Then
                    primaryKeyValue = CType(row(primaryKeyCol), String)
                Else
                    primaryKeyValue = ""
                End If

                ' Level 0 logs the bare table name; for example, table "Objekte" at level 2 is
                ' logged as "Objekte (2)".
                Dim dialogBoxName = String.Concat(DlgInfo.Tabelle, If(DialogLevel = 0, String.Empty, String.Format(" ({0})", DialogLevel)))
                ApplicationInfoDev.GetInfo.AccessLog.WriteLog(descript, dialogBoxName, primaryKeyValue)
            Next
        End If
    End Sub

    Private Sub GetBrowserInfos(ByRef arrLinkInfos As ArrayList)
        GetBrowserInfos(DlgInfo.Tabelle, arrLinkInfos)
    End Sub

    ''' <summary>
    ''' Appends to arrLinkInfos and never clears it. Configured forward chains are kept only when
    ''' they have at most one element, so multi-step chains are dropped. Chains from the controls
    ''' are kept when their first step starts at tblName.
    ''' </summary>
    Private Sub GetBrowserInfos(tblName As String, ByRef arrLinkInfos As ArrayList)
        Dim alLinkTab As ArrayList = Gcf.LinkBL.GetForwardLinkedTables(tblName)
        ' Count is used as a Boolean, so a list with no entries is handled like a missing one.
        If Not alLinkTab Is Nothing AndAlso alLinkTab.Count Then
            For Each LinkTabName As String In alLinkTab
                For Each arrLinkInfo As Contracts.Data.Tables.ILink.LinkInfo() In Gcf.LinkBL.GetForwardLinkInfosList(tblName, LinkTabName)
                    'Simulationsverbindungen nicht aufnehmen
                    If arrLinkInfo.GetUpperBound(0) <= 0 Then arrLinkInfos.Add(arrLinkInfo)
                Next
            Next
        End If

        'Verbindungen zwiaschen Karteien speichern
        Dim lstArrLinkInfo As New List(Of Contracts.Data.Tables.ILink.LinkInfo())
        ' GetLinkInfos handlers fill this list; with no handler attached it stays empty and only
        ' configured links are used.
        RaiseEvent GetLinkInfos(lstArrLinkInfo)

        For i = 0 To lstArrLinkInfo.Count - 1
            If lstArrLinkInfo(i)(0).VonTab = tblName Then arrLinkInfos.Add(lstArrLinkInfo(i))
        Next
    End Sub

    ''' <summary>
    ''' Resolves the help file and topic for this dialog. A configured file with no extension, or
    ''' with an XML extension, is used as given. Other configured files are made absolute against
    ''' the application path unless they are already UNC or drive paths, and the help directory then
    ''' follows the file. With nothing configured, the application's own PDF is tried first.
    ''' </summary>
    Public Function GetHelpFile() As HelpFileStruct
        Dim hfs As New HelpFileStruct With {.TopicId = DlgInfo.HelpId}
        hfs.HelpDirectory = ApplicationInfoDev.GetInfo.HelpDirectory
        hfs.Version = ApplicationInfoDev.GetInfo.HelpVersion
        Dim sFile As String = Gcf.GetApplicationInfo().HelpFile

        If String.IsNullOrEmpty(sFile) Then
            ' The default is a PDF in the application path, for example "CynoDor_Kartei.pdf" when
            ' AppName is "Kartei".
            sFile = Path.Combine(ApplicationInfoDev.GetInfo.AppPath, String.Format("CynoDor_{0}.pdf", ApplicationInfoDev.GetInfo.AppName))
            ' When that PDF is missing, the name falls back to a fixed module name if no help file
            ' is configured, and a missing topic (zero or less) becomes 90001.
            If Not File.Exists(sFile) Then
                sFile = Gcf.GetApplicationInfo().HelpFile
                If String.IsNullOrEmpty(sFile) Then
                    sFile = "CynoDor_Modul"

                End If
                If hfs.TopicId <= 0 Then
                    hfs.TopicId = 90001
                End If
            End If
            'wenn kein Dateiname kann nur Pdf-Tool erzeugt werden (Helpfile.xml)
        Else
            'Dateiname muss wenigstens im Anwnedungsverzeichnis gesucht werden
            If Path.HasExtension(sFile) Then
                If Not Path.GetExtension(sFile).IsEqual(".xml", True) Then
                    ' A path counts as absolute when it starts with "\\" or has ":\" right after
                    ' one drive letter, as in "C:\Hilfe\a.pdf"; "hilfe\a.pdf" is combined with
                    ' AppPath.
                    If sFile.StartsWithIC("\\") = False AndAlso sFile.IndexOf(":\") <> 1 Then
                        sFile = Path.Combine(ApplicationInfoDev.GetInfo.AppPath, sFile)
                    End If
                    hfs.HelpDirectory = Path.GetDirectoryName(sFile)
                End If
            End If
        End If
        hfs.FileName = sFile

        Return hfs
    End Function

    ''' <summary>
    ''' cancel goes ByRef to CloseDialog, and RunMapBasicAutokartei is raised only when a handler
    ''' sets it True.
    ''' </summary>
    Friend Sub ShowMapBasicAutokartei() Implements Contracts.Developer.IKarteiBl.ShowMapBasicAutokartei
        Dim cancel As Boolean = False
        RaiseEvent CloseDialog(cancel)
        If cancel Then
            RaiseEvent RunMapBasicAutokartei()

        End If
    End Sub

    ''' <summary>
    ''' Lets callers collect the same control link chains the browse code uses; the handlers fill
    ''' the list, and it is not cleared here.
    ''' </summary>
    Friend Sub GetLinkInfoFromControls(ByRef arrLinkInfos As List(Of Contracts.Data.Tables.ILink.LinkInfo()))
        RaiseEvent GetLinkInfos(arrLinkInfos)
    End Sub

    ''' <summary>
    ''' Builds the print temp tables for one row of a source selection. It gathers the single-step,
    ''' non-simulation forward links of the row's table. For the main table with a multi-editor, it
    ''' also gathers control links that do not lead back to the main table. It then creates one
    ''' uniquely named temp table per link and records each created name in selManager and
    ''' _printTables.
    ''' </summary>
    Private Sub PrintCreateTempTable(sourceSelname As String, row As DataRow, ByRef selManager As CynoDor.Gis.SelectionManager, rowId As Integer)

        Dim lstDropTab As List(Of String) = New List(Of String)
        Dim lstTableLinks As List(Of TableLink) = New List(Of TableLink)
        Dim tabLink As TableLink
        Dim separateGrafiktable As Boolean = False

        Dim sGrafikTab = DlgInfo.Grafiktabelle
        Dim sTabName = DlgInfo.Tabelle
        Dim initialSiteTableName = row.Table.TableName

        ' A separate graphics table applies only when the row belongs to the dialog's main table
        ' and a graphics table is configured that differs from it.
        If sGrafikTab <> "" AndAlso sTabName <> sGrafikTab AndAlso sTabName = initialSiteTableName Then
            separateGrafiktable = True
        End If

        Dim arrLinkTo = Gcf.LinkBL.GetForwardLinkedTables(initialSiteTableName)
        ' lstDropTab collects every temp name used in this call, starting with the source table's
        ' name, so no target reuses one.
        lstDropTab.Add(initialSiteTableName)
        For Each linkTabName As String In arrLinkTo
            Dim linkinfos As List(Of CynoDor.Contracts.Data.Tables.ILink.LinkInfo()) = Gcf.LinkBL.GetLinkInfosList(initialSiteTableName, linkTabName)
            For Each l In linkinfos
                If l.Length > 1 Then
                    Continue For
                End If
                If l(0).Verbindung <> Contracts.Data.Tables.ILink.LinkVerbindung.Simulation Then
                    tabLink.Linkinfo = l
                    tabLink.IsMultieditor = False
                    lstTableLinks.Add(tabLink)
                End If
            Next
        Next

        'Verbindungen für Multieditor bearbeiten
        If Not MultiEditorBoxBL Is Nothing Then
            If initialSiteTableName = sTabName Then
                Dim lstArrLinkInfo As New List(Of Contracts.Data.Tables.ILink.LinkInfo())
                RaiseEvent GetLinkInfos(lstArrLinkInfo)
                Dim linkInfo As Contracts.Data.Tables.ILink.LinkInfo()
                For Each linkInfo In lstArrLinkInfo
                    If linkInfo.Length > 1 Then
                        Continue For
                    End If
                    If linkInfo(0).Verbindung <> Contracts.Data.Tables.ILink.LinkVerbindung.Simulation Then
                        Dim nachTabName As String = linkInfo(linkInfo.Length - 1).NachTab
                        If nachTabName = sTabName Then
                            Continue For
                        End If
                        tabLink.Linkinfo = linkInfo
                        tabLink.IsMultieditor = True
                        lstTableLinks.Add(tabLink)
                    End If
                Next
            End If
        End If

        ' TmpPrintGrafiksel holds the graphics rows linked to the whole source selection; it is
        ' rebuilt from the single-row copy below when the source has several rows.
        If separateGrafiktable Then
            Dim bt = New BrowseTable(sourceSelname, initialSiteTableName)
            Dim linkGrafikInfos() As Contracts.Data.Tables.ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(sTabName, sGrafikTab)
            DataGis.CreateTempTable(bt.SelName, "TmpPrintGrafiksel", linkGrafikInfos)
        End If

        ' This counter is shared by all links of this call and never reset, so clashes get rising
        ' numbers: a first clash yields "X_Wahl1", and a later clash for another table yields
        ' "Y_Wahl2".
        Dim lastLinkNoSimulation As Integer = 1
        For Each tabLink In lstTableLinks 'Colorierte Texttable wird nicht extra gedruckt
            Dim arrLinkinfo As Contracts.Data.Tables.ILink.LinkInfo() = tabLink.Linkinfo
            Dim lastIndex As Integer = arrLinkinfo.Length - 1

            Dim bt = New BrowseTable(sourceSelname, initialSiteTableName)
            Dim bt2 As New BrowseTable("", arrLinkinfo(lastIndex).NachTab)

            lstDropTab.Add(bt.SelName) 'starting Point of link checking
            While lstDropTab.Contains(bt2.SelName)
                'Duplicate tablenames not allowed; add linkCount to have unique tablename
                bt2.SelName = bt2.SelName & lastLinkNoSimulation
                lastLinkNoSimulation += 1
            End While
            lstDropTab.Add(bt2.SelName)

            'create temp tables from each other
            Dim whereClauseTable As String
            ' With several rows, the source is narrowed to row rowId in a "_Wakt" copy, so the
            ' linked table holds only that row's data. With a single row, the source selection is
            ' used directly.
            If row.Table.Rows.Count > 1 Then
                whereClauseTable = bt.SelName.Replace("_Wahl", "_Wakt")
                DataGis.CreateTempTable(bt.SelName, whereClauseTable, rowId)

                'Tempname eintragen, damit später alle Tz eingefügt werden können
                SelectionNameManager.Add(whereClauseTable, bt.BaseName)
                _printTables.Add(whereClauseTable)
                If separateGrafiktable Then
                    Dim linkGrafikInfos() As Contracts.Data.Tables.ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(sTabName, sGrafikTab)
                    DataGis.CreateTempTable(whereClauseTable, "TmpPrintGrafiksel", linkGrafikInfos)
                End If
            Else
                whereClauseTable = bt.SelName
            End If

            ' Multi-editor links with a separate graphics table start from the graphics selection
            ' instead of the main one.
            If tabLink.IsMultieditor AndAlso separateGrafiktable Then
                whereClauseTable = "TmpPrintGrafiksel"
            End If

            ' Only targets for which CreateTempTable returns a result are registered; otherwise
            ' the name is left out of both lists but stays taken in lstDropTab.
            If DataGis.CreateTempTable(whereClauseTable, bt2.SelName, arrLinkinfo).IsNotNull() Then
                selManager.Add(bt2.SelName, bt2.BaseName)
                _printTables.Add(bt2.SelName)
            End If
        Next

        DataGis.Table("TmpPrintGrafiksel").Close()
    End Sub

    ''' <summary>
    ''' Columns are gathered into a list before any are removed, because removing from a
    ''' DataColumnCollection while enumerating it throws. Names are lowered before the HiddenColumns
    ''' lookup.
    ''' </summary>
    Private Sub RemoveNonPrintableColumnsFromDataTable(mainDt As DataTable)
        Dim nonPrintableCols = mainDt.Columns.Cast(Of Object).Where(
            Function(col As DataColumn) Gis.BaseDataGis.HiddenColumns.Contains(col.ColumnName.ToLower())).ToList()

        For Each col As DataColumn In nonPrintableCols
            mainDt.Columns.Remove(col)
        Next
    End Sub

    ''' <summary>
    ''' Makes print data readable in place. For each LinkBox of the dialog, the key stored in each
    ''' row is replaced by the text of its LinkLabel columns in the linked table. Under a German UI
    ''' culture, each Boolean column also gets a text copy holding "Ja" or "Nein".
    ''' </summary>
    Private Sub PrintCheckValues(pDlgInfo As IGcfDialogInfo, dt As DataTable)
        Dim value As String = "", value2 As String
        Dim dtTmp As DataTable

        'Link-Box Text should be visible in Print
        'Ein controls mit der ID von fk zur Linktabelle sollte für den Druck vorhanden sein
        'LinkBoxes auslesen
        Dim lstGcfInfo() As GcfControlInfo = Gcf.GetControlInfosByTyp(pDlgInfo.Id, "LinkBox")

        If Not lstGcfInfo Is Nothing Then
            Dim dsTmp As New DataSet
            For Each GcfInfo As GcfControlInfo In lstGcfInfo
                For Each mainRow As DataRow In dt.Rows
                    Dim ft As String = GcfInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Foreigntable)

                    ' The control's foreign table setting is read as an integer id; when no link
                    ' from it to the dialog's table exists, the row is left untouched.
                    Dim LinkInfo() As Contracts.Data.Tables.ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(CInt(ft), pDlgInfo.Tabelle)
                    If Not LinkInfo Is Nothing Then

                        'Linktable
                        If dsTmp.Tables(LinkInfo(0).NachTab) Is Nothing Then
                            'Create Temp-Tables for checklist or combobox
                            'Only necessary once
                            Dim LinktmpTab As String = "TmpPrint" & LinkInfo(0).NachTab
                            ' Temp names are cut to 30 characters; for example, "TmpPrint" plus a
                            ' 25-character table name keeps only 22 characters of that name.
                            If Not String.IsNullOrEmpty(LinktmpTab) AndAlso LinktmpTab.Length > 30 Then
                                LinktmpTab = LinktmpTab.Substring(0, 30)
                            End If

                            ' The temp table is closed even when reading it fails; the DataTable
                            ' copy stays in dsTmp for later rows.
                            Try
                                DataGis.CreateTempTable(LinkInfo(0).NachTab, LinktmpTab, "")
                                dtTmp = DataGis.Table(LinktmpTab).GetDataTable()
                                dtTmp.TableName = LinkInfo(0).NachTab
                            Finally
                                DataGis.Table(LinktmpTab).Close()
                            End Try
                            CynoDor.Data.ADO.Tools.AddDataTable(dtTmp, dsTmp)
                        Else
                            dtTmp = dsTmp.Tables(LinkInfo(0).NachTab)
                        End If

                        Dim dv As DataView = New DataView(dtTmp)
                        value2 = mainRow.GetTrimmedRecValueS(GcfInfo.DbSpalte)
                        If value2.IsNotEmpty Then
                            ' The key is inserted unquoted, so the filter suits numeric keys; a
                            ' row with an empty key is skipped.
                            Dim fil = LinkInfo(0).NachTabKey & "=" & value2
                            dv.RowFilter = fil
                            If dv.Count > 0 Then
                                'Columns des LinkBox..., die noch erscheinen sollen, ermitteln
                                Dim colGcf As GcfControlInfo() = Gcf.GetControlInfos(pDlgInfo.Id, GcfInfo.Id)
                                value = ""
                                'Columns des Linktable Werte auslesen  

                                If Not colGcf Is Nothing Then
                                    value = ""
                                    For Each LinkGcfInfo As GcfControlInfo In colGcf
                                        If LinkGcfInfo.Typ = "LinkLabel" Then
                                            'hier nur ein LinkLabel (kann aber mehrere Werte haben)
                                            'jeden Wert einzeln auslesen
                                            Dim dbCol As String = LinkGcfInfo.DbSpalte
                                            ' One LinkLabel can list several columns separated by
                                            ' ";", e.g. "A;B" with values "x" and "y" gives "x y".
                                            ' The texts of several labels are joined with "; ",
                                            ' and the leading separator is removed afterwards.
                                            Dim dbCols As String() = dbCol.Split(";"c)
                                            dbCol = ""
                                            For i As Integer = 0 To dbCols.Length - 1
                                                If dbCol <> "" Then dbCol += " "
                                                dbCol += If(IsDBNull(dv(0).Item(dbCols(i))), "", CStr(dv(0).Item(dbCols(i))))

                                            Next
                                            value = value & "; " & dbCol
                                        End If
                                    Next
                                    If value.Length > 1 Then value = value.Remove(0, 2)
                                End If

                                'Wert im Maintable überschreiben
                                'nur wenn ein einfaches textfeld
                                'bei anderen git es evt. Probleme
                                If Not dt.Columns(GcfInfo.DbSpalte).DataType.FullName = GetType(String).FullName Then
                                    'Duplicate text fields GcfInfo.DbSpalte
                                    If dt.Columns("tmp" & GcfInfo.DbSpalte) Is Nothing Then
                                        ' A column added by name alone is a string column. The
                                        ' caption moves to it so the header follows the text, and
                                        ' the key column keeps an empty caption.
                                        dt.Columns.Add("tmp" & GcfInfo.DbSpalte)
                                        dt.Columns("tmp" & GcfInfo.DbSpalte).Caption = dt.Columns(GcfInfo.DbSpalte).Caption
                                        dt.Columns(GcfInfo.DbSpalte).Caption = ""
                                    End If
                                    mainRow.Item("tmp" & GcfInfo.DbSpalte) = value
                                Else
                                    'Text instead of primmary key
                                    mainRow.Item(GcfInfo.DbSpalte) = value
                                End If

                                'Daten in Maintable eintragen
                            End If
                        End If
                    End If
                Next
            Next GcfInfo
        End If

        'Boolean Values Ja/Nein
        'Boolean werden in Access als "True" und "False" dargestellt
        If Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "de" Then
            Dim b As Boolean
            'Find all boolean columns
            Dim lstCol As New ArrayList
            Dim j As Integer
            ' The For bound is read once, so the "tmp" columns added inside this loop are not
            ' visited.
            For j = 0 To dt.Columns.Count - 1
                If dt.Columns(j).DataType.FullName = "System.Boolean" Then
                    lstCol.Add(dt.Columns(j).ColumnName)
                    ' Each Boolean column gets its text copy only once, and the copy takes over
                    ' the caption, as with LinkBox columns.
                    If dt.Columns("tmp" & dt.Columns(j).ColumnName) Is Nothing Then
                        'Duplicate text fields GcfInfo.DbSpalte
                        dt.Columns.Add("tmp" & dt.Columns(j).ColumnName)
                        dt.Columns("tmp" & dt.Columns(j).ColumnName).Caption = dt.Columns(j).Caption
                        dt.Columns(j).Caption = ""
                    End If
                End If
            Next

            Dim s As String
            'find value for every boolean column-name
            If lstCol.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    For Each s In lstCol
                        ' The text copy receives "Ja" or "Nein" while the Boolean column itself
                        ' keeps its value.
                        b = dr.GetBoolean(s, False, DataRowVersion.Default)
                        If Not b Then
                            value = "Nein"
                        Else
                            value = "Ja"
                        End If
                        dr.Item("tmp" & s) = value
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A handler reports the user's answer by setting yes.
    ''' </summary>
    Private Sub RaiseYesOrNoDialog(ByVal msg As String, ByRef yes As Boolean)
        RaiseEvent YesOrNoDialog(msg, yes)
    End Sub

    Private Sub RaiseShowMessage(ByVal msg As String)
        RaiseEvent ShowMessage(msg)
    End Sub

    Private Sub RaiseShowPrimKeyDlg(pDlgInfo As GcfDialogInfo, keyVal As String)
        RaiseEvent ShowPrimKeyDlg(pDlgInfo, keyVal)
    End Sub

    Public Sub RaiseAfterDialogClosed()
        RaiseEvent AfterDialogClosed()
    End Sub

    Public Structure DropTableInfo
        Public MainTabKeyColName As String 'Tabelle, auf welche in Funktion Grundkartei zugegriffen wird; z.B. Aktivitäten
        Public LinkTabName As String 'Tabelle, mit der eine Verbindung besteht und bei welcher ein Eintrag angefügt wird
        Public LinkTabKeyColName As String 'Primärschlüssel der LinkTab, z.B. Folgeaktivität, wenn finterher ausgewählt (z.B. in Dialog Anschlussaktivitäten)
        Public LinkTabColumns As List(Of GcfDialogInfo.Column) 'folgende Felder der LinkTab werden bei Unteraktivitäten übernommen; z.B. Akt
        Public LinkTabVisibleValue As String 'Text, welcher angehängt werden soll, z.B. --> Aktivität  --> oder (Aktivitäten-Ausschluss verursacht durch (aktivität fk)) [nicht verwendet]
        Public DropTyp As Integer 'Übernahme von Werten in Anschlussaktivitäten kann auch von einem Merkmal abhängig sein
        Public DropWidth As Integer 'Noch nicht mehr verwendet
    End Structure

End Class
End Namespace
