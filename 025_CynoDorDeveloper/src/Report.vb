' Builds a temporary Access database from the records of a card-file dialog's tables and loads a
' Crystal Reports document from a file. The constructor does all the work through Init. Init
' deletes the old database and exports each browse selection under its base table name. It then
' exports the link, dialog-button and drop tables tied to those dialogs, writes every collected
' "Table;Column" entry into an "Indizes" table with a matching index, loads the report and closes
' the selections. One ArrayList of entries is passed through these steps, and the order of the
' calls in Init is required. Callers then read DbPath and ReportDocument.
Imports MapInfo
Imports CynoDor.Data
Imports CynoDor.Gis
Imports CynoDor.Data.Access
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Contracts.Developer

Public Class Report
#Region "Deklarationen"
    ''' <summary>
    ''' Path of the database in the temp folder, named after the dialog's table plus "_Report.mdb".
    ''' For example, table "Baum" gives "&lt;temp&gt;\Baum_Report.mdb", so a new Report on the same
    ''' table deletes and rebuilds that file.
    ''' </summary>
    Private ReadOnly _dbPath As String
    Private ReadOnly _fileName As String
    Private ReadOnly _showAll As Boolean
    Private ReadOnly _karteiBl As KarteiBL
    ''' <summary>
    ''' Filled by CreateBrowseTables in Init. Each entry pairs a selection table (SelName) with its
    ''' base table (BaseName), and BaseName is the name the selection gets in the Access file.
    ''' </summary>
    Private _browseTableNames As List(Of KarteiBL.BrowseTable)
    Private ReadOnly _dataGis As IGisData
    Private _reportDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
    ''' <summary>
    ''' Link key value that names no column; CreateIndizesPrepareArryList builds no index entry for
    ''' it.
    ''' </summary>
    Private Const ConstLinkInfoObject As String = "<Object>"
    ''' <summary>
    ''' INI key under which the report file name is stored in the application's section.
    ''' </summary>
    Public Const ConstReportfileKeyName As String = "ReportKarteikarte"
#End Region

    ''' <summary>
    ''' All building happens here: when New returns, the Access file is filled and indexed and the
    ''' report is loaded, and any failure in Init surfaces from New.
    ''' </summary>
    Public Sub New(showAll As Boolean, fileName As String, karteiBL As KarteiBL)
        _showAll = showAll
        _fileName = fileName
        _karteiBl = karteiBL
        _dataGis = _karteiBl.DataGis
        _dbPath = IO.Path.Combine(IO.Path.GetTempPath(), _karteiBl.DlgInfo.Tabelle + "_Report.mdb")
        Init()
    End Sub


#Region "Initalisierung"
    Public ReadOnly Property DbPath As String
        Get
            Return _dbPath
        End Get
    End Property
    ''' <summary>
    ''' Reads the report file name from the INI section named by gcf.AppName, with an empty string
    ''' passed as the fallback value.
    ''' </summary>
    Public Shared Function ReportGetDefaultFileName(path As String, gcf As Gcf) As String
        Return Globals.Info.Ini.GetString(gcf.AppName, ConstReportfileKeyName, "")
    End Function
    Private Sub Init()
        Dim indArr As New ArrayList
        ' Deletes any earlier file first, so every export below writes into a fresh database.
        CynoDor.Shared.Tools.InOut.FileDelete(_dbPath)
        If _karteiBl.CreateBrowseTables("Report", _showAll, _browseTableNames, True, True) Then
            For Each tmpBt As KarteiBL.BrowseTable In _browseTableNames
                ' Each selection is written under its base table's name, so the entries in the
                ' Indizes table refer to base names.
                _dataGis.Table(tmpBt.SelName).Export2Mdb(_dbPath, tmpBt.BaseName)
                ' Pending edits on the base table are rolled back and then committed, which leaves
                ' the table with no open changes after the browse tables were built.
                If _dataGis.Table(tmpBt.BaseName).HasChanged Then
                    _dataGis.Table(tmpBt.BaseName).Rollback()
                    _dataGis.Table(tmpBt.BaseName).Commit()
                End If
            Next
        End If
        ' Opened only after the exports, and used only to build the Indizes table and its indexes.
        Dim dBase As New AccDatabase(New AccSettings(_dbPath))
        ' CreateLinkTables must run before CreateIndizes. It exports the link tables and adds
        ' their key columns to indArr, which CreateIndizes extends and then turns into indexes.
        CreateLinkTables(indArr)
        CreateIndizes(dBase, indArr)
        LoadReportDocument()
        ' The selections stay open until this point because CreateLinkTables builds its temp
        ' tables from them by name.
        Clear()
    End Sub
    ''' <summary>
    ''' Handles only dialogs whose table is among the browse tables and covers LinkBox, DialogButton
    ''' and DropTable controls. A link is exported only when GetLinkInfos returns exactly one
    ''' LinkInfo; other links are passed over. Every entry added has the form "Table;Column".
    ''' </summary>
    Private Sub CreateLinkTables(ByRef indArr As ArrayList)
        Dim dlgInfos As List(Of GcfDialogInfo) = _karteiBl.Gcf.GetDialogInfos()
        For Each dlgInfo As GcfDialogInfo In dlgInfos
            If _browseTableNames.Any(Function(tmpBt) tmpBt.BaseName = dlgInfo.Tabelle) Then
                Dim ctrListe As List(Of IGcfControlInfo) = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.ID, "LinkBox")
                If Not ctrListe Is Nothing Then
                    For i As Integer = 0 To ctrListe.Count - 1
                        Dim value As String = ctrListe(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.cItemLinkGcfID)
                        ' The control's link ID must be numeric text; otherwise CInt throws and
                        ' the constructor fails.
                        Dim linkGcfId As Integer = CInt(value)
                        Dim lnkInfos As Tables.ILink.LinkInfo()
                        lnkInfos = _karteiBl.Gcf.LinkBL.GetLinkInfos(linkGcfId, dlgInfo.Tabelle)
                        If Not lnkInfos Is Nothing AndAlso lnkInfos.Length = 1 Then
                            ' The BrowseTable is created only to derive the selection name of the
                            ' dialog table, and that name is passed to CreateTempTable.
                            Dim bt As New KarteiBL.BrowseTable("", dlgInfo.Tabelle)
                            Dim tmpTab As IGisData.ITable = _dataGis.CreateTempTable(bt.SelName, "tmpLinktabelle", lnkInfos)

                            value = lnkInfos(0).VonTab + ";" + lnkInfos(0).VonTabKey
                            If Not indArr.Contains(value) Then
                                indArr.Add(value)
                            End If
                            ' The copy is numbered by control position starting at 1. For example,
                            ' the second LinkBox pointing to "Strasse" yields
                            ' "Strasse_Linktabelle2", and NachTabKey is indexed on that copy.
                            value = lnkInfos(0).NachTab + "_Linktabelle" + CStr(i + 1) + ";" + lnkInfos(0).NachTabKey
                            If Not indArr.Contains(value) Then
                                indArr.Add(value)
                            End If
                            tmpTab.Export2Mdb(_dbPath, lnkInfos(0).NachTab + "_Linktabelle" + CStr(i + 1))
                            tmpTab.Close()
                        End If
                    Next
                End If

                ' Dialogbutton-Tabellen
                ctrListe = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.ID, "DialogButton")
                If Not ctrListe Is Nothing Then
                    For i As Integer = 0 To ctrListe.Count - 1
                        Dim value As String = ctrListe(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.cItemLinkGcfID)
                        Dim linkGcfId As Integer = CInt(value)
                        Dim lnkInfos As Tables.ILink.LinkInfo()
                        lnkInfos = _karteiBl.Gcf.LinkBL.GetLinkInfos(linkGcfId, dlgInfo.Tabelle)
                        If Not lnkInfos Is Nothing AndAlso lnkInfos.Length = 1 Then
                            Dim bt As New KarteiBL.BrowseTable("", dlgInfo.Tabelle)
                            Dim tmpTab As IGisData.ITable = _dataGis.CreateTempTable(bt.SelName, "tmpDialogButton", lnkInfos)

                            value = String.Format("{0};{1}", lnkInfos(0).VonTab, lnkInfos(0).VonTabKey)
                            If Not indArr.Contains(value) Then
                                indArr.Add(value)
                            End If
                            ' Dialog-button copies are named by target table and source key. For
                            ' example, "Person" with VonTabKey "PersNr" gives "Person_PersNr".
                            value = lnkInfos(0).NachTab + "_" + lnkInfos(0).VonTabKey + ";" + lnkInfos(0).NachTabKey
                            If Not indArr.Contains(value) Then
                                indArr.Add(value)
                            End If
                            tmpTab.Export2Mdb(_dbPath, lnkInfos(0).NachTab + "_" + lnkInfos(0).VonTabKey)
                            tmpTab.Close()
                        End If
                    Next
                End If

                'Dialogbutton-Tabellen
                ctrListe = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.ID, "DialogButton")
                If Not ctrListe Is Nothing Then
                    For i As Integer = 0 To ctrListe.Count - 1
                        Dim value As String = ctrListe(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.cItemLinkGcfID)
                        Dim linkGcfId As Integer = CInt(value)
                        Dim lnkInfos As Tables.ILink.LinkInfo()
                        lnkInfos = _karteiBl.Gcf.LinkBL.GetLinkInfos(linkGcfId, dlgInfo.Tabelle)
                        ' The block above has exported these tables already: one it has listed for
                        ' an index is not built and exported a second time under the same name.
                        If Not lnkInfos Is Nothing AndAlso lnkInfos.Length = 1 AndAlso Not indArr.Contains(lnkInfos(0).NachTab + "_" + lnkInfos(0).VonTabKey + ";" + lnkInfos(0).NachTabKey) Then
                            Dim bt As New KarteiBL.BrowseTable("", dlgInfo.Tabelle)
                            Dim tmpTab As IGisData.ITable = _dataGis.CreateTempTable(bt.SelName, "tmpDialogButton", lnkInfos)

                            value = lnkInfos(0).VonTab + ";" + lnkInfos(0).VonTabKey
                            If Not indArr.Contains(value) Then
                                indArr.Add(value)
                            End If
                            value = lnkInfos(0).NachTab + "_" + lnkInfos(0).VonTabKey + ";" + lnkInfos(0).NachTabKey
                            If Not indArr.Contains(value) Then
                                indArr.Add(value)
                            End If
                            tmpTab.Export2Mdb(_dbPath, lnkInfos(0).NachTab + "_" + lnkInfos(0).VonTabKey)
                            tmpTab.Close()
                        End If
                    Next
                End If


                ' Drop-Tabellen
                ctrListe = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.ID, "DropTable")
                If Not ctrListe Is Nothing Then
                    For Each dcInfo As IGcfControlInfo In ctrListe
                        ' The whole link table is exported as "<LinkTabName>_LinkListe", not a
                        ' selection of it. Both its key column and the main table's key column are
                        ' listed for indexing.
                        Dim tmpInfo As KarteiBL.DropTableInfo = _karteiBl.GetDropTableInfo(dcInfo)
                        Dim value As String = tmpInfo.LinkTabName + "_LinkListe;" + tmpInfo.LinkTabKeyColName
                        If Not indArr.Contains(value) Then
                            indArr.Add(value)
                        End If
                        value = dlgInfo.Tabelle + ";" + tmpInfo.MainTabKeyColName
                        If Not indArr.Contains(value) Then
                            indArr.Add(value)
                        End If

                        Dim tmpTabName As String = tmpInfo.LinkTabName
                        _dataGis.Table(tmpTabName).Export2Mdb(_dbPath, tmpTabName + "_LinkListe")
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds the dialog's key column when one is set, then the keys of forward links from each
    ''' browse table, then the keys of all links found in the controls. The Indizes table is created
    ''' only when at least one entry exists.
    ''' </summary>
    Private Sub CreateIndizes(dBase As IDatabase, ByRef indArr As ArrayList)

        If _karteiBl.DlgInfo.Schluesselspalte <> "" Then
            Dim value As String = _karteiBl.DlgInfo.Tabelle + ";" + _karteiBl.DlgInfo.Schluesselspalte
            If Not indArr.Contains(value) Then
                indArr.Add(value)
            End If
        End If


        For Each tmpBt As KarteiBL.BrowseTable In _browseTableNames

            For Each tabName As String In _karteiBl.Gcf.LinkBL.GetForwardLinkedTables(tmpBt.BaseName)
                Dim lnkInfos As Tables.ILink.LinkInfo() = _karteiBl.Gcf.LinkBL.GetForwardLinkInfos(tmpBt.BaseName, tabName)
                ' Only forward links made of at most one LinkInfo pass. An empty array passes but
                ' adds nothing.
                If lnkInfos IsNot Nothing AndAlso lnkInfos.GetLength(0) <= 1 Then
                    CreateIndizesPrepareArryList(lnkInfos, indArr)
                End If
            Next
        Next

        ' Verlinkungen
        Dim LinkInfosAll As New List(Of Tables.ILink.LinkInfo())
        _karteiBl.GetLinkInfoFromControls(LinkInfosAll)
        If Not LinkInfosAll Is Nothing Then
            For Each lnkInfos As Tables.ILink.LinkInfo() In LinkInfosAll
                If Not lnkInfos Is Nothing Then
                    CreateIndizesPrepareArryList(lnkInfos, indArr)
                End If
            Next
        End If

        If indArr.Count > 0 Then
            CreateIndizesTable(dBase, indArr)
        End If
    End Sub
    ''' <summary>
    ''' Each LinkInfo yields up to two entries, one for the target side and one for the source side.
    ''' A side is skipped when its key is empty, equals "&lt;Object&gt;", or the link is spatial.
    ''' </summary>
    Private Sub CreateIndizesPrepareArryList(lnkInfos As IEnumerable(Of Tables.ILink.LinkInfo), ByRef indArr As ArrayList)
        For Each lnkInfo As Tables.ILink.LinkInfo In lnkInfos
            If lnkInfo.NachTabKey.IsNotEmpty Then
                If lnkInfo.NachTabKey <> ConstLinkInfoObject AndAlso lnkInfo.IsSpatial = False Then
                    Dim value As String = lnkInfo.NachTab + ";" + lnkInfo.NachTabKey
                    If Not ArrayListContains(value, indArr) Then
                        indArr.Add(value)
                    End If
                End If
            End If
            If lnkInfo.VonTabKey.IsNotEmpty Then
                If lnkInfo.VonTabKey <> ConstLinkInfoObject AndAlso lnkInfo.IsSpatial = False Then
                    Dim value As String = lnkInfo.VonTab + ";" + lnkInfo.VonTabKey
                    If Not ArrayListContains(value, indArr) Then
                        indArr.Add(value)
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Tries an exact match through ArrayList.Contains first. Failing that, it compares each item's
    ''' text with IsEqual, passing True as its second argument.
    ''' </summary>
    Private Function ArrayListContains(value As String, list As ArrayList) As Boolean
        If list.Contains(value) Then
            Return True
        Else
            Return list.Cast(Of Object).Any(Function(item As Object) item.ToString.IsEqual(value, True))

        End If
    End Function
    ''' <summary>
    ''' Creates "Indizes" with two text columns of 50 characters each. For every entry it inserts a
    ''' row and creates an index; for example, "Person;PersNr" gives the row (Person, PersNr) and
    ''' CREATE INDEX [ix_PersNr] ON [Person] ([PersNr]).
    ''' </summary>
    Private Sub CreateIndizesTable(dBase As IDatabase, indArr As IEnumerable)
        Dim tabInfo As DataTools.TableInfo = New DataTools.TableInfo
        tabInfo.TableName = "Indizes"

        Dim colInfo As DataTools.ColumnInfo = New DataTools.ColumnInfo
        colInfo.ColumnName = "Tabelle"
        colInfo.ColumnSize = 50
        colInfo.DataTypeFullName = GetType(String).FullName
        tabInfo.ColumnInfos.Add(colInfo)

        colInfo = New DataTools.ColumnInfo
        colInfo.ColumnName = "IndexFeld"
        colInfo.ColumnSize = 50
        colInfo.DataTypeFullName = GetType(String).FullName
        tabInfo.ColumnInfos.Add(colInfo)

        dBase.CreateTable(tabInfo)

        For Each tmp As String In indArr
            ' Every entry built in this class joins the table and the column with one ';', so part
            ' 0 is the table and part 1 the column.
            Dim value() As String = tmp.Split(";"c)

            dBase.ExecuteNonQuery($"INSERT INTO [Indizes] (Tabelle, IndexFeld) VALUES ({dBase.Hq(value(0))}, {dBase.Hq(value(1))})")
            ' Closing brackets in names are doubled so that bracket-quoted identifiers stay
            ' intact. The index is named after the column only, so the same column on two tables
            ' gets the same index name on each table.
            dBase.ExecuteNonQuery($"CREATE INDEX [ix_{value(1).Replace("]", "]]")}] ON [{value(0).Replace("]", "]]")}] ([{value(1).Replace("]", "]]")}])")
        Next
    End Sub
    Private Sub LoadReportDocument()
        _reportDoc = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
        ' Loads the report file given to the constructor. A missing or unreadable file makes Load
        ' throw after the Access file has already been built.
        _reportDoc.Load(_fileName)
    End Sub
    Private Sub Clear()
        For Each Item As KarteiBL.BrowseTable In _browseTableNames
            ' Closes each selection created by CreateBrowseTables in Init.
            _dataGis.Table(Item.SelName).Close()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Loaded once in the constructor; every read returns that same instance.
    ''' </summary>
    Public ReadOnly Property ReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Get
            Return _reportDoc
        End Get
    End Property

End Class
