' Exports the dialog's browse tables, its link tables and a list of indexable columns into a
' temporary Access database for a reporting tool. MapAndReport is built around a KarteiBL, takes
' its GIS data layer, and derives the target .mdb path from the dialog's table name. Export drives
' the sequence: it deletes any earlier file and lets KarteiBL fill the browse-table list. It then
' copies each selection into the file. CreateLinkTables and CreateIndizes gather "table;column"
' pairs in one shared list, which CreateIndizesTable writes as an Indizes table and real indexes.
' Clear finally closes the selections, so every other step depends on _browseTableNames having
' been filled first.
Imports System.Data.OleDb
Imports System.IO
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data.Access
Imports CynoDor.Data.DataTools
Imports CynoDor.Common
Imports CynoDor.Contracts.System
Imports CynoDor.Gis
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared.Tools
Imports CynoDor.Shared
Imports CynoDor.Common.CommonDialogs
Imports CynoDor.Win.Dialog


Partial Public Class KarteiBL
    Implements IKarteiBl

#Region "Helper Class"

    ''' <summary>
    ''' Struktur zum sichern der Daten der Verknüpfung (Linkbox) mit einem Editor
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure TableLink
        Friend IsMultieditor As Boolean
        Friend Linkinfo() As ILink.LinkInfo
    End Structure

    Private Enum AppLockSender
        InitBL
        FetchRec
        SaveData
        DialogBox
    End Enum

    Private Structure UpdateKeyColumnsStructure
        Public TabName As String
        Public KeyCol As String
        Public OldKeyValue As String
        Public NewKeyValue As String
    End Structure

    ''' <summary>
    ''' Describes one DropTable control; CreateLinkTables uses LinkTabName, LinkTabKeyColName and
    ''' MainTabKeyColName to export the control's link list and to record its two index pairs.
    ''' </summary>
    Public Structure DropTableInfo
        Public MainTabKeyColName As String
        Public LinkTabName As String
        Public LinkTabKeyColName As String
        Public LinkTabColumns As List(Of GcfDialogInfo.Column)
        Public LinkTabVisibleValue As String
        Public DropTyp As Integer
        Public DropWidth As Integer
    End Structure

    Public Structure HelpFileStruct
        Public FileName As String
        Public TopicId As Integer
        Public HelpDirectory As String
        Public Version As Integer
    End Structure

    Public Structure PrintInfo
        Public DataTbl As DataTable
        Public SourceSelName As String
    End Structure

    Private Enum DialogBoxHandlerType As Byte
        GetSubKarteiBL
        IndexChangedWithSelection
        IndexChangedNoSelection
    End Enum

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Signatures of the events through which KarteiBL asks its host to act; the ByRef parameters
    ''' (closed, hasChanged, yes, arrLinkInfos) let the handler pass a result back to the raiser.
    ''' </summary>
    Public Delegate Sub AlterTabBoxPageTitleEventEventHandler(ByVal tabBoxId As Long, ByVal tabBoxPageId As Long, ByVal text As String)
    Public Delegate Sub CleanUpInnerDialogEventHandler(ByVal ctrlId As Long)
    Public Delegate Sub CloseDialogEventHandler(ByRef closed As Boolean)
    Public Delegate Sub DataHasChangedEventHandler(ByRef hasChanged As Boolean)
    Public Delegate Sub DataPositionChangedEventHandler(ByVal currentDataPosition As Int32)
    Friend Delegate Sub GetLinkInfosEventHandler(ByRef arrLinkInfos As List(Of ILink.LinkInfo()))
    Public Delegate Sub RefreshDataEventHandler(ByVal ctrlId As Long)
    Public Delegate Sub RefreshInnerDialogEventHandler(ByVal ctrlId As Long, ByVal subKarteiBL As KarteiBL)
    Protected Delegate Sub RefreshSubSelectionEventHandler()
    Public Delegate Sub RunMapBasicAutokarteiEventHandler()
    Public Delegate Sub SaveInnerDialogEventHandler(ByVal ctrlId As Long)
    Public Delegate Sub SaveOuterDialogEventHandler()
    Public Delegate Sub SetControlFocusEventEventHandler(ByVal ctrlId As Long)
    Public Delegate Sub SetControlReadOnlyEventEventHandler(ByVal ctrlId As Long, ByVal vReadonly As Boolean)
    Public Delegate Sub SetControlVisibleEventEventHandler(ByVal ctrlId As Long, ByVal visible As Boolean)
    Public Delegate Sub SetDialogTitleEventHandler(ByVal dialogId As Int32, ByVal value As String, ByVal replace As Boolean)
    Public Delegate Sub ShowMessageEventHandler(ByVal msg As String)
    Public Delegate Sub ShowPictureEventHandler(ByVal ctrlId As Long, ByVal fileName As String)
    Public Delegate Sub ShowPrimKeyDlgEventHandler(valDlgInfo As GcfDialogInfo, keyVal As String)
    Public Delegate Sub ShowSubDialogEventHandler(ByVal ctrlId As Long, ByVal subBL As KarteiBL)
    Public Delegate Sub YesOrNoDialogEventHandler(ByVal msg As String, ByRef yes As Boolean)

#End Region

End Class

Public Class MapAndReport
    ''' <summary>
    ''' Passed unchanged to CreateBrowseTables as its show-all flag.
    ''' </summary>
    Private ReadOnly _showAll As Boolean
    Private ReadOnly _karteiBl As KarteiBL
    ''' <summary>
    ''' Filled ByRef by CreateBrowseTables inside Export; each entry pairs a selection name with its
    ''' base table name, and CreateLinkTables, CreateIndizes and Clear all iterate it afterwards.
    ''' </summary>
    Private _browseTableNames As List(Of KarteiBL.BrowseTable)
    Private ReadOnly _dataGis As IGisData
    ''' <summary>
    ''' Key value marking an object link rather than a column; such keys are kept out of the index
    ''' list.
    ''' </summary>
    Private Const ConstLinkInfoObject As String = "<Object>"
    ''' <summary>
    ''' Set by the constructor but writable, so a caller can redirect the output before Export,
    ''' which deletes whatever file is at this path.
    ''' </summary>
    Public Property DbPath As String

    Public Sub New(showAll As Boolean, karteiBL As KarteiBL)
        _showAll = showAll
        _karteiBl = karteiBL
        _dataGis = _karteiBl.DataGis
        ' Example: dialog table "Strassen" gives <temp folder>\Strassen_Report.mdb, so a second
        ' export for the same table reuses and replaces the same file.
        DbPath = Path.Combine(Path.GetTempPath(), $"{_karteiBl.DlgInfo.Tabelle}_Report.mdb")
    End Sub

    Public Sub Export()
        ' Starting from a fresh file keeps tables and the Indizes table from an earlier export out
        ' of this one; every Export2Mdb call below writes into this path.
        CynoDor.Shared.Tools.InOut.FileDelete(DbPath)
        ' When this returns False, no browse table is exported, but the group table, link tables
        ' and indexes are still processed.
        If _karteiBl.CreateBrowseTables("Report", _showAll, _browseTableNames, True, True) Then

            ' Export Data
            For Each browseTbl As KarteiBL.BrowseTable In _browseTableNames
                ' The selection is written under the base table name, so the report sees the
                ' original table names rather than selection names.
                _dataGis.Table(browseTbl.SelName).Export2Mdb(DbPath, browseTbl.BaseName)
                ' Pending edits on the base table are rolled back and the table committed, so the
                ' export leaves it with no outstanding changes.
                If _dataGis.Table(browseTbl.BaseName).HasChanged Then
                    _dataGis.Table(browseTbl.BaseName).Rollback()
                    _dataGis.Table(browseTbl.BaseName).Commit()
                End If
            Next
        End If

        If _dataGis.Table("gmGroupTable").Open Then    ' Check ob Tabelle überhaupt offen ist
            _dataGis.Table("gmGroupTable").Export2Mdb(DbPath, "gmGroupTable")
        End If

        ' Opened on the file the exports just produced; it is used only to create the Indizes
        ' table and the indexes.
        Dim reportDatabase As AccDatabase = New AccDatabase(New AccSettings(DbPath))
        Dim indexArr = New List(Of String)
        ' Link tables must be exported before CreateIndizes runs, because it creates indexes on
        ' the tables whose pairs are collected here.
        CreateLinkTables(indexArr)
        CreateIndizes(reportDatabase, indexArr)

        ' Closes the selections once everything has been written.
        Clear()
    End Sub

#Region "Link- (LinkBox-, DialogButton etc.) and Link-/Liste-Tabellen"

    ''' <summary>
    ''' In LinkTables werden alle Tabellen erzeugt, die manuell verknüpft sind
    ''' und Export nach mdb
    ''' </summary>
    ''' <param name="indArr">Der Indizes (Tabellenname; Spaltenname) für den Reporttool bereitgestellt wird</param>
    Private Sub CreateLinkTables(ByRef indArr As List(Of String))
        'alle dialoge mit CAllRecord und Browsetable -> auslesen alle Link (linkBox, DlgButtons..)
        'Indizes => anlegen
        Dim gTables = _karteiBl.Gcf.GetDialogInfos
        ' Walks every dialog definition, but only dialogs whose table has a browse table in this
        ' export produce link tables.
        For Each gTable In gTables
            Dim gt As GcfDialogInfo = gTable

            'falls dialog Anzeigekarteioption Alle Datensätze
            If _browseTableNames.Any(Function(tmpBt) tmpBt.BaseName = gt.Tabelle) Then

                ' For LinkBox controls, only links that resolve to exactly one LinkInfo are
                ' exported; longer link chains are skipped.
                Dim controls As List(Of IGcfControlInfo) = _karteiBl.Gcf.GetControlInfosByTyp(gt.ID, "LinkBox")
                If controls.IsNotNull Then
                    For iControl = 0 To controls.Count - 1
                        Dim linkInfo As ILink.LinkInfo() = _karteiBl.Gcf.LinkBL.GetLinkInfos(controls(iControl).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Link), gt.Tabelle)
                        If linkInfo.IsNotNull AndAlso linkInfo.Length = 1 Then
                            Dim bt = New KarteiBL.BrowseTable("", gt.Tabelle)
                            ' A BrowseTable built for the dialog's table supplies the selection
                            ' name from which the temporary link result is created.
                            _dataGis.CreateTempTable(bt.SelName, "tmpLinktabelle", linkInfo)
                            indArr.AddUnique($"{linkInfo(0).VonTab};{linkInfo(0).VonTabKey}", False)
                            ' Numbering follows the control's position: for NachTab "Baum", the
                            ' second LinkBox (iControl = 1) yields table "Baum_Linktabelle2" and
                            ' the pair "Baum_Linktabelle2;<NachTabKey>", so two LinkBoxes to the
                            ' same table get distinct names.
                            indArr.AddUnique($"{linkInfo(0).NachTab}_Linktabelle{iControl + 1};{linkInfo(0).NachTabKey}", False)
                            _dataGis.Table("tmpLinktabelle").Export2Mdb(DbPath, $"{linkInfo(0).NachTab}_Linktabelle{iControl + 1}")
                            ' Closing the temporary table lets the next control recreate it under
                            ' the same name.
                            _dataGis.Table("tmpLinktabelle").Close()
                        End If
                    Next
                End If

                controls = _karteiBl.Gcf.GetControlInfosByTyp(gt.ID, "DialogButton")
                If controls.IsNotNull Then
                    For iControl = 0 To controls.Count - 1
                        Dim linkInfo As ILink.LinkInfo() = _karteiBl.Gcf.LinkBL.GetLinkInfos(controls(iControl).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Link), gt.Tabelle)
                        If linkInfo.IsNotNull AndAlso linkInfo.Length = 1 Then
                            Dim bt = New KarteiBL.BrowseTable("", gt.Tabelle)
                            _dataGis.CreateTempTable(bt.SelName, "tmpDialogButton", linkInfo)
                            indArr.AddUnique($"{linkInfo(0).VonTab};{linkInfo(0).VonTabKey}", False)
                            ' DialogButton results are named after target table and source key:
                            ' NachTab "Baum" with VonTabKey "ID" gives "Baum_ID".
                            indArr.AddUnique($"{linkInfo(0).NachTab}_{linkInfo(0).VonTabKey};{linkInfo(0).NachTabKey}", False)
                            _dataGis.Table("tmpDialogButton").Export2Mdb(DbPath, $"{linkInfo(0).NachTab}_{linkInfo(0).VonTabKey}")
                            _dataGis.Table("tmpDialogButton").Close()
                        End If
                    Next
                End If

                controls = _karteiBl.Gcf.GetControlInfosByTyp(gt.ID, "DialogButton")
                If controls.IsNotNull Then
                    For iControl = 0 To controls.Count - 1
                        Dim linkInfo As ILink.LinkInfo() = _karteiBl.Gcf.LinkBL.GetLinkInfos(controls(iControl).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Link), gt.Tabelle)
                        If linkInfo.IsNotNull AndAlso linkInfo.Length = 1 Then
                            Dim bt = New KarteiBL.BrowseTable("", gt.Tabelle)
                            _dataGis.CreateTempTable(bt.SelName, "tmpDialogButton", linkInfo)
                            indArr.AddUnique($"{linkInfo(0).VonTab};{linkInfo(0).VonTabKey}", False)
                            indArr.AddUnique($"{linkInfo(0).NachTab}_{linkInfo(0).VonTabKey};{linkInfo(0).NachTabKey}", False)
                            _dataGis.Table("tmpDialogButton").Export2Mdb(DbPath, $"{linkInfo(0).NachTab}_{linkInfo(0).VonTabKey}")
                            _dataGis.Table("tmpDialogButton").Close()
                        End If
                    Next
                End If

                controls = _karteiBl.Gcf.GetControlInfosByTyp(gt.ID, "DropTable")
                If controls.IsNotNull Then
                    ' Each DropTable control is turned into a DropTableInfo, and its link table is
                    ' exported whole as "<LinkTabName>_LinkListe", not filtered through a
                    ' temporary selection.
                    For Each dtInfo In controls.Select(Function(ctlInfo) _karteiBl.GetDropTableInfo(ctlInfo))
                        indArr.AddUnique($"{dtInfo.LinkTabName}_LinkListe;{dtInfo.LinkTabKeyColName}", False)
                        ' Indexes the dialog's own table on the column that the drop table joins
                        ' to.
                        indArr.AddUnique($"{gt.Tabelle};{dtInfo.MainTabKeyColName}", False)
                        _dataGis.Table(dtInfo.LinkTabName).Export2Mdb(DbPath, $"{dtInfo.LinkTabName}_LinkListe")
                    Next
                End If
            End If
        Next
    End Sub

#End Region

#Region "Create Indizes"


    ''' <summary>
    ''' Lege eine Tabelle Indizes mit den Feldnamen an, welche für
    ''' Reporting verknüpft werden können.
    ''' Dabei auch Indizes anlegen
    ''' </summary>
    ''' <remarks>Indizes anlegen und eintragen</remarks>
    Private Sub CreateIndizes(dBase As IDatabase, ByRef indArr As List(Of String))

        ' The dialog's own table and key column come first when a key column is configured.
        If _karteiBl.DlgInfo.Schluesselspalte.IsNotEmpty Then
            indArr.AddUnique($"{_karteiBl.DlgInfo.Tabelle};{_karteiBl.DlgInfo.Schluesselspalte}", False)
        End If

        'Alle Verknüpfung holen ( _karteiBl.GetLinkInfoFromControls(aLinkInfos) )
        For Each browseTbl In _browseTableNames
            For Each link As String In _karteiBl.Gcf.LinkBL.GetForwardLinkedTables(browseTbl.BaseName)
                Dim linkInfo As ILink.LinkInfo() = _karteiBl.Gcf.LinkBL.GetForwardLinkInfos(browseTbl.BaseName, link)
                ' An empty array also passes this test and adds nothing.
                If linkInfo.IsNotNull AndAlso Not linkInfo.GetLength(0) > 1 Then
                    ' Bei n=1 kann es sich um eine Punkt-Linie-Verknüpfung handeln.
                    CreateIndizesPrepareArryList(linkInfo, indArr)
                End If
            Next
        Next

        Dim aLinkInfos As List(Of ILink.LinkInfo()) = New List(Of ILink.LinkInfo())
        ' Link infos from the dialog's controls arrive as one array per control; Nothing entries
        ' are filtered out below.
        _karteiBl.GetLinkInfoFromControls(aLinkInfos)
        If aLinkInfos.IsNotNull Then
            For Each linkInfo In aLinkInfos.
                Where(Function(li) li IsNot Nothing)

                CreateIndizesPrepareArryList(linkInfo, indArr)
            Next
        End If

        ' With no pairs gathered, no Indizes table is created at all.
        If indArr.Count > 0 Then
            CreateIndizesTable(dBase, indArr)
        End If
    End Sub

    ''' <summary>
    ''' Adds both ends of each link as "table;column" pairs unless the key is empty, is the object
    ''' marker, or the link is spatial, since those have no column to index; for example, VonTab
    ''' "Haus" with VonTabKey "HausNr" gives "Haus;HausNr".
    ''' </summary>
    Private Sub CreateIndizesPrepareArryList(lnkInfos As IEnumerable(Of ILink.LinkInfo), ByRef indArr As List(Of String))
        For Each li In lnkInfos
            'Hier wird versucht die IndizesTable aufzufüllen, Hierbei wird auf die "übliche" Verknüpfung aufgebaut.
            If li.NachTabKey.IsNotEmpty AndAlso li.NachTabKey <> ConstLinkInfoObject AndAlso Not li.IsSpatial Then
                indArr.AddUnique($"{li.NachTab};{li.NachTabKey}", False)
            End If
            If li.VonTabKey.IsNotEmpty AndAlso li.VonTabKey <> ConstLinkInfoObject AndAlso Not li.IsSpatial Then
                indArr.AddUnique($"{li.VonTab};{li.VonTabKey}", False)
            End If
        Next
    End Sub

    Private Sub CreateIndizesTable(dBase As IDatabase, indArr As IEnumerable(Of String))
        ' The Indizes table has two text columns of 50 characters: the table name and the
        ' indexable column.
        Dim tblInfo As New TableInfo() With {.TableName = "Indizes"}
        tblInfo.ColumnInfos.Add(New ColumnInfo() With {.ColumnName = "Tabelle", .ColumnSize = 50, .DataTypeFullName = GetType(String).FullName})
        tblInfo.ColumnInfos.Add(New ColumnInfo() With {.ColumnName = "IndexFeld", .ColumnSize = 50, .DataTypeFullName = GetType(String).FullName})
        dBase.CreateTable(tblInfo)

        For Each idx In indArr
            Dim foo As String() = idx.Split(";"c)
            ' Each pair is recorded as a row before its index is created, so the report tool can
            ' read which fields are joinable.
            Dim sqlStrInsert As String = $"INSERT INTO [Indizes] (Tabelle, IndexFeld) VALUES ({dBase.Hq(foo(0))}, {dBase.Hq(foo(1))})"
            dBase.ExecuteNonQuery(sqlStrInsert)

            ' Example: "Haus;HausNr" gives CREATE INDEX [ix_HausNr] ON [Haus] ([HausNr]); any "]"
            ' inside a name is doubled so it stays within the bracket delimiters.
            Dim sql As String = $"CREATE INDEX [ix_{foo(1).Replace("]", "]]")}] ON [{foo(0).Replace("]", "]]")}] ([{foo(1).Replace("]", "]]")}])"
            dBase.ExecuteNonQuery(sql)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Closes each selection that CreateBrowseTables opened for this export; the base tables
    ''' themselves are left open.
    ''' </summary>
    Private Sub Clear()
        For Each browseTbl In _browseTableNames
            _dataGis.Table(browseTbl.SelName).Close()
        Next
    End Sub

End Class
