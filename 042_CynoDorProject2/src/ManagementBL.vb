' Opens the tables of project-management groups in the GIS, either as MapInfo TAB files or as
' database tables, and handles tables whose stored location can no longer be found. OpenTable
' chooses the route: an existing file goes through OpenTableGisTab and a database path through
' OpenTableGisDb, which builds a SQL query with GetSqlQuery when the table opens in MapInfo. Both
' routes hand their TableParams to OpenTableGis, which sets read-only and hidden flags from the
' user's state and group rights before opening. A missing location goes through
' CallConflictManagement, which lets only group editors reach ConflictManagement; there a table
' browser dialog picks a new file or database path, and the choice is persisted through the data
' store. Static locals in ConflictManagement keep a reusable path between calls on the same
' instance, so later conflicts can be resolved without a dialog.
Imports System.Data.Entity
Imports System.Windows
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project2.ConfigTables
Imports CynoDor.Gis
Imports CynoDor.SharedUI.Windows
Imports System.IO
Imports CynoDor.Project2.Fehler

Partial Public Class ManagementBL

#Region "Members"

    Private _gis As Contracts.Gis.IGisMain
    Private _mapInfoGis As CynoDor.Gis.MapInfo.Application
    Private _configTablesBL As ConfigTablesBL

    Private Property UserGrp As UserGroup
    Public Property Groups As List(Of Group)
    Public Property GroupCollection As GroupCollection

    ''' <summary>
    ''' Resolved from Globals.Info.MainGis on first access and cached; while that source is Nothing,
    ''' the lookup is simply repeated on the next access.
    ''' </summary>
    Private ReadOnly Property Gis As Contracts.Gis.IGisMain
        Get
            If _gis Is Nothing Then
                _gis = Globals.Info.MainGis
            End If
            Return _gis
        End Get
    End Property

    ''' <summary>
    ''' Holds the GIS application only when it is a CynoDor.Gis.MapInfo.Application; for any other
    ''' GIS type it stays Nothing, and every access tries the cast again.
    ''' </summary>
    Private ReadOnly Property MapInfoGis() As CynoDor.Gis.MapInfo.Application
        Get
            If _mapInfoGis Is Nothing Then
                Dim tmpGis = TryCast(Gis.GisApplication, CynoDor.Gis.MapInfo.Application)
                If tmpGis.IsNotNull() Then
                    _mapInfoGis = tmpGis
                End If
            End If
            Return _mapInfoGis
        End Get
    End Property

    ''' <summary>
    ''' Created on first use with the current application user and reused for the lifetime of this
    ''' instance.
    ''' </summary>
    Private ReadOnly Property ConfigTablesBL() As ConfigTablesBL
        Get
            If _configTablesBL Is Nothing Then
                _configTablesBL = New ConfigTablesBL(CynoDor.Project.Management.Shared.Globals.AppInfo.User)
            End If
            Return _configTablesBL
        End Get
    End Property

#End Region

#Region "Konstruktor"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor and writes the backing field of the Groups
    ''' auto-property directly.
    ''' </summary>
    Public Sub New(groups As List(Of Group))
        Me.New()

        _Groups = groups
    End Sub

    ''' <summary>
    ''' Chains through the groups constructor, so Groups is set before the user group is stored.
    ''' </summary>
    Public Sub New(usergrp As UserGroup, groups As List(Of Group))
        Me.New(groups)
        _UserGrp = usergrp
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The FilePath and DatabasePath references are loaded first because their being Nothing
    ''' decides the branch: file, database, or conflict. showMsgOnlyOnce is passed ByRef so that a
    ''' value set during conflict handling is seen by the caller for later tables.
    ''' </summary>
    Private Sub OpenTable(grp As Group, ByRef tbl As Table, ByRef showMsgOnlyOnce As Boolean)
        tbl.FilePathReference.LazyLoad()
        tbl.DatabasePathReference.LazyLoad()

        Dim dontShowConfMsg = CynoDor.Project.Management.Shared.Globals.AppInfo.DontShowConflictMessage

        ' tab file or database table ?
        If Not tbl.FilePath Is Nothing Then
            'tab-file
            ' Ensure Filepath to table is not missing

            Dim filename As String = tbl.GetFileName()
            ' Ensure table file is availible                        
            If File.Exists(filename) Then
                OpenTableGisTab(tbl, filename)

                ' Column metadata is written only when the table's AddColumnMetaDataMI metadata
                ' value converts to True; a missing or unconvertible value falls back to False.
                If Extensions.ObjectExtensions.ConvertTo(Of Boolean)(tbl.GetTableMetaDataValue(TableMetaDataKey.AddColumnMetaDataMI, False), False) Then AddTabFileColumnMetadata(tbl.DisplayName)
            Else
                ' The file is registered but absent on disk, so the resolved filename becomes the
                ' name shown in the conflict prompt.
                CallConflictManagement(grp, filename, tbl, showMsgOnlyOnce, dontShowConfMsg)
            End If
        Else
            ' file is db-table
            If Not tbl.DatabasePath Is Nothing Then
                OpenTableGisDb(tbl)
            Else
                ' Fix when file and path not exists 
                If tbl.DatabasePath Is Nothing And tbl.FilePath Is Nothing Then
                    ' With neither a file path nor a database path there is nothing to open, so
                    ' the table's stored FileName is used for the conflict prompt instead.
                    CallConflictManagement(grp, tbl.FileName, tbl, showMsgOnlyOnce, dontShowConfMsg)
                Else
                    Message.Show(New Exception($"Die Tabelle {Extensions.StringExtensions.Highlight(tbl.DisplayName)} wurde nicht gefunden."))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a user whose group state is Editor may assign a new path. Everyone else gets a notice
    ''' that is skipped once showMsgOnlyOnce is True. The dontShowConfMsg value becomes
    ''' ConflictManagement's showmsgonlyonce, and when it is True that method returns before
    ''' prompting unless a saved path resolves the table. Any exception is written to the protocol
    ''' rather than shown to the user.
    ''' </summary>
    Private Sub CallConflictManagement(grp As Group, fileName As String, ByRef tbl As Table, ByRef showMsgOnlyOnce As Boolean, ByRef dontShowConfMsg As Boolean)
        Try
            If grp.GetGroupUserState(CynoDor.Project.Management.Shared.Globals.AppInfo.User) = GroupUserState.Editor Then
                ConflictManagement(fileName, tbl, dontShowConfMsg)
            Else
                If Not showMsgOnlyOnce Then
                    Dim msg =
                            $"Die Tabelle {Extensions.StringExtensions.Highlight(tbl.DisplayName)} wurde nicht gefunden.{Environment.NewLine}Da Sie keine Verändern-Rechte an der Gruppe {Extensions.StringExtensions.Highlight(grp.DisplayName)} haben, können Sie keinen neuen Pfad zuordnen.{Environment.NewLine}Bitte informieren Sie Ihren Administrator."
                    Project.Management.Shared.Helper.MessageBoxOk(msg, "für Tabellen dieser Gruppe nicht mehr anzeigen", showMsgOnlyOnce)
                End If
            End If
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the MapInfo metadata keys under "\column" for an open table. The old hierarchy is
    ''' dropped first, so keys from a previous column layout do not survive. The TableInfo result
    ''' serves as the column count for the loop. Each column i gets the key "\column\i" set to its
    ''' name, a type word and any size suffix.
    ''' </summary>
    Private Sub AddTabFileColumnMetadata(tblName As String)
        Try
            MapInfoGis.MiDo($"MetaData Table {tblName} DropKey ""\column"" Hierarchical", True)
            Dim count = MapInfoGis.MiEval($"TableInfo({tblName}, 4)", True)
            For i = 1 To Extensions.ObjectExtensions.ConvertTo(Of Integer)(count)
                Dim name = MapInfoGis.MiEval($"ColumnInfo({tblName}, ""col{i}"", 1)", True)
                ' An unconvertible type falls back to -1, which matches no case, so value and
                ' addit stay empty and the key holds only the column name followed by " ;".
                Dim type = Extensions.ObjectExtensions.ConvertTo(Of Integer)(MapInfoGis.MiEval($"ColumnInfo({tblName}, ""col{i}"", 3)", True), -1)
                Dim value = ""
                Dim addit = ""

                Select Case type
                    Case 1 ' char
                        value = "Char"
                        addit = $" ({MapInfoGis.MiEval($"ColumnInfo({tblName}, ""col{i}"", 4)", True)})"
                    Case 2 ' decimal
                        value = "Decimal"
                        ' Example: a decimal column 2 named Amount whose attributes 4 and 5 return
                        ' 10 and 2 is stored under "\column\2" as "Amount Decimal (10,2) ;".
                        addit = $" ({MapInfoGis.MiEval($"ColumnInfo({tblName}, ""col{i}"", 4)", True)},{MapInfoGis.MiEval($"ColumnInfo({tblName}, ""col{i}"", 5)", True)})"
                    Case 3 ' integer
                        value = "Integer"
                    Case 4 ' small int
                        value = "Smallint"
                    Case 5 ' date
                        value = "Date"
                    Case 6 ' logical
                        value = "Logical"
                    Case 7 ' graphic
                        value = "Graphic"
                    Case 8 ' float
                        value = "Float"
                    Case 37 ' time
                        value = "Time"
                    Case 38 ' datetime
                        value = "DateTime"
                End Select
                MapInfoGis.MiDo($"MetaData Table {tblName} SetKey ""\column\{i}"" To ""{name} {value}{addit} ;""", True)
            Next
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the SELECT text that is used when a database table is opened in MapInfo. Columns are
    ''' de-duplicated first. A column without a display name is written by its plain name. A spatial
    ''' column with a display name becomes OBJECT. Any other column becomes "Name" AS "DisplayName".
    ''' Each entry is then passed through Quote with the double-quote character unless it already
    ''' starts with one, so an aliased column is not quoted twice.
    ''' </summary>
    Private Function GetSqlQuery(tbl As Table, schemaName As String) As String
        Dim columnsList = tbl.ColumnsForQuery().Distinct().ToList()

        Dim columnsStringList = New List(Of String)
        For Each col As ColumnInfo In columnsList
            Dim str = If(col.DisplayName.IsEmpty(),
                col.Name,
                If(col.IsUsedSpatial, "OBJECT", $"{Extensions.StringExtensions.Quote(col.Name, Chr(34), Chr(34))} AS {Extensions.StringExtensions.Quote(col.DisplayName, Chr(34), Chr(34))}"))
            columnsStringList.Add(If(Extensions.StringExtensions.StartsWithIC(str, Chr(34)),
                                     str,
                                     Extensions.StringExtensions.Quote(str, Chr(34), Chr(34))))
        Next
        ' With no query columns, the statement falls back to selecting every column with "*".
        Dim mainColumns = If(columnsStringList.Count > 0, columnsStringList.Join(", "), "*")

        ' The optional filter comes from the MainTableQueryStr metadata. When present it is
        ' wrapped as Where (filter); otherwise an empty string leaves the statement unfiltered.
        Dim whereClause As String = tbl.GetTableMetaDataValue(TableMetaDataKey.MainTableQueryStr, False).ToString()
        Dim queryWhere = If(whereClause.IsNotEmpty(),
            String.Format("Where ({0})", whereClause),
            "")

        ' MSSQL uses a three-part database.schema.table name and PostgreSQL a two-part
        ' schema.table name. Oracle uppercases the columns, schema, table and the whole WHERE
        ' text, including any literals in it. Any other table type yields an empty query.
        Select Case tbl.Type()
            Case IGis.TableType.MSSQL
                Return $"Select {mainColumns} From {Extensions.StringExtensions.Quote(tbl.DatabasePath.DatabaseName, Chr(34), Chr(34))}.{Extensions.StringExtensions.Quote(schemaName, Chr(34), Chr(34))}.{Extensions.StringExtensions.Quote(tbl.DbName, Chr(34), Chr(34))} {queryWhere}"
            Case IGis.TableType.ORACLE
                Return $"Select {mainColumns.ToUpper()} From {Extensions.StringExtensions.Quote(schemaName.ToUpper(), Chr(34), Chr(34))}.{Extensions.StringExtensions.Quote(tbl.DbName.ToUpper(), Chr(34), Chr(34))} {queryWhere.ToUpper()}"
            Case IGis.TableType.POSTGRESQL
                Return $"Select {mainColumns} From {Extensions.StringExtensions.Quote(schemaName, Chr(34), Chr(34))}.{Extensions.StringExtensions.Quote(tbl.DbName, Chr(34), Chr(34))} {queryWhere}"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' VB Static locals persist across calls on this instance, and they form the state of path
    ''' reuse. savedPath and relativePath remember a location the user chose to reuse. reactOnChange
    ''' controls whether the yes/no prompt is shown before the browser dialog opens.
    ''' </summary>
    Private Sub ConflictManagement(oldRelativeFilename As String, tbl As Table, showmsgonlyonce As Boolean)

        Static reactOnChange As Boolean = True
        Static savedPath As FilePath = Nothing
        Static relativePath As String = String.Empty

        Dim msg As String
        If oldRelativeFilename = "" Then
            msg = $"Die Tabelle {Extensions.StringExtensions.Highlight(tbl.DisplayName)} wurde nicht gefunden. Wollen Sie sie aus einem anderen Pfad zuordnen?"
        Else
            msg = $"Die Datei {Extensions.StringExtensions.Highlight(oldRelativeFilename)} wurde nicht gefunden. Wollen Sie sie aus einem anderen Pfad zuordnen?"
        End If

        ' file/dir (path) doesnt exists, open dialog for select correct file
        Try
            ' With a remembered path, the table's file name is mapped to a new relative path under
            ' savedPath.NetworkPath. If that file exists, the table is opened and the new path is
            ' persisted without any dialog.
            If Not savedPath Is Nothing Then
                Dim newRelPath As String = savedPath.GetNewRelativePathFor(Path.GetFileName(tbl.FileName), relativePath)
                Dim newFilename As String = Path.Combine(savedPath.NetworkPath, newRelPath)
                If File.Exists(newFilename) Then
                    OpenTableGisTab(tbl, newFilename)
                    ' Change Filepath on succesfull change
                    Using ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL()
                        ProjektManagementDataStoreBL.ChangeFilePath(tbl, savedPath, newRelPath, tbl.Group)
                    End Using
                    Return
                Else
                    ' The remembered path did not contain the file, so it is discarded and the
                    ' method calls itself once. The failed candidate becomes the name in the
                    ' prompt, and because savedPath is now Nothing, the recursion goes straight to
                    ' the dialog loop.
                    savedPath = Nothing
                    ConflictManagement(newFilename, tbl, showmsgonlyonce)
                    Return
                End If
            End If
        Catch ex As Exception
            If Project.Management.Shared.Helper.MessageBoxYesNo(msg, title:=Nothing, TaskDialog.TaskDialogIcon.Warning) <> MessageBoxResult.Yes Then
                Return
            End If
        End Try

        Dim cont = False
        Dim externalFilepath As FilePath
        Dim externalFilename As String
        Dim counter As Integer = 0

        ' Allows at most ten passes. counter is checked before it is incremented, so the abort
        ' message appears at the start of an eleventh pass, after ten dialogs. A dialog confirmed
        ' without a selection starts another pass.
        Do Until cont
            If counter >= 10 Then
                Project.Management.Shared.Helper.MessageBoxOk(
                    $"Nach dem {10}. Versuch eine neue Datei zuzuordnen, wird der Vorgang nun abgebrochen.", TaskDialog.TaskDialogIcon.Information)
                Return
            End If

            counter += 1
            ' From the second pass on, the prompt carries the attempt number, e.g. "(Versuch
            ' 3/10)". When showmsgonlyonce is True, the method returns here without showing any
            ' dialog.
            If reactOnChange Then
                Dim newMsg As String = msg
                If counter > 1 Then
                    newMsg = $"{msg} (Versuch {counter}/{10})"
                End If

                If Not showmsgonlyonce Then
                    If Project.Management.Shared.Helper.MessageBoxYesNo(newMsg, showmsgonlyonce, TaskDialog.TaskDialogIcon.Warning, "Diese Meldung nicht mehr anzeigen") <> MessageBoxResult.Yes Then
                        Return
                    End If
                Else
                    Return
                End If
            End If

            Dim window = New GroupManagement.TableBrowser(tbl)
            If window.ShowDialog() Then
                If Not window.SelectedItem Is Nothing Then
                    ' we have a selected file
                    reactOnChange = False
                    ' For a file choice, the table is opened from the chosen file and the group's
                    ' file path is persisted. Answering Yes stores the folder and the relative
                    ' path for later conflicts and returns. Answering No falls through, which
                    ' resets reactOnChange and ends the loop.
                    Select Case window.TableType
                        Case TableTypeEnum.File
                            externalFilepath = window.SelectedItem.FilePath
                            externalFilename = window.SelectedItem.FileName

                            OpenTableGisTab(tbl, externalFilename)

                            ' Change Filepath on succesfull change
                            Using ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL()
                                ProjektManagementDataStoreBL.ChangeFilePath(tbl, tbl.Group, externalFilepath, externalFilename)

                                If Project.Management.Shared.Helper.MessageBoxYesNo("Der Pfad wurde erfolgreich zugewiesen. Soll er bei den nächsten Pfadkonflikten auch verwendet werden?", title:=Nothing, TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.Yes Then
                                    relativePath = externalFilepath.GetRelativPathTo(externalFilename)
                                    savedPath = externalFilepath
                                    reactOnChange = False
                                    Return
                                End If
                            End Using
                        Case TableTypeEnum.Database

                            Dim externalDbPath As DatabasePath = window.SelectedItem.DatabasePath

                            Using ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL()
                                ProjektManagementDataStoreBL.ChangeDatabasePath(tbl, externalDbPath)
                            End Using

                            ' The database path reference is reloaded after ChangeDatabasePath so
                            ' that OpenTableGisDb reads the new connection settings rather than
                            ' the previously loaded ones.
                            tbl.DatabasePathReference.Load()
                            OpenTableGisDb(tbl)

                            If Project.Management.Shared.Helper.MessageBoxYesNo("Der Pfad wurde erfolgreich zugewiesen. Soll er bei den nächsten Pfadkonflikten auch verwendet werden?", title:=Nothing, TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.Yes Then
                                ' On Yes, every table of the group that does not exist is matched
                                ' by display name against the browser's items and given that
                                ' item's database path. These tables are only reassigned and
                                ' reloaded here; they are not opened.
                                For Each tblas As Table In tbl.Group.Table.OrderBy(Function(t) t.Order)
                                    If Not tblas.TableExists() Then

                                        For Each tablestuff In window.Items
                                            If tblas.DisplayName = tablestuff.Name Then
                                                Dim externalDb As DatabasePath = tablestuff.DatabasePath

                                                Using ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL()
                                                    ProjektManagementDataStoreBL.ChangeDatabasePath(tblas, externalDb)
                                                End Using

                                                tblas.DatabasePathReference.Load()

                                            End If

                                        Next

                                    End If
                                Next
                                reactOnChange = False
                                Return
                            End If
                    End Select
                    reactOnChange = True
                    cont = True
                End If
            Else
                ' cancelled by user   
                Return
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Non-database tables are ignored. The schema comes from the table or, when that is empty,
    ''' from its database path. OpenInMi decides between a TAB open backed by the GetSqlQuery text
    ''' and an MI_XSUPERTABLE open with an empty query. The TAB file is placed under DbTabPath and
    ''' named from the display name; for example, "Roads" becomes tmpDBRoads.tab.
    ''' </summary>
    Private Sub OpenTableGisDb(ByRef tbl As Table)
        ' if this is a sql-server, oracle or postgresql open table in cynodor        
        If Not tbl.IsDatabase() Then
            Return
        End If

        Dim schemaName As String = If(tbl.Schema.IsNotEmpty(), tbl.Schema, tbl.GetSchemaFromDbPath)
        Dim tableParams As New Contracts.Gis.IGisData.ITable.TableParams With {
        .TableType = tbl.Type(),
        .DbmsConnSettings = tbl.DatabasePath.ToDbSettings(),
        .DbmsTable = tbl.DbName,
        .DbmsSchema = schemaName,
        .DbmsQuery = If(tbl.OpenInMi(), GetSqlQuery(tbl, schemaName), ""),
        .DbmsOpenType = If(tbl.OpenInMi(),
                           Contracts.Gis.IGisData.ITable.DbmsOpenType.TAB,
                           Contracts.Gis.IGisData.ITable.DbmsOpenType.MI_XSUPERTABLE),
        .Path = Path.Combine(CynoDor.Project.Management.Shared.Globals.AppInfo.DbTabPath, $"tmpDB{tbl.DisplayName}.tab"),
        .Name = tbl.DisplayName,
        .Hide = tbl.Hide.GetValueOrDefault(),
        .Autokey = tbl.AutoKey(),
        .UserEditOff = tbl.UserEditOff(),
        .FastEditOn = tbl.FastEditOn(),
        .UndoOff = tbl.UndoOff(),
        .UserMapOff = tbl.UserMapOff(),
        .UserBrowseOff = tbl.UserBrowseOff(),
        .UserCloseOff = tbl.UserCloseOff(),
        .UserRemoveMapOff = tbl.UserRemoveMapOff(),
        .UserDisplayMapOff = tbl.UserDisplayMapOff()
    }

        OpenTableGis(tbl, tableParams)
    End Sub

    ''' <summary>
    ''' Returns without opening anything unless the table is a TAB and OpenInMi is set. The caller
    ''' in ConflictManagement still persists the new path in that case.
    ''' </summary>
    Private Sub OpenTableGisTab(ByRef tbl As Table, filename As String)
        ' if this is not a mi tab (but a saved query), return
        If Not tbl.IsTab() OrElse Not tbl.OpenInMi() Then
            Return
        End If

        Dim tableParams As New Contracts.Gis.IGisData.ITable.TableParams With {
        .TableType = Contracts.Gis.IGis.TableType.MITAB,
        .Path = filename,
        .Name = tbl.DisplayName,
        .UserEditOff = tbl.UserEditOff(),
        .FastEditOn = tbl.FastEditOn(),
        .UndoOff = tbl.UndoOff(),
        .UserMapOff = tbl.UserMapOff(),
        .UserBrowseOff = tbl.UserBrowseOff(),
        .UserCloseOff = tbl.UserCloseOff(),
        .UserRemoveMapOff = tbl.UserRemoveMapOff(),
        .UserDisplayMapOff = tbl.UserDisplayMapOff()
    }

        OpenTableGis(tbl, tableParams)

    End Sub

    ''' <summary>
    ''' ReadOnly starts as False. In RunTimeManagement every table opens read-only. Otherwise the
    ''' group state sets it: Auto makes it read-only, Member and Editor make it writable, and any
    ''' other state leaves it False. The table's own ReadOnly flag can then only tighten this.
    ''' Control tables are always hidden and read-only, whatever came before.
    ''' </summary>
    Private Sub OpenTableGis(ByRef tbl As Table, tblParams As Contracts.Gis.IGisData.ITable.TableParams)
        Try
            tblParams.ReadOnly = False
            If CynoDor.Project.Management.Shared.Globals.AppInfo.UserState = UserState.RunTimeManagement Then
                tblParams.ReadOnly = True
            Else
                tbl.GroupReference.LazyLoad()
                Select Case tbl.Group.GetGroupUserState(CynoDor.Project.Management.Shared.Globals.AppInfo.User)
                    Case GroupUserState.Auto
                        tblParams.ReadOnly = True
                    Case GroupUserState.Member
                        tblParams.ReadOnly = False
                    Case GroupUserState.Editor
                        tblParams.ReadOnly = False
                End Select

                If tbl.ReadOnly = True Then tblParams.ReadOnly = True
            End If

            If tbl.Hide = True Then tblParams.Hide = True
            If tbl.IsControlTable Then
                tblParams.Hide = True
                tblParams.ReadOnly = True
            End If

            Globals.Info.Debug.Write($"{tbl.DisplayName} before openMI", "LoadGroup")
            ' The table is opened through the GIS data entry registered under the params' name.
            ' Any failure is shown to the user rather than only logged.
            Gis.GisData.Table(tblParams.Name).OpenTable(tblParams)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Opening and closing the group's style table are both delegated to StyleBL with the current
    ''' user and the GIS data layer.
    ''' </summary>
    Private Sub OpenStyleTable(currentGroup As Group)
        StyleBL.Open(currentGroup, CynoDor.Project.Management.Shared.Globals.AppInfo.User, Gis.GisData)
    End Sub

    Private Sub CloseStyleTable(currentGroup As Group)
        StyleBL.Close(currentGroup, CynoDor.Project.Management.Shared.Globals.AppInfo.User, Gis.GisData)
    End Sub

    ''' <summary>
    ''' One data store is shared by the whole batch and disposed after the last group. Each group
    ''' goes to the single-group overload, and only groups for which that overload returns False are
    ''' collected. An empty input therefore yields an empty list.
    ''' </summary>
    Public Function LoadGroup(ByRef grps As List(Of Group), addMap As Boolean) As IEnumerable(Of Group)
        Dim unloadedGroups As List(Of Group) = New List(Of Group)

        Using ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL()
            For Each grp As Group In grps
                Dim loaded As Boolean = LoadGroup(grp, ProjektManagementDataStoreBL, addMap)
                If Not loaded Then unloadedGroups.Add(grp)
            Next
        End Using

        Return unloadedGroups
    End Function
End Class
