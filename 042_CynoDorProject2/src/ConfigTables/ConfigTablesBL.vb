' Builds MapInfo configuration tables for one user and a set of groups from the project management
' store, adds them to MapInfo as hidden .tab tables, and writes edits made in MapInfo back to the
' store. Global tables (user, project, temp) and project tables (group tables, links,
' multi-editors and group folder, group, table and column metadata) are typed DataTables collected
' in two lazily built DataSets. Each set is closed, cleared, refilled and re-added as a batch.
' AddMapInfoConfigTables runs its refresh steps in a fixed order because GmLink and GmMetaTable
' receive rows from more than one step. On save, changed MapInfo tables are copied back into
' DataTables and dispatched by name to merge methods; ProjektManagementDataStoreBL.SaveChanges
' then persists the result.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config.Tables
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.Serializer
Imports IGroup = CynoDor.Contracts.Gis.IGisData.IGroup

Namespace ConfigTables
''' <summary>
''' Each instance owns its own typed DataTables, created once by the ReadOnly fields, and refills
''' them in place, so the DataSets built around them stay valid across refreshes.
''' </summary>
Public Class ConfigTablesBL
''' <summary>
''' Contains all MapInfo Config Tables
''' </summary>
''' <remarks></remarks>

#Region "Init"
    ''' <summary>
    ''' Only the user is set here; Groups stays Nothing until assigned. AddMapInfoConfigTables
    ''' checks for that, while the other group-based refresh and save methods iterate Groups
    ''' directly.
    ''' </summary>
    Sub New(usr As User)
        User = usr
    End Sub
#End Region

#Region "Properties"

    Private _groups As List(Of Group)

    Public Property Groups As List(Of Group)
        Get
            Return _groups
        End Get
        Set(ByVal value As List(Of Group))
            _groups = value
            ' Setting Groups drops the cached macros and table relations and rebuilds
            ' DeveloperConfiguration for the new groups.
            _macrosWithTableRelations = Nothing
            _tableRelations = Nothing
            DeveloperConfiguration = New DeveloperConfiguration(value)
        End Set
    End Property

    Private _macrosWithTableRelations As List(Of Macro)
    ''' <summary>
    ''' Lazily built cache of the user's MultiEditor, MultiSQL and Search macros that have a table
    ''' relation. It is rebuilt whenever the list is empty, so a user with no such macros queries
    ''' the store on every access.
    ''' </summary>
    Public ReadOnly Property MacrosWithTableRelations As IEnumerable(Of Macro)
        Get
            If _macrosWithTableRelations Is Nothing Then
                _macrosWithTableRelations = New List(Of Macro)()
            End If
            ' The emptiness check, not a Nothing check, decides the rebuild; a Groups assignment
            ' sets the field to Nothing, and the block above turns that into an empty list first.
            If _macrosWithTableRelations.Count = 0 Then
                Dim macros As IEnumerable(Of Macro)
                Using projektManagementdataStoreBL = Globals.Info.ProjektManagementDataStoreBL
                    macros = (From m In projektManagementdataStoreBL.GetUserMacrosWithTableRelations(User.UserID, Groups) Where (m.Type = MacroTypeEnum.MultiEditor OrElse m.Type = MacroTypeEnum.MultiSQL OrElse m.Type = MacroTypeEnum.Search) AndAlso m.TableRelation IsNot Nothing Select m)
                End Using
                ' MultiEditor macros are reduced to one per TableRelationID; every other macro
                ' type is added unchanged, duplicates included.
                For Each macroTableRelation In macros
                    If macroTableRelation.Type = MacroTypeEnum.MultiEditor Then

                        ' Finds an already kept MultiEditor macro for the same relation so the two
                        ' can be compared by their FileCard value.
                        Dim macroTableRelationOld = _macrosWithTableRelations.FirstOrDefault(Function(m) m.Type = MacroTypeEnum.MultiEditor AndAlso m.TableRelation.TableRelationID = macroTableRelation.TableRelation.TableRelationID)
                        If macroTableRelationOld.IsNotNull() Then
                            Dim MultiEditorData1 = macroTableRelation.MultiEditor
                            Dim MultiEditorData2 = macroTableRelationOld.MultiEditor
                            If Not MultiEditorData1.IsNull() AndAlso Not (MultiEditorData2.IsNull()) Then
                                'Keep previous MultiEditor cause it was a Filecard Definition before or the one with Filecard definition
                                If CInt(MultiEditorData1.FileCard) < CInt(MultiEditorData2.FileCard) Then
                                    Continue For
                                Else
                                    ' The new macro wins when its FileCard value is equal or
                                    ' greater. Example: kept 0, new 1 replaces it; kept 1, new 0
                                    ' is skipped. If either macro has no MultiEditor data, both
                                    ' stay in the list.
                                    _macrosWithTableRelations.Remove(macroTableRelationOld)
                                End If

                            End If
                        End If
                    End If
                    _macrosWithTableRelations.Add(macroTableRelation)
                Next
            End If
            Return _macrosWithTableRelations
        End Get
    End Property

    Private _tableRelations As List(Of TableRelation)
    ''' <summary>
    ''' Table relations for the current Groups, loaded once through TableRelationBL and reloaded
    ''' whenever the cached list is Nothing or empty.
    ''' </summary>
    Private ReadOnly Property TableRelations As IEnumerable(Of TableRelation)
        Get
            If _tableRelations.IsNull() OrElse _tableRelations.Count = 0 Then
                Using TableRelationBL = New CynoDor.Project.Management.Shared.TableRelationBL(Globals.Info.ProjektManagementDataStore)
                    _tableRelations = TableRelationBL.GetTableRelations(Groups)
                End Using
            End If
            Return _tableRelations
        End Get
    End Property


    ''' <summary>
    ''' Read from Globals on every access, so all MapInfo calls in this class go to whatever
    ''' instance Globals holds at that moment.
    ''' </summary>
    Private ReadOnly Property MiDataGis As CynoDor.Gis.MapInfo.Data
        Get
            Return Globals.Info.MiDataGis
        End Get
    End Property

    ''' <summary>
    ''' Replaced by RefreshUserData(bl) with a fresh copy from the store before each save. Group
    ''' states and user rows are always computed from the current value.
    ''' </summary>
    Private Property User As User

    Private _projectConfigTables As DataSet

    ''' <summary>
    ''' The seven project tables in the order they are closed and re-added. GmStaticLabel is not
    ''' part of this set; it is filled by AddGmStaticLabel and read back by the save.
    ''' </summary>
    Private ReadOnly Property ProjectConfigTables() As DataSet
        Get
            If _projectConfigTables Is Nothing Then
                _projectConfigTables = New DataSet("ProjectConfigTables")
                _projectConfigTables.Tables.Add(GmGroupTable)
                _projectConfigTables.Tables.Add(GmMultiEditor)
                _projectConfigTables.Tables.Add(GmLink)
                _projectConfigTables.Tables.Add(GmMetaGroupFolder)
                _projectConfigTables.Tables.Add(GmMetaGroup)
                _projectConfigTables.Tables.Add(GmMetaTable)
                _projectConfigTables.Tables.Add(GmMetaColumn)
            End If
            Return _projectConfigTables
        End Get
    End Property

    Private _globalConfigTableList As List(Of String)

    ''' <summary>
    ''' Names of the three global tables, kept separately so RestoreCynoDorConfigTables can work
    ''' with names without building the GlobalConfigTables DataSet.
    ''' </summary>
    Private ReadOnly Property GlobalConfigTableList As IEnumerable(Of String)
        Get
            If _globalConfigTableList Is Nothing Then
                _globalConfigTableList = New List(Of String)()
                _globalConfigTableList.Add(GmTempTable.TableName)
                _globalConfigTableList.Add(GmMetaUser.TableName)
                _globalConfigTableList.Add(GmMetaProject.TableName)

            End If
            Return _globalConfigTableList
        End Get
    End Property

    Private _globalConfigTables As DataSet

    ''' <summary>
    ''' Temp, user and project tables, handled as one batch by CloseGlobalConfigTables and
    ''' AddGlobalConfigTables.
    ''' </summary>
    Private ReadOnly Property GlobalConfigTables As DataSet
        Get
            If _globalConfigTables Is Nothing Then
                _globalConfigTables = New DataSet("GlobalConfigTables")
                _globalConfigTables.Tables.Add(GmTempTable)
                _globalConfigTables.Tables.Add(GmMetaUser)
                _globalConfigTables.Tables.Add(GmMetaProject)
            End If
            Return _globalConfigTables
        End Get
    End Property

    ''' <summary>
    ''' Field initializers run before the constructor body, so this first instance is built while
    ''' Groups is still Nothing; the Groups setter replaces it with one for the assigned groups.
    ''' </summary>
    Private Property DeveloperConfiguration As DeveloperConfiguration = New DeveloperConfiguration(Groups)

    Private ReadOnly _gmMetaUser As New GmMetaUser
    Private ReadOnly Property GmMetaUser As GmMetaUser
        Get
            Return _gmMetaUser
        End Get
    End Property

    Private ReadOnly _gmMetaProject As New GmMetaProject
    Private ReadOnly Property GmMetaProject As GmMetaProject
        Get
            Return _gmMetaProject
        End Get
    End Property

    Private ReadOnly _gmTempTable As New GmTempTable
    Private ReadOnly Property GmTempTable As GmTempTable
        Get
            Return _gmTempTable
        End Get
    End Property

    Private ReadOnly _gmGroupTable As New GmGroupTable
    Private ReadOnly Property GmGroupTable As GmGroupTable
        Get
            Return _gmGroupTable
        End Get
    End Property

    Private ReadOnly _gmMetaGroupFolder As New GmMetaGroupFolder
    Private ReadOnly Property GmMetaGroupFolder As GmMetaGroupFolder
        Get
            Return _gmMetaGroupFolder
        End Get
    End Property

    Private ReadOnly _gmMetaGroup As New GmMetaGroup
    Private ReadOnly Property GmMetaGroup As GmMetaGroup
        Get
            Return _gmMetaGroup
        End Get
    End Property

    Private ReadOnly _gmMetaTable As New GmMetaTable
    Private ReadOnly Property GmMetaTable As GmMetaTable
        Get
            Return _gmMetaTable
        End Get
    End Property

    Private ReadOnly _gmMetaColumn As New GmMetaColumn
    Public ReadOnly Property GmMetaColumn As GmMetaColumn
        Get
            Return _gmMetaColumn
        End Get
    End Property

    Private ReadOnly _gmStaticLabel As New GmStaticLabel
    Public ReadOnly Property GmStaticLabel As GmStaticLabel
        Get
            Return _gmStaticLabel
        End Get
    End Property

    Private ReadOnly _gmMultiEditor As New GmMultiEditor
    Public ReadOnly Property GmMultiEditor As GmMultiEditor
        Get
            Return _gmMultiEditor
        End Get
    End Property

    Private ReadOnly _gmLink As New GmLink
    Public ReadOnly Property GmLink As GmLink
        Get
            Return _gmLink
        End Get
    End Property

#End Region

#Region "Official Functions for MI-Tables"

#Region "Add Tables to MapInfo"

#Region "Global Config Tables"

    ''' <summary>
    ''' Sends a MapInfo Close Table command for each global table by name. AddGlobalConfigTables
    ''' calls it first so the tables can be added again from the refilled DataTables.
    ''' </summary>
    Public Sub CloseGlobalConfigTables()
        For Each dt As DataTable In GlobalConfigTables.Tables
            MiDataGis.MiDo($"Close Table {dt.TableName} Interactive", False)
        Next
    End Sub

    ''' <summary>
    ''' GmTempTable is neither cleared nor refilled here; only its MapInfo table is closed and added
    ''' again.
    ''' </summary>
    Public Sub AddGlobalConfigTables(bl As ProjektManagementDataStoreBL)
        CloseGlobalConfigTables()
        GmMetaUser.Clear()
        GmMetaProject.Clear()
        ' The overload without arguments writes the current User into GmMetaUser. It does not
        ' reload the user from the store, unlike RefreshUserData(bl).
        RefreshUserData()
        RefreshUserMetaData()
        RefreshUserAdressData()
        RefreshGmMetaProject(bl)
        ' The user and project rows are complete before any table is handed to MapInfo, so each
        ' .tab file is written with its final contents.
        For Each dt As DataTable In GlobalConfigTables.Tables
            AddConfigTable(dt)
        Next
    End Sub

    ''' <summary>
    ''' Only reloads User from the store; nothing from the global tables is written back.
    ''' </summary>
    Public Sub SaveGlobalConfigTables(bl As ProjektManagementDataStoreBL)
        RefreshUserData(bl)
    End Sub

#End Region

#Region "MapInfo Config Tables"


    Public Sub CloseMapInfoConfigTables()
        For Each dt As DataTable In ProjectConfigTables.Tables
            MiDataGis.MiDo($"Close Table {dt.TableName} Interactive", False)
        Next
    End Sub

    ''' <summary>
    ''' Tables are closed even when Groups is Nothing; in that case they are not added again.
    ''' </summary>
    Public Sub AddMapInfoConfigTables()
        CloseMapInfoConfigTables()
        ' Only GmMetaGroupFolder, GmMetaGroup and GmMetaTable are cleared here. GmGroupTable,
        ' GmLink, GmMultiEditor and GmMetaColumn are cleared inside their own refresh methods.
        If Groups Is Nothing Then
            Exit Sub
        End If
        GmMetaGroupFolder.Clear()
        GmMetaGroup.Clear()
        GmMetaTable.Clear()
        ' Must run after GmMetaTable.Clear and before RefreshGmMetaTableData, because it writes
        ' the per-group MainTable rows into GmMetaTable and the per-group links into GmLink.
        RefreshGmGroupTableData()

        RefreshMacroMultiEditorData()

        ' Runs after the group links exist, so global links that have no stored Id or Sort
        ' continue numbering after them.
        RefreshTableRelationShipData()

        RefreshGmMetaGroupFolder()
        RefreshGmMetaGroupData()
        RefreshGmMetaTableData()
        RefreshGmMetaColumnData()
        For Each dt As DataTable In ProjectConfigTables.Tables
            AddConfigTable(dt)
        Next
    End Sub

    ''' <summary>
    ''' Writes the DataTable as a hidden .tab file named after its TableName in DbTabPath, then
    ''' marks the MapInfo table with the CurrentConfig flag. The name must match what
    ''' GetGisDataTable and RestoreCynoDorConfigTable look up later.
    ''' </summary>
    Public Sub AddConfigTable(dt As DataTable)
        MiDataGis.AddTable(dt, New CynoDor.Contracts.Gis.IGisData.ITable.TableParams() With {.Path = System.IO.Path.Combine(CynoDor.Project.Management.Shared.Globals.AppInfo.DbTabPath, $"{dt.TableName}.tab"), .Hide = True})
        MiDataGis.Table(dt.TableName).SetTable(IGisData.TableSet.CurrentConfig, True)
    End Sub

#End Region

#End Region

#Region "Save Tables"

    Private Sub RefreshDataStore(bl As ProjektManagementDataStoreBL)
        RefreshUserData(bl)
    End Sub

    Private Sub RefreshUserData(bl As ProjektManagementDataStoreBL)
        User = bl.GetUser(User.UserID)
    End Sub

    ''' <summary>
    ''' Reloads the user first, because SaveMapInfoConfigTableGmStaticLabel checks the user's write
    ''' state per group. Tables that did not change come back as Nothing and are skipped.
    ''' </summary>
    Public Sub SaveMapInfoConfigTables(bl As ProjektManagementDataStoreBL)
        RefreshDataStore(bl)
        SaveMapInfoConfigTable(GetGisDataTable("gmMetaGroup"), bl)
        SaveMapInfoConfigTable(GetGisDataTable("gmMetaTable"), bl)
        SaveMapInfoConfigTable(GetGisDataTable("gmStaticLabel"), bl)
        ' One SaveChanges call for all three tables, after every merge and delete has been
        ' applied.
        bl.SaveChanges()
    End Sub

    ''' <summary>
    ''' Copies a MapInfo table into a new DataTable by way of a temporary table named
    ''' tmpConfigTable. gmLink and gmMultieditor are always copied; any other table only when
    ''' MapInfo reports it as changed, otherwise Nothing is returned.
    ''' </summary>
    Private Function GetGisDataTable(configTableName As String) As DataTable
        If StringExtensions.IsIn(configTableName, "gmLink", "gmMultieditor") OrElse MiDataGis.Table(configTableName).HasChanged Then
            Try
                Dim table As CynoDor.Contracts.Gis.IGisData.ITable = MiDataGis.CreateTempTableFromTable(configTableName, "tmpConfigTable", configTableName)
                Dim dt As DataTable = table.GetDataTable()
                ' The copy is renamed back to the config table's name, because
                ' SaveMapInfoConfigTable chooses its merge method and the table to commit by this
                ' name.
                dt.TableName = configTableName
                Return dt
            Finally
                ' The temporary table is closed even when the copy or the read throws, so the next
                ' call can create it again under the same name.
                MiDataGis.Table("tmpConfigTable").Close()
            End Try
        End If
        Return Nothing
    End Function

    Private Sub SaveMapInfoConfigTable(dt As DataTable, bl As ProjektManagementDataStoreBL)
        If dt Is Nothing Then
            Exit Sub
        End If
        ' Names are compared in lower case, so a table named gmmetagroup still reaches the
        ' GmMetaGroup merge.
        Select Case dt.TableName.ToLower()
            Case "gmMetaGroup".ToLower()
                SaveMapInfoConfigTableGmMetaGroup(dt)
            Case "gmMetaTable".ToLower()
                SaveMapInfoConfigTableGmMetaTable(dt, bl)
            Case "gmStaticLabel".ToLower()
                SaveMapInfoConfigTableGmStaticLabel(dt, bl)
            Case Else
                Fehler.Protocol.Write(New Exception($"Unbekannte Tabelle {dt.TableName.ToLower.Highlight()} in SaveMapInfoConfigTable"))
        End Select
        ' Runs for every non-Nothing table, including an unknown one that was only logged.
        MiDataGis.Table(dt.TableName).Commit()
    End Sub

#End Region

#Region "Refresh Data"

#Region "Global Config Tables"

#End Region

#Region "MapInfo Config Tables"

    ''' <summary>
    ''' Produces one GmGroupTable row per table of each group, with tables in descending Order. It
    ''' also adds the group's application links to GmLink and its dialog main tables to GmMetaTable.
    ''' </summary>
    Private Sub RefreshGmGroupTableData()
        GmGroupTable.Clear()
        GmLink.ClearGcfLinks()
        For Each grp In Groups
            ' The group's tables and file path are loaded before their properties are read.
            grp.Table.LazyLoad()
            grp.FilePathReference.LazyLoad()
            Dim appCfg As DeveloperConfiguration.Appconfig = DeveloperConfiguration.GetAppConfig(grp)
            Dim state As GroupUserState = grp.GetGroupUserState(User)
            ' Descending Order means the table with the highest Order is written first.
            For Each tbl As Table In (From t In grp.Table Order By t.Order Descending Select t)
                tbl.FilePathReference.LazyLoad()
                tbl.DatabasePathReference.LazyLoad()
                Dim row As GmGroupTable.GmGroupTableRow = GmGroupTable.NewRow()
                row.GroupId = grp.GroupID.ToString()
                row.GroupName = grp.DisplayName
                row.TableId = tbl.TableID.ToString()
                row.TableName = tbl.DisplayName
                row.TableSchema = tbl.Schema
                ' TableBaseName stays empty when DisplayName and DbName match, so only a differing
                ' database name is passed on.
                row.TableBaseName = If(tbl.DisplayName.IsEqual(tbl.DbName, True), "", tbl.DbName)
                row.TableDbPathId = tbl.DatabasePath?.DatabasePathID.ToString()
                row.ApplicationName = (appCfg?.ApplicationName).ConvertToString()
                row.ConfigFileName = (appCfg?.ConfigFileName).ConvertToString()
                row.CopyNewObject = (appCfg?.Gcf?.CopyNewObject).ConvertToBoolean()
                row.UserStatus = state
                row.TableHide = tbl.Hide.GetValueOrDefault
                row.TableOpen = tbl.OpenInMi
                row.TableRefresh = tbl.RefreshOnSave
                row.TableOrder = tbl.Order
                Try
                    Dim addRow = True
                    ' A table whose group has no config file can still belong to applications
                    ' found by its DisplayName; then it gets one row per such application and the
                    ' base row is not added. Example: two matching configs give two rows that
                    ' differ only in ConfigFileName and ApplicationName.
                    If row.ConfigFileName.IsEmpty Then
                        Dim newAppCfg = DeveloperConfiguration.GetAppConfigList(tbl.DisplayName)
                        If newAppCfg.IsNotEmpty Then
                            For Each cfg In newAppCfg
                                Dim newRow = GmGroupTable.NewRow()
                                ' Copying ItemArray carries over every column of the base row
                                ' before the two application fields are overwritten.
                                newRow.ItemArray = row.ItemArray
                                newRow.ConfigFileName = cfg.ConfigFileName
                                newRow.ApplicationName = cfg.ApplicationName
                                GmGroupTable.Rows.Add(newRow)
                            Next
                            addRow = False
                        End If
                    End If
                    If addRow Then
                        GmGroupTable.Rows.Add(row)
                    End If
                Catch ex As Exception
                    ' A row that cannot be filled or added is reported and skipped; the loop
                    ' continues with the next table.
                    ShowDetailedArgumentException(ex, GmGroupTable, $"Fehler beim Schreiben der Konfiguration der Tabelle {tbl.DisplayName.Highlight}")
                End Try
            Next
            ' Links and main tables exist only for groups that have an application config.
            If appCfg.IsNotNull Then
                For Each lnk In appCfg.Gcf.GetLinks()
                    Dim row1 As GmLink.GmLinkRow = GmLink.NewRow()
                    ' Id and SortSequence each continue from the current maximum in GmLink, so
                    ' links of later groups are numbered after those of earlier groups.
                    row1.Id = GmLink.Max("Id") + 1
                    row1.Tab1 = lnk.Tab1
                    row1.Link1 = lnk.Link1
                    row1.Tab2 = lnk.Tab2
                    row1.Link2 = lnk.Link2
                    row1.Verbindung = lnk.Verbindung
                    row1.GroupId = grp.GroupID.ToString()
                    row1.SortSequence = GmLink.Max("Sortsequence") + 1
                    row1.ApplicationName = (appCfg?.ApplicationName).ConvertToString()
                    GmLink.Rows.Add(row1)
                Next
                ' Main tables are numbered from 1 per group in the order the dialog lists them,
                ' stored as text in Value with Key MainTable.
                Dim i As Integer = 1
                For Each row In appCfg.Gcf.GetDialogMainTables()
                    Dim mRow As GmMetaTable.GmMetaTableRow = GmMetaTable.NewRow()
                    mRow.TableName = row
                    mRow.Key = "MainTable"
                    mRow.Value = i.ToString()
                    mRow.Category = "Application"
                    GmMetaTable.Rows.Add(mRow)
                    i += 1
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills a GmMultiEditor row from a macro's relation and its deserialized editor settings. It
    ''' returns the labels of the column lists that were cut to their limits, joined by a comma and
    ''' a line break, or an empty string when none were cut or the macro has no relation.
    ''' </summary>
    Private Function FillMultiEditorRowValues(macroTableRelation As Macro, ByRef row As DataRow) As String

        Dim err As New List(Of String)
        If macroTableRelation.TableRelation IsNot Nothing Then
            Dim editorData = MultiEditorData.Deserialize(macroTableRelation.Text)
            If editorData Is Nothing Then
                ' A failed deserialize throws an ArgumentException, which RefreshMacroMultiEditorData
                ' reports before it goes on with the next macro.
                Throw New ArgumentException("Der MultiEditor konnte nicht geladen werden. Eine genauere Fehlerbeschreibung finden Sie in der CynoDor.Debug.dat")
            End If
            ' Base table and linked table use their file-card columns; the search columns come
            ' from the destination table's search-dialog columns.
            Dim orderedColumnsOfBaseTable = GetCommaSeparatedColumnIndexes(GetOrderedColumnsForFileCard(macroTableRelation.TableRelation.SourceTable))
            Dim orderedColumnsOfSearchDialog = GetCommaSeparatedColumnIndexes(GetOrderedColumnsForSearchDialog(macroTableRelation.TableRelation.DestinationTable))
            Dim orderedColumnsOfLinkedTable = GetCommaSeparatedColumnIndexes(GetOrderedColumnsForFileCard(macroTableRelation.TableRelation.DestinationTable))
            row("Bezug") = macroTableRelation.TableRelation.SourceTable.DisplayName
            row("Bezug_Spalte") = macroTableRelation.TableRelation.SourceColumn
            row("Ziel") = macroTableRelation.TableRelation.DestinationTable.DisplayName
            row("Ziel_Spalte") = macroTableRelation.TableRelation.DestinationColumn
            row("x") = editorData.TextWidth
            row("y") = editorData.FieldWidth
            row("Spalte") = LimitColumns(orderedColumnsOfBaseTable, 50, "Karteikartenfelder der Basistabelle", err)
            row("Info") = LimitColumns(orderedColumnsOfLinkedTable, 50, "Karteikartenfelder der Verknüpfungstabelle", err)
            row("KarteiTyp") = editorData.FileCard
            row("Spalten") = editorData.ColumnSelected
            row("Automenü") = editorData.AutoMenu
            row("AutoZeilenhöhe") = editorData.ColumnHeightAutomatic
            row("SpaltenVerbinden") = editorData.MemoField
            row("MinZoom") = 0
            row("Suchspalten") = LimitColumns(orderedColumnsOfSearchDialog, 100, "Suchspalten von der Verknüpfungstabelle", err)
        End If

        ' The caller adds the row in any case and shows this text as a warning when it is not
        ' empty.
        Return err.ToArray().Join(String.Format(",{0}", Environment.NewLine))
    End Function

    ''' <summary>
    ''' Takes the columns flagged for the search dialog in SequenceNumber order and wraps them in a
    ''' TableColumnCollection. A missing flag counts as False.
    ''' </summary>
    Private Function GetOrderedColumnsForSearchDialog(tbl As Table) As IEnumerable(Of TableColumn)
        tbl.ColumnInfo.LazyLoad()
        Return New TableColumnCollection(From c In tbl.ColumnInfo Where c.IsForSearchDialog.GetValueOrDefault() Order By c.SequenceNumber Select New TableColumn() With {
                       .SourceColumn = c})
    End Function

    Private Function GetOrderedColumnsForFileCard(tbl As Table) As IEnumerable(Of TableColumn)
        tbl.ColumnInfo.LazyLoad()
        Return New TableColumnCollection(From c In tbl.ColumnInfo Where c.IsForFileCard.GetValueOrDefault() Order By c.SequenceNumber Select New TableColumn() With {
                       .SourceColumn = c})
    End Function

    ''' <summary>
    ''' Orders the columns by DefaultOrder and adds one to each Index. Example: Index values 0, 2
    ''' and 5 give "1,3,6".
    ''' </summary>
    Private Function GetCommaSeparatedColumnIndexes(colList As IEnumerable(Of TableColumn)) As String
        Return (From c In colList Order By c.DefaultOrder Select c.Index + 1).ToList().Join(",")
    End Function

    ''' <summary>
    ''' Returns the list unchanged when it is empty or within the limit. Longer lists are reported
    ''' by label in err and shortened.
    ''' </summary>
    Private Function LimitColumns(columnStr As String, limit As Integer, column As String, ByRef err As List(Of String)) As String
        If columnStr.IsEmpty Then
            Return columnStr
        End If
        If columnStr.Length > limit Then
            If columnStr.Length > limit Then
                err.Add(column)
            End If
            columnStr = StringExtensions.TrimToMaxLength(columnStr, limit)
            ' After trimming, the text is cut at its last comma so no partial number remains.
            ' Example: a trimmed text of "1,2,3,4,56" becomes "1,2,3,4".
            Dim x As Integer = columnStr.LastIndexOf(","c)
            If x < columnStr.Length Then
                columnStr = columnStr.Substring(0, x)
            End If

        End If
        Return columnStr
    End Function

    ''' <summary>
    ''' Rebuilds GmMultiEditor with one row per cached MultiEditor macro that has a table relation.
    ''' </summary>
    Public Sub RefreshMacroMultiEditorData()
        GmMultiEditor.Clear()

        ' Type.Value is read without a HasValue check, so every cached macro must have a type; the
        ' cache query already restricts it to three types.
        For Each macroTableRelation1 As Macro In From macrotblRelation1 In MacrosWithTableRelations Where (macrotblRelation1.Type.Value = MacroTypeEnum.MultiEditor AndAlso macrotblRelation1.TableRelation.IsNotNull())
            Try

                Dim row As DataRow = GmMultiEditor.NewRow()

                Dim err = FillMultiEditorRowValues(macroTableRelation1, row)
                ' The row is added even when column lists were shortened; the message after it
                ' only warns.
                GmMultiEditor.Rows.Add(row)
                If err.IsNotEmpty() Then
                    Fehler.Message.Show(New Exception($"Fehler beim MultiEditor {macroTableRelation1.Name.Highlight}:{Environment.NewLine}Es sind zu viele {err} definiert.{Environment.NewLine}Wählen Sie max. 15 Spalten aus."))
                End If
            Catch ex As ArgumentException

                ShowDetailedArgumentException(ex, GmMultiEditor, $"Fehler beim MultiEditor {macroTableRelation1.Name.Highlight}")
            End Try
        Next
    End Sub

#End Region

#Region "MapInfo Config Tables"

    ''' <summary>
    ''' Appends one global link per table relation. It clears only the global links, so the
    ''' per-group links written by RefreshGmGroupTableData stay in place.
    ''' </summary>
    Public Sub RefreshTableRelationShipData()
        GmLink.ClearGlobalLinks()
        For Each tblRelation In TableRelations
            Dim row2 As GmLink.GmLinkRow = GmLink.NewRow()
            ' A stored CynoDorLinkID or Sort is used as is. Otherwise the value continues from
            ' the current maximum in GmLink, which by now also holds the per-group links.
            If tblRelation.CynoDorLinkID.HasValue Then
                row2.Id = tblRelation.CynoDorLinkID.Value
            Else
                row2.Id = GmLink.Max("Id") + 1
            End If
            ' A relation without a source or destination table leaves that side's Tab and Link
            ' fields unset instead of failing.
            If tblRelation.SourceTable IsNot Nothing Then
                row2.Tab1 = tblRelation.SourceTable.DisplayName
                row2.Link1 = tblRelation.SourceColumn
            End If
            If tblRelation.DestinationTable IsNot Nothing Then
                row2.Tab2 = tblRelation.DestinationTable.DisplayName
                row2.Link2 = tblRelation.DestinationColumn
            End If
            row2.Verbindung = tblRelation.RelationType
            row2.Interlink = tblRelation.MultiJoin
            row2.Linktyp = tblRelation.Type
            row2.Keineloeschweitergabe = tblRelation.NoDeleteCascade.GetValueOrDefault()
            If tblRelation.Sort.HasValue Then
                row2.SortSequence = tblRelation.Sort.Value
            Else
                row2.SortSequence = GmLink.Max("Sortsequence") + 1
            End If
            ' Empty GroupId and ApplicationName are what set these links apart from the per-group
            ' ones.
            row2.GroupId = ""
            row2.ApplicationName = ""
            GmLink.Rows.Add(row2)
        Next
    End Sub

#Region "Config Tables"

    ''' <summary>
    ''' Writes three User rows: name, admin flag and a numeric user status.
    ''' </summary>
    Private Sub RefreshUserData()
        Dim row As GmMetaUser.GmMetaUserRow = GmMetaUser.NewRow()
        row.Category = "User"
        row.Key = "UserName"
        row.Value = User.Name
        GmMetaUser.Rows.Add(row)
        row = GmMetaUser.NewRow()
        row.Category = "User"
        row.Key = "IsAdmin"
        row.Value = User.Admin.ToString()
        GmMetaUser.Rows.Add(row)
        row = GmMetaUser.NewRow()
        row.Category = "User"
        row.Key = "UserStatus"
        ' Admins always get Write as an integer. Other users get their stored UserState converted
        ' to an integer, with 3 passed to ConvertTo as the default.
        row.Value = (If(User.Admin, CInt(GroupUserState.Write), UserAppDataBL.GetUserAppDataValue(User, UserAppDataKey.UserState).ConvertTo(Of Integer)(3))).ToString()
        GmMetaUser.Rows.Add(row)
    End Sub

    Private Sub RefreshUserMetaData()
        For Each umd In User.UserMetaData
            Dim row As GmMetaUser.GmMetaUserRow = GmMetaUser.NewRow()
            row.Key = umd.Key
            row.Value = umd.Value
            row.Category = umd.Category
            GmMetaUser.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' One Address row per configured address field, in ascending Id order, named after the field.
    ''' </summary>
    Private Sub RefreshUserAdressData()
        For Each adressDataCfg In Globals.Info.ProjektManagementDataStore.UserAddressDataConfig.OrderBy(Function(a) a.Id)
            Dim row As GmMetaUser.GmMetaUserRow = GmMetaUser.NewRow()
            row.Category = "Address"
            row.Key = adressDataCfg.Name
            ' The value comes from the User column named AddressColumn plus the field's Id; for Id
            ' 2 that is AddressColumn2.
            row.Value = ObjectExtensions.ConvertToString(User($"AddressColumn{adressDataCfg.Id}"))
            GmMetaUser.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Copies project metadata into GmMetaProject.
    ''' </summary>
    Private Sub RefreshGmMetaProject(bl As ProjektManagementDataStoreBL)
        Dim dbupdate As String = CynoDorMetaDataKey.DbVersion.ToString()
        ' Keys starting with dbupdate in any case, the DbVersion key and values longer than 254
        ' characters are left out.
        For Each gmd In (From m In bl.GetCynoDorMetaData() Where Not m.Key.ToLower().StartsWith("dbupdate") AndAlso m.Key <> dbupdate AndAlso m.Value.Length <= 254 Select m)
            Dim row As GmMetaProject.GmMetaProjectRow = GmMetaProject.NewRow()
            row.Key = gmd.Key
            row.Value = gmd.Value
            GmMetaProject.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Folder metadata is exported only when its value is shorter than 254 characters, so a value
    ''' of exactly 254 is left out here. Group and table metadata keep such values.
    ''' </summary>
    Private Sub RefreshGmMetaGroupFolder()
        For Each grpFolder In Groups.GetGroupFolders()
            grpFolder.GroupFolderMetaData.LazyLoad()
            ' No row is written here for a folder that has no metadata.
            For Each md In (From m In grpFolder.GroupFolderMetaData Where m.Value.Length < 254 Select m)
                Dim row As GmMetaGroupFolder.GmMetaGroupFolderRow = GmMetaGroupFolder.NewRow()
                row.GroupFolderName = md.GroupFolder.Name
                row.Key = md.Key
                row.Value = md.Value
                row.Category = md.Category
                GmMetaGroupFolder.Rows.Add(row)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes every group's metadata that passes IsExported, keyed by group Name rather than
    ''' display name.
    ''' </summary>
    Private Sub RefreshGmMetaGroupData()
        For Each grp In Groups
            grp.GroupMetaData.LazyLoad()
            For Each md In (From m In grp.GroupMetaData Where IsExported(m) Select m)
                Dim row As GmMetaGroup.GmMetaGroupRow = GmMetaGroup.NewRow()
                row.GroupName = md.Group.Name
                row.Key = md.Key
                row.Value = md.Value
                row.Category = md.Category
                GmMetaGroup.Rows.Add(row)
            Next
        Next
    End Sub


    ''' <summary>
    ''' Author and Description are excluded by key, compared in lower case, as is any value longer
    ''' than 254 characters. The same test decides which metadata the save may delete, so hidden
    ''' entries are never removed.
    ''' </summary>
    Private Shared Function IsExported(md As GroupMetaData) As Boolean
        Return Not (md.Key.ToLower() = [Enum].GetName(GetType(GroupMetaDataKey), GroupMetaDataKey.Author).ToLower() OrElse md.Key.ToLower() = [Enum].GetName(GetType(GroupMetaDataKey), GroupMetaDataKey.Description).ToLower()) AndAlso md.Value.Length <= 254
    End Function

    ''' <summary>
    ''' Merges the edited GmMetaGroup rows into the groups' metadata by Name and Key, then removes
    ''' exported metadata whose key no longer appears.
    ''' </summary>
    Private Sub SaveMapInfoConfigTableGmMetaGroup(dt As DataTable)
        For Each row As DataRow In dt.Rows
            Dim grpName As String = row.GetTrimmedRecValueS("GroupName")
            Dim metaKey As String = row.GetTrimmedRecValueS("Key")
            Dim metaValue As String = row.GetTrimmedRecValueS("Value")
            ' First throws when no group has this Name, which ends the whole save.
            Dim grp = (From g In Groups Where g.Name = grpName Select g).First()
            grp.GroupMetaData.LazyLoad()
            ' The dictionary is rebuilt for every row, so metadata added by an earlier row of the
            ' same group is found by a later one.
            Dim grpMetaData = (From m In grp.GroupMetaData Select m).ToDictionary(Function(m) m.Key)
            If grpMetaData.ContainsKey(metaKey) Then
                Dim grpMd = grpMetaData(metaKey)
                ' The value is assigned only when it differs from the stored one.
                If grpMd.Value <> metaValue Then
                    grpMd.Value = metaValue
                End If
            Else
                ' A key the group does not have yet becomes a new metadata entry with a new Guid.
                Dim cGrpMD = GroupMetaData.CreateGroupMetaData(Guid.NewGuid(), metaKey, metaValue)
                grp.GroupMetaData.Add(cGrpMD)
            End If
        Next
        For Each grp In Groups
            Dim toDelete As New List(Of GroupMetaData)
            For Each grpMD In grp.GroupMetaData
                ' A key survives if any row of the edited table carries it, whatever its
                ' GroupName. Group metadata whose key appears in no row is removed from every
                ' group, except Author, Description and values over 254 characters, which the
                ' export leaves out.
                If dt.Select($"{"Key"}={ADO.Tools.HQ(grpMD.Key)}").Count = 0 AndAlso IsExported(grpMD) Then
                    toDelete.Add(grpMD)
                End If
            Next
            For Each grpMDDel In toDelete
                grp.GroupMetaData.Remove(grpMDDel)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Exports each table's metadata with values of at most 254 characters, followed by one
    ''' PrimaryKey row per primary key column, with its Category left unset.
    ''' </summary>
    Private Sub RefreshGmMetaTableData()
        For Each tbl In Groups.GetTables()
            tbl.TableMetaData.LazyLoad()
            For Each md In (From m In tbl.TableMetaData Where m.Value.Length <= 254 Select m)
                Dim row As GmMetaTable.GmMetaTableRow = GmMetaTable.NewRow()
                row.TableName = md.Table.DisplayName
                row.Key = md.Key
                row.Value = md.Value
                row.Category = md.Category
                GmMetaTable.Rows.Add(row)
            Next
            tbl.ColumnInfo.LazyLoad()
            For Each col In (From c In tbl.ColumnInfo Where c.IsPrimaryKey.GetValueOrDefault() Select c)
                Dim row1 As GmMetaTable.GmMetaTableRow = GmMetaTable.NewRow()
                row1.TableName = tbl.DisplayName
                row1.Key = "PrimaryKey"
                row1.Value = col.Name
                GmMetaTable.Rows.Add(row1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Merges edited table metadata through the data store by TableID and Key, then deletes stored
    ''' metadata that no row of the same table carries any more.
    ''' </summary>
    Private Sub SaveMapInfoConfigTableGmMetaTable(dt As DataTable, bl As ProjektManagementDataStoreBL)
        Dim tables = Groups.GetTables()
        For Each row As DataRow In dt.Rows
            Dim tblName As String = row.GetTrimmedRecValueS("TableName")
            Dim metaKey As String = row.GetTrimmedRecValueS("Key")
            ' PrimaryKey rows are written from the key columns and MainTable rows from the
            ' applications' dialogs, not from the table metadata.
            If metaKey <> GmMetaTable.KeyPrimaryKey AndAlso metaKey <> "MainTable" Then
                ' First throws when no table has this DisplayName, which ends the whole save.
                Dim tbl = (From t In tables Where t.DisplayName = tblName Select t).First()
                ' MergeTableMetaData receives the trimmed value; the merge itself is done by the
                ' store.
                bl.MergeTableMetaData(tbl.TableID, metaKey, row.GetTrimmedRecValueS("Value"))
            End If
        Next
        For Each tbl In tables
            tbl.TableMetaData.LazyLoad()
            ' Metadata no row of its table carries any more is removed, except values over 254
            ' characters, which the export leaves out.
            Dim toDelete = (From m In tbl.TableMetaData Where m.Value.Length <= 254 AndAlso dt.Select($"{"TableName"}={ADO.Tools.HQ(tbl.DisplayName)} AND {"Key"}={ADO.Tools.HQ(m.Key)}").Count = 0 Select m).ToList()
            For Each md In toDelete
                bl.DeleteTableMetaData(md)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds GmMetaColumn per table in this order: search-dialog flags, file-card flags, column
    ''' name, equality and sort rows, then the remaining stored column metadata.
    ''' </summary>
    Public Sub RefreshGmMetaColumnData()
        GmMetaColumn.Clear()
        For Each tbl In Groups.GetTables()
            tbl.ColumnInfo.LazyLoad()
            tbl.ColumnMetaData.LazyLoad()
            AddColMetaDatasForSearchDialog(tbl)
            AddColMetaDatasForFileCard(tbl)
            AddColMetaDatas(tbl)
            For Each colMD In tbl.ColumnMetaData
                ' EditField, SearchColumn and TableRelation entries are skipped because the first
                ' two are written from the column flags above. Copying them as well would give
                ' duplicate rows.
                Select Case colMD.Key
                    Case ColumnMetaDataKey.EditField.ToString(), ColumnMetaDataKey.SearchColumn.ToString(), ColumnMetaDataKey.TableRelation.ToString() 'Multieditor definition
                    Case Else
                        AddColMetaData(colMD.Table.DisplayName, colMD.ColumnName, colMD.Key, colMD.Value)
                End Select
            Next
        Next
    End Sub


    ''' <summary>
    ''' Each file-card column gets an EditField row with the value True, for example (Table, Column,
    ''' "EditField", "True").
    ''' </summary>
    Private Sub AddColMetaDatasForFileCard(table As Table)
        For Each maxCol In GetOrderedColumnsForFileCard(table)
            AddColMetaData(table.DisplayName, maxCol.Name, ColumnMetaDataKey.EditField.ToString(), True.ToString())
        Next
    End Sub

    ''' <summary>
    ''' Each search-dialog column gets a SearchColumn row with the value True; a missing table adds
    ''' nothing.
    ''' </summary>
    Private Sub AddColMetaDatasForSearchDialog(table As Table)
        If table.IsNull() Then
            Exit Sub
        End If
        For Each col In GetOrderedColumnsForSearchDialog(table)
            AddColMetaData(table.DisplayName, col.Name, ColumnMetaDataKey.SearchColumn.ToString(), True.ToString())

        Next
    End Sub


    ''' <summary>
    ''' Every column gets a Sort row with its SequenceNumber. A Name row is added only when a
    ''' display name is set, and a CompleteFlag row only when equality search is on.
    ''' </summary>
    Private Sub AddColMetaDatas(table As Table)
        table.ColumnInfo.LazyLoad()
        For Each col As ColumnInfo In (From c In table.ColumnInfo Order By c.SequenceNumber Select c)
            If Not col.DisplayName.IsEmpty Then
                AddColMetaData(table.DisplayName, col.Name, ColumnMetaDataKey.Name.ToString(), col.DisplayName)
            End If
            If col.IsForEqualitySearch.GetValueOrDefault Then
                AddColMetaData(table.DisplayName, col.Name, ColumnMetaDataKey.CompleteFlag.ToString(), True.ToString())
            End If
            AddColMetaData(table.DisplayName, col.Name, ColumnMetaDataKey.Sort.ToString(), col.SequenceNumber.ToString())

        Next
    End Sub

    ''' <summary>
    ''' Shared by all GmMetaColumn writers; it appends without checking for an existing row with the
    ''' same table, column and key.
    ''' </summary>
    Private Sub AddColMetaData(tableName As String, columnName As String, key As String, value As String)
        Dim row As GmMetaColumn.GmMetaColumnRow = GmMetaColumn.NewRow()
        row.TableName = tableName
        row.ColumnName = columnName
        row.Key = key
        row.Value = value
        GmMetaColumn.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Replaces static labels one map layer at a time. Each distinct MapLayer is handled once, in
    ''' the order first seen.
    ''' </summary>
    Private Sub SaveMapInfoConfigTableGmStaticLabel(dt As DataTable, bl As ProjektManagementDataStoreBL)
        Dim restoreMapLayerList As New List(Of String)()
        For Each row As DataRow In dt.Rows
            Dim mapLayer As String = row.GetTrimmedRecValueS("MapLayer")
            If Not restoreMapLayerList.Contains(mapLayer) Then
                restoreMapLayerList.Add(mapLayer)
            End If
        Next
        For Each mapLayer As String In restoreMapLayerList
            'Get group for maplayer
            Dim labels As New List(Of StaticLabel)()
            ' A row without GroupId finds its group through the application name; First throws
            ' when no group matches.
            For Each row In dt.Select($"{"MapLayer"}={ADO.Tools.HQ(mapLayer)}")
                Dim groupId As String = row.GetTrimmedRecValueS("GroupId")
                If String.IsNullOrEmpty(groupId) Then
                    Dim appName As String = row.GetTrimmedRecValueS("ApplicationName")
                    groupId = (From g In Groups Where GetApplicationName(g, User) = appName Select g).First().GroupID.ToString()
                End If
                Dim grp As Group = bl.GetGroup(New Guid(groupId))
                ' Collection for the layer stops at the first row whose group the user cannot
                ' write; labels collected before that row are still saved.
                If grp.GetGroupUserState(User) = GroupUserState.Write Then
                    Dim sort As Integer = row.GetRecValueI("Sort")
                    Dim dataText As String = row.GetTrimmedRecValueS("DataText")
                    Dim dataMax As Integer = row.GetRecValueI("DataMax")
                    Dim dataSelect As String = row.GetTrimmedRecValueS("DataSelect")
                    Dim DataShow As Boolean = row.GetRecValueB("DataShow")
                    Dim label As StaticLabel = bl.CreateStaticLabel(grp, mapLayer, dataText, dataMax, dataSelect, DataShow)
                    label.Sort = sort
                    labels.Add(label)
                Else
                    Exit For
                End If
            Next
            ' When labels were collected, the stored labels of the first label's group and layer
            ' are deleted before all collected labels are added again.
            If labels.Count > 0 Then
                bl.DeleteStaticLabels(labels.First().Group.GroupID, labels.First().MapLayer)
                For Each lbl In labels
                    bl.AddStaticLabel(lbl)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends one group's static labels, ordered by MapLayer and then Sort, without clearing the
    ''' table first. Missing Sort, DataMax and DataShow values become 0 or False.
    ''' </summary>
    Public Sub AddGmStaticLabel(grp As Group)
        grp.StaticLabel.LazyLoad()
        If grp.StaticLabel.Count > 0 Then
            For Each sl In (From s In grp.StaticLabel Order By s.MapLayer, s.Sort Select s)
                Dim row As GmStaticLabel.GmStaticLabelRow = GmStaticLabel.NewRow()
                row.GroupId = grp.GroupID.ToString()
                row.ApplicationName = grp.GetApplicationName(User)
                row.MapLayer = sl.MapLayer
                row.Sort = sl.Sort.GetValueOrDefault
                row.DataText = sl.DataText
                row.DataMax = sl.DataMax.GetValueOrDefault
                row.DataSelect = sl.DataSelect
                row.DataShow = sl.DataShow.GetValueOrDefault
                GmStaticLabel.Rows.Add(row)
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Shows an exception under a description. For messages that mention maxlength, the column name
    ''' is replaced by its caption and only the second sentence of the message is kept.
    ''' </summary>
    Private Sub ShowDetailedArgumentException(ex As Exception, dt As DataTable, description As String)
        Dim msg As String = ex.Message
        If msg.ContainsIC("maxlength") Then
            Try
                ' The column name is the text between the first pair of single quotes. For a
                ' message such as "Cannot set column 'Name'. Value too long." that is Name, and "
                ' Value too long" is kept.
                Dim col As String = msg.Split(New Char() {"'"c})(1)
                Dim caption As String = dt.Columns(col).Caption
                If Not String.IsNullOrEmpty(caption) Then
                    col = caption
                End If
                msg = $"Die Spalte {col.Highlight()} kann nicht festgelegt werden. {msg.Split(New Char() {"."c})(1)}"
            Catch ex2 As Exception

            End Try
        End If
        Fehler.Message.Show(New Exception($"{description}:{Environment.NewLine}{msg}"))
    End Sub

#End Region

#End Region

#End Region

#Region "Restore Tables to ProjectDeveloper WorkBench"

    ''' <summary>
    ''' Reopens the three global config tables from their .tab files, by name only.
    ''' </summary>
    Public Sub RestoreCynoDorConfigTables()
        For Each tblName As String In GlobalConfigTableList
            RestoreCynoDorConfigTable(tblName)
        Next
    End Sub

    ''' <summary>
    ''' The DbTabPath copy is tried first; the copy in the temp directory is tried only when that
    ''' one does not open.
    ''' </summary>
    Private Sub RestoreCynoDorConfigTable(tblName As String)
        Dim p1 As String = System.IO.Path.Combine(CynoDor.Project.Management.Shared.Globals.AppInfo.DbTabPath, tblName & ".tab")
        ' A table that is already open is left as it is, and the temp copy is not opened over it
        ' either.
        If System.IO.File.Exists(p1) AndAlso Not MiDataGis.Table(tblName).Open Then
            MiDataGis.Table(tblName).OpenTable(p1, False, False, True)
            MiDataGis.Table(tblName).SetTable(IGisData.TableSet.CurrentConfig, True)
            Return
        End If
        ' The temp directory is read from the environment variable; if it does not exist, the
        ' table stays closed.
        Dim p3 As String = System.Environment.GetEnvironmentVariable("temp")
        If System.IO.Directory.Exists(p3) Then
            p1 = System.IO.Path.Combine(p3, tblName + ".tab")
            If System.IO.File.Exists(p1) AndAlso Not MiDataGis.Table(tblName).Open Then
                MiDataGis.Table(tblName).OpenTable(p1, False, False, True)
                MiDataGis.Table(tblName).SetTable(IGisData.TableSet.CurrentConfig, True)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
