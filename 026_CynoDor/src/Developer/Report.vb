' Builds a temporary Access database that a report document reads, and loads that report file.
' Construction runs Init, which does the following in order: it deletes any old database file and
' exports the dialog's browse selections and the address configuration. It then exports link
' tables reached through LinkBox, DialogButton and DropTable controls, creating the index list
' from those exports. Last, it loads the report and closes the selection tables. CreateLinkTables
' and CreateIndizes share one ArrayList of "table;column" entries, which CreateIndizesTable turns
' into the Indizes table and real indexes.
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports CynoDor.Data.Access
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables.ILink
Imports CynoDor.Shared.Tools.InOut
Imports CynoDor.Data
Imports CynoDor.Project.Management.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CynoDor.Data.DataTools

Namespace Developer
Public Class Report
    Private ReadOnly _dbPath As String
    Private ReadOnly _fileName As String
    Private ReadOnly _showAll As Boolean
    Private ReadOnly _karteiBl As KarteiBL
    ''' <summary>
    ''' Passed to CreateBrowseTables in Init and then read by CreateLinkTables, CreateIndizes and
    ''' Clear.
    ''' </summary>
    Private _browseTableNames As List(Of KarteiBL.BrowseTable)
    Private ReadOnly _dataGis As IGisData
    Private _reportDoc As ReportDocument
    ''' <summary>
    ''' Key-column value that CreateIndizesPrepareArryList never turns into an index entry.
    ''' </summary>
    Const ConstLinkInfoObject As String = "<Object>"
    ''' <summary>
    ''' Ini key read by ReportGetDefaultFileName.
    ''' </summary>
    Public Const ConstReportfileKeyName As String = "ReportKarteikarte"


    Public Sub New(showAll As Boolean, fileName As String, karteiBL As KarteiBL)
        _showAll = showAll
        _fileName = fileName
        _karteiBl = karteiBL
        _dataGis = _karteiBl.DataGis
        ' For a dialog table "Baum" this gives "Baum_Report.mdb" in the user's temp folder, so
        ' each dialog table reuses one file name that Init deletes before writing.
        _dbPath = IO.Path.Combine(System.IO.Path.GetTempPath, _karteiBl.DlgInfo.Tabelle & "_Report.mdb")
        ' All export, indexing and report loading happens here, so a constructed instance is
        ' already complete.
        Init()
    End Sub

    ''' <summary>
    ''' Location of the generated database that the report reads its data from.
    ''' </summary>
    Public ReadOnly Property DbPath() As String
        Get
            Return _dbPath
        End Get
    End Property

    Public ReadOnly Property ReportDocument() As ReportDocument
        Get
            Return _reportDoc
        End Get
    End Property

    Public Shared Function ReportGetDefaultFileName(path As String, gcf As Gcf) As String
        ' Section is the application name from gcf and the default is an empty string, so a
        ' missing key yields "" rather than an error.
        Dim value = ApplicationInfo.GetInfo.Ini.GetString(gcf.AppName, ConstReportfileKeyName, "")

        Return value
    End Function

    Private Sub Init()
        Dim indArr As New ArrayList
        ' Deleting first means each export goes into a fresh file instead of adding to tables left
        ' from an earlier run.
        FileDelete(_dbPath)
        If _karteiBl.CreateBrowseTables("Report", _showAll, _browseTableNames, True, True) Then
            For Each tmpBt As KarteiBL.BrowseTable In _browseTableNames
                ' The selection is exported under its base table name, so the report sees the
                ' ordinary table names.
                _dataGis.Table(tmpBt.SelName).Export2Mdb(_dbPath, tmpBt.BaseName)
                ' When HasChanged reports edits on the base table, Rollback and then Commit are
                ' called on it before moving on.
                If _dataGis.Table(tmpBt.BaseName).HasChanged Then
                    _dataGis.Table(tmpBt.BaseName).Rollback()
                    _dataGis.Table(tmpBt.BaseName).Commit()
                End If
            Next
        End If
        ' The address settings go out under the name "Adressenangaben" only when the table opens.
        If _dataGis.Table("cfg_Adresse").Open Then
            _dataGis.Table("cfg_Adresse").Export2Mdb(_dbPath, "Adressenangaben")
        End If
        ' The database object is only used for CreateIndizesTable, which runs after
        ' CreateLinkTables has exported its tables into the same file.
        Dim db = New AccDatabase(New AccSettings(_dbPath))

        CreateLinkTables(indArr)
        CreateIndizes(db, indArr)
        LoadReportDocument()
        Clear()
    End Sub

    Private Sub CreateLinkTables(ByRef indArr As ArrayList)
        Dim cds = _karteiBl.Gcf.GetDialogInfos()
        For Each cd In cds
            Dim dlgInfo = cd
            ' The copy in dlgInfo is what the lambda captures; only dialogs whose table was
            ' exported as a browse table get link tables.
            If _browseTableNames.Any(Function(tmpBt) tmpBt.BaseName = dlgInfo.Tabelle) Then
                Dim temp As String

                Dim contInfos As GcfControlInfo() = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.Id, "LinkBox")
                If contInfos IsNot Nothing Then
                    For i As Integer = 0 To contInfos.Length - 1
                        temp = contInfos(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.nummer)
                        ' The control's "nummer" item is the link id; CInt throws on text that is
                        ' not numeric.
                        Dim lnkId = CInt(temp)
                        Dim lnkInfos = _karteiBl.Gcf.LinkBL.GetLinkInfos(lnkId, dlgInfo.Tabelle)
                        ' Only a link that resolves to exactly one LinkInfo is exported;
                        ' multi-step links are skipped.
                        If lnkInfos IsNot Nothing AndAlso lnkInfos.Length = 1 Then
                            Dim tmpBr As New KarteiBL.BrowseTable("", dlgInfo.Tabelle)
                            _dataGis.CreateTempTable(tmpBr.SelName, "tmpLinktabelle", lnkInfos)
                            temp = lnkInfos(0).VonTab & ";" & lnkInfos(0).VonTabKey
                            If Not indArr.Contains(temp) Then indArr.Add(temp)
                            ' & binds looser than +, so i + 1 is summed first: for NachTab "Foto",
                            ' key "FotoId" and i = 0 the entry is "Foto_Linktabelle1;FotoId",
                            ' matching the exported name on the next lines.
                            temp = lnkInfos(0).NachTab & "_Linktabelle" & i + 1 & ";" & lnkInfos(0).NachTabKey
                            If Not indArr.Contains(temp) Then indArr.Add(temp)
                            _dataGis.Table("tmpLinktabelle").Export2Mdb(_dbPath, lnkInfos(0).NachTab & "_Linktabelle" & i + 1)
                            ' The temp table is closed so the next control can rebuild
                            ' "tmpLinktabelle" from scratch.
                            _dataGis.Table("tmpLinktabelle").Close()
                        End If
                    Next
                End If
                contInfos = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.Id, "DialogButton")
                If contInfos IsNot Nothing Then
                    For i = 0 To contInfos.Length - 1
                        temp = contInfos(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.nummer)
                        Dim lnkId = CInt(temp)
                        Dim lnkInfos = _karteiBl.Gcf.LinkBL.GetLinkInfos(lnkId, dlgInfo.Tabelle)
                        If lnkInfos IsNot Nothing AndAlso lnkInfos.Length = 1 Then
                            Dim tmpBr As New KarteiBL.BrowseTable("", dlgInfo.Tabelle)
                            _dataGis.CreateTempTable(tmpBr.SelName, "tmpDialogButton", lnkInfos)
                            temp = lnkInfos(0).VonTab & ";" & lnkInfos(0).VonTabKey
                            If Not indArr.Contains(temp) Then indArr.Add(temp)
                            ' DialogButton tables are named after the target table and the source
                            ' key, e.g. "Person" with "PersId" gives "Person_PersId".
                            temp = lnkInfos(0).NachTab & "_" & lnkInfos(0).VonTabKey & ";" & lnkInfos(0).NachTabKey
                            If Not indArr.Contains(temp) Then indArr.Add(temp)
                            _dataGis.Table("tmpDialogButton").Export2Mdb(_dbPath, lnkInfos(0).NachTab & "_" & lnkInfos(0).VonTabKey)
                            _dataGis.Table("tmpDialogButton").Close()
                        End If
                    Next
                End If
                contInfos = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.Id, "DialogButton")
                If contInfos IsNot Nothing Then
                    For i = 0 To contInfos.Length - 1
                        temp = contInfos(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.nummer)
                        Dim lnkId = CInt(temp)
                        Dim lnkInfos = _karteiBl.Gcf.LinkBL.GetLinkInfos(lnkId, dlgInfo.Tabelle)
                        ' The block above has exported these tables already: one it has listed for
                        ' an index is not built and exported a second time under the same name.
                        If lnkInfos IsNot Nothing AndAlso lnkInfos.Length = 1 AndAlso Not indArr.Contains(lnkInfos(0).NachTab & "_" & lnkInfos(0).VonTabKey & ";" & lnkInfos(0).NachTabKey) Then
                            Dim tmpBr As New KarteiBL.BrowseTable("", dlgInfo.Tabelle)
                            _dataGis.CreateTempTable(tmpBr.SelName, "tmpDialogButton", lnkInfos)
                            temp = lnkInfos(0).VonTab & ";" & lnkInfos(0).VonTabKey
                            If Not indArr.Contains(temp) Then indArr.Add(temp)
                            temp = lnkInfos(0).NachTab & "_" & lnkInfos(0).VonTabKey & ";" & lnkInfos(0).NachTabKey
                            If Not indArr.Contains(temp) Then indArr.Add(temp)
                            _dataGis.Table("tmpDialogButton").Export2Mdb(_dbPath, lnkInfos(0).NachTab & "_" & lnkInfos(0).VonTabKey)
                            _dataGis.Table("tmpDialogButton").Close()
                        End If
                    Next
                End If
                contInfos = _karteiBl.Gcf.GetControlInfosByTyp(dlgInfo.Id, "DropTable")
                If contInfos IsNot Nothing Then
                    For Each controlInfo As GcfControlInfo In contInfos
                        ' The drop-table settings supply the link table name and the key columns
                        ' on both sides.
                        Dim dropInf = _karteiBl.GetDropTableInfo(controlInfo)
                        Dim tmp = dropInf.LinkTabName & "_LinkListe" & ";" & dropInf.LinkTabKeyColName
                        If Not indArr.Contains(tmp) Then indArr.Add(tmp)
                        tmp = dlgInfo.Tabelle & ";" & dropInf.MainTabKeyColName
                        If Not indArr.Contains(tmp) Then indArr.Add(tmp)
                        Dim lnktab = dropInf.LinkTabName
                        ' The link table is exported whole under "<name>_LinkListe", not filtered
                        ' through a temp table as the other two control kinds are.
                        _dataGis.Table(lnktab).Export2Mdb(_dbPath, lnktab & "_LinkListe")
                    Next
                End If
            End If
        Next
    End Sub

    Private Sub CreateIndizes(dBase As IDatabase, ByRef indArr As ArrayList)
        Dim lnkInfArr = New List(Of LinkInfo())
        ' The main dialog table's key column is indexed whenever one is configured.
        If _karteiBl.DlgInfo.Schluesselspalte <> "" Then
            Dim llnkeyStr = _karteiBl.DlgInfo.Tabelle & ";" & _karteiBl.DlgInfo.Schluesselspalte
            If Not indArr.Contains(llnkeyStr) Then indArr.Add(llnkeyStr)
        End If

        For Each tmpBt As KarteiBL.BrowseTable In _browseTableNames
            For Each link As String In _karteiBl.Gcf.LinkBL.GetForwardLinkedTables(tmpBt.BaseName)
                Dim lnkInfos = _karteiBl.Gcf.LinkBL.GetForwardLinkInfos(tmpBt.BaseName, link)
                ' Only forward links with a single LinkInfo step produce index entries, matching
                ' the rule in CreateLinkTables.
                If lnkInfos Is Nothing OrElse lnkInfos.GetLength(0) > 1 Then
                    Continue For
                End If
                CreateIndizesPrepareArryList(lnkInfos, indArr)
            Next
        Next
        ' Adds the LinkInfo arrays gathered from the dialog's controls to lnkInfArr; any Nothing
        ' entries are skipped below.
        _karteiBl.GetLinkInfoFromControls(lnkInfArr)

        If lnkInfArr IsNot Nothing Then
            For Each contLinkInfos In lnkInfArr
                If contLinkInfos IsNot Nothing Then CreateIndizesPrepareArryList(contLinkInfos, indArr)
            Next
        End If

        ' With no entries the Indizes table is not created at all.
        If indArr.Count > 0 Then CreateIndizesTable(dBase, indArr)
    End Sub

    Private Sub CreateIndizesPrepareArryList(lnkInfos As IEnumerable(Of LinkInfo), ByRef indArr As ArrayList)
        For Each lnkInfo As LinkInfo In lnkInfos
            Dim indexString As String
            ' Empty keys, the "<Object>" marker and spatial links give no column to index, so they
            ' are left out.
            If lnkInfo.NachTabKey.IsNotEmpty AndAlso lnkInfo.NachTabKey <> ConstLinkInfoObject AndAlso Not lnkInfo.IsSpatial Then
                indexString = lnkInfo.NachTab & ";" & lnkInfo.NachTabKey
                If Not Me.ArrayListContains(indexString, indArr) Then indArr.Add(indexString)
            End If

            If lnkInfo.VonTabKey.IsNotEmpty AndAlso lnkInfo.VonTabKey <> ConstLinkInfoObject AndAlso Not lnkInfo.IsSpatial Then
                indexString = lnkInfo.VonTab & ";" & lnkInfo.VonTabKey
                If Not Me.ArrayListContains(indexString, indArr) Then indArr.Add(indexString)
            End If
        Next
    End Sub

    Private Function ArrayListContains(value As String, list As ArrayList) As Boolean
        ' Unlike the plain Contains calls in CreateLinkTables, this also matches items through
        ' IsEqual with True, so an entry differing only in letter case counts as present.
        Return list.Contains(value) OrElse list.Cast(Of Object)().Any(Function(item) item.ToString().IsEqual(value, True))
    End Function

    ''' <summary>
    ''' Each entry is recorded as a row for the report and also becomes a real index in the
    ''' database.
    ''' </summary>
    Private Sub CreateIndizesTable(dBase As IDatabase, indArr As IEnumerable)
        Dim ti As New TableInfo
        ti.TableName = "Indizes"
        ti.ColumnInfos.Add(New ColumnInfo With {.ColumnName = "Tabelle", .ColumnSize = 50, .DataTypeFullName = GetType([String]).FullName})
        ti.ColumnInfos.Add(New ColumnInfo With {.ColumnName = "IndexFeld", .ColumnSize = 50, .DataTypeFullName = GetType([String]).FullName})
        dBase.CreateTable(ti)

        For Each ind In indArr
            Dim indstr As String = CStr(ind)
            ' An entry "Baum;BaumId" splits into table "Baum" and column "BaumId"; an entry
            ' without ";" makes tmparr(1) throw.
            Dim tmparr As String() = indstr.Split(";"c)
            dBase.ExecuteNonQuery(String.Format("INSERT INTO [Indizes] (Tabelle, IndexFeld) VALUES ({0}, {1})", _
                                   dBase.Hq(tmparr(0)), dBase.Hq(tmparr(1))))
            ' "Baum;BaumId" yields CREATE INDEX [ix_BaumId] ON [Baum] ([BaumId]); closing brackets
            ' are doubled so names stay inside the bracketed identifiers.
            dBase.ExecuteNonQuery(String.Format("CREATE INDEX [ix_{0}] ON [{1}] ([{2}])", tmparr(1).Replace("]", "]]"), tmparr(0).Replace("]", "]]"), tmparr(1).Replace("]", "]]")))
        Next
    End Sub

    Private Sub LoadReportDocument()
        _reportDoc = New ReportDocument()
        ' Loads the report file named at construction; its data comes from the database built
        ' above.
        _reportDoc.Load(_fileName)
    End Sub

    Private Sub Clear()
        ' Closes every selection table that Init exported.
        For Each selTab As KarteiBL.BrowseTable In _browseTableNames
            _dataGis.Table(selTab.SelName).Close()
        Next
    End Sub
End Class
End Namespace
