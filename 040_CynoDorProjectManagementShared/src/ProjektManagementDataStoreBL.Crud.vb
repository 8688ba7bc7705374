' Part of the data-store business class that covers create, read, update and delete work on
' tables, file and database paths, per-user table styles, table metadata and group collections,
' all through the shared DataStore context. Most Create methods only build a detached entity, and
' the matching Add method registers it with the context. Changes stay pending until SaveChanges is
' called, except in the path changers and the group collection add. ChangeDatabasePath works on a
' separate store instance that it disposes, not on this one.
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity
Imports CynoDor.Shared
Imports CynoDor.Data.SqlServer
Imports System.Xml.Linq

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "CRUD"

#Region "FilePath"

    Public Sub ChangeFilePath(tbl As Table, fPath As FilePath, newFileName As String, group As Group)
        ' The table is found by display name within the given group. An unknown name ends the
        ' method quietly, with nothing changed.
        Dim tblEntity = GetTableByDisplayName(tbl.DisplayName, group)
        If tblEntity Is Nothing Then Return
        ' First throws when no stored FilePath has this ID, so the path must already exist in the
        ' store.
        Dim fPathEntity = GetFilePath.First(Function(p) p.FilePathID = fPath.FilePathID)
        tblEntity.FilePath = fPathEntity
        tblEntity.FileName = newFileName
        SaveChanges()
    End Sub

    Public Function GetDefaultFilepath(networkPath As String) As FilePath
        Try
            ' Removes one trailing separator so that the value matches stored paths, for example
            ' C:\Data\ becomes C:\Data.
            If networkPath.EndsWithIC(IO.Path.DirectorySeparatorChar) Then
                networkPath = networkPath.Substring(0, networkPath.Length - 1)
            End If

            If networkPath.IsNotNull Then
                ' The comparison ignores case because both sides are lowered.
                Dim fPath = GetFilePath.FirstOrDefault(Function(p) p.NetworkPath.ToLower = networkPath.ToLower)
                ' A stored path is returned only if its directory exists at the moment. Otherwise
                ' the method falls through to Nothing.
                If fPath.IsNotNull AndAlso IO.Directory.Exists(fPath.NetworkPath) Then Return fPath
            End If
        Catch ex As Exception
            ' Any exception is logged and turned into a Nothing result rather than being rethrown.
            ApplicationInfo.GetInfo.Protocol.Write(ex)

        End Try
        Return Nothing
    End Function

#End Region

#Region "DatabasePath"
    Public Sub ChangeDatabasePath(tbl As Table, dPath As DatabasePath)
        ' Uses a store instance taken from ApplicationInfo and disposed at End Using, so the
        ' lookup, the change and the save all happen there and not in this instance's context.
        Using sys = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            Dim tblEntity = sys.GetTableByDisplayName(tbl.DisplayName, tbl.Group)
            If tblEntity Is Nothing Then Return

            Dim dbPathEntity = sys.GetDatabasePath.First(Function(p) p.DatabasePathID = dPath.DatabasePathID)
            tblEntity.DatabasePath = dbPathEntity
            ' Clearing FileName ties the table to the database path alone.
            tblEntity.FileName = Nothing
            sys.SaveChanges()
        End Using
    End Sub
#End Region

#Region "Table"

    ''' <summary>
    ''' Checks whether any local table file does not exists anymore.
    ''' </summary>
    Public Function GetConflictTables(group As Group) As List(Of Table)
        Dim tables = GetTables(group)
        ' Returns Nothing, not an empty list, both when the group has no tables and when every
        ' table still exists. Callers must check for Nothing.
        If tables.Count > 0 Then
            Dim conflictTables = New List(Of Table)
            For Each tbl In tables
                If tbl.TableExists Then
                    Continue For
                Else
                    conflictTables.Add(tbl)
                End If
            Next
            If conflictTables.Count > 0 Then Return conflictTables
        End If
        Return Nothing
    End Function

    Public Function GetTable(tableId As Guid) As Table
        Return (From tbl In DataStore.Table
                Where tbl.TableID = tableId).FirstOrDefault
    End Function

    Public Function GetTableWithDbPathAndColumnInfo(tableId As Guid) As Table
        ' Eager-loads DatabasePath and ColumnInfo so they are available without further queries.
        Return (From t In DataStore.Table.Include(Function(t) t.DatabasePath).Include(Function(t) t.ColumnInfo)
                Where t.TableID = tableId
                Select t).FirstOrDefault
    End Function

    Public Function CreateTable(name As String, group As Group, order As Integer) As Table
        ' The new table has a fresh Guid and is not yet in the store. AddTable must be called to
        ' register it.
        Dim tbl = Table.CreateTable(Guid.NewGuid, name, order)
        tbl.ReadOnly = False
        tbl.Group = group
        Return tbl
    End Function

    Public Sub AddTable(tbl As Table)
        DataStore.AddToTable(tbl)
        AddTableToRecycleBin(tbl)
        ' Besides adding the entity, the table is placed in the recycle bin and in the group
        ' collections, and its column infos are refreshed starting from an empty list. No save
        ' happens here.
        AddTable2GroupCollections(tbl)

        Dim colInfoBl As New ColumnInfoBL(Me.DataStore)
        colInfoBl.RefreshColumnInfosOfNewTable(tbl, New List(Of ColumnInfo), True, True)
    End Sub

    Public Sub AddTableToRecycleBin(tbl As Table)
        RecycleBin.RecycleTable(tbl)
    End Sub

#End Region

#Region "TableStyle"

    Private Function CreateTableStyle(table As Table, user As User, style As XElement) As TableStyle
        ' Integer.Parse throws if the Sort attribute is missing or not an integer. The element's
        ' text becomes the style.
        Dim tblStyle = TableStyle.CreateTableStyle(Guid.NewGuid, style.Value, Integer.Parse(style.@Sort))
        ' Table and user are reloaded by ID from this DataStore, so the style refers to entities
        ' queried from this context.
        tblStyle.Table = GetTable(table.TableID)
        tblStyle.User = GetUser(user.UserID)
        Return tblStyle
    End Function
    Private Sub AddToTableStyle(tableStyle As TableStyle)
        DataStore.AddToTableStyle(tableStyle)
    End Sub

    Public Function GetTableStyle(table As Table, user As User) As TableStyle
        Return (From ts In DataStore.TableStyle Where ts.Table.TableID = table.TableID AndAlso ts.User.UserID = user.UserID).FirstOrDefault
    End Function

    Public Sub MergeTableStyle(table As Table, user As User, style As XElement)
        Dim tblStyle = GetTableStyle(table, user)
        ' At most one style per table and user is expected. An existing one is overwritten in
        ' place, otherwise a new one is created and added. Nothing is saved here.
        If tblStyle IsNot Nothing Then
            tblStyle.Style = style.Value
            tblStyle.Order = style.@Sort
        Else
            tblStyle = CreateTableStyle(table, user, style)
            AddToTableStyle(tblStyle)
        End If
    End Sub

#End Region

#Region "TableMetaData"

    Public Function CreateTableMetaData(table As Table, key As String, value As String) As TableMetaData
        Dim tblMetaData = TableMetaData.CreateTableMetaData(Guid.NewGuid, key, value)
        tblMetaData.Table = table
        Return tblMetaData
    End Function
    Public Sub AddToTableMetaData(tblMetaData As TableMetaData)
        DataStore.AddToTableMetaData(tblMetaData)
    End Sub
    Public Sub AddTableMetaData(tableId As Guid, key As String, value As String)
        CreateTableMetaData(GetTable(tableId), key, value)
    End Sub

    ''' <summary>
    ''' TableMetaData löschen.
    ''' </summary>
    ''' <param name="tableId">ID der Table.</param>
    Public Sub DeleteTableMetaData(tableId As Guid, key As String)
        ' Marks every entry whose key matches, ignoring case, for deletion. The rows go only on
        ' the next SaveChanges.
        For Each tblMetaData In GetTableMetaData(tableId, key)
            DataStore.DeleteObject(tblMetaData)
        Next
    End Sub

    Public Sub DeleteTableMetaData(tblMetaData As TableMetaData)
        ' Matches by ID against this context, so the passed object itself need not come from it.
        Dim metaDataItems = From tm In DataStore.TableMetaData
                            Where tm.TableMetaDataID = tblMetaData.TableMetaDataID
                            Select tm
        For Each tm In metaDataItems
            DataStore.DeleteObject(tm)
        Next
    End Sub

    Public Sub MergeTableMetaData(tableId As Guid, key As String, value As String)
        Dim tblMetaData = GetTableMetaData(tableId, key)
        ' If duplicates of the key exist, all of them get the new value.
        If tblMetaData.Count > 0 Then
            For Each m In tblMetaData
                m.Value = value
            Next
        Else
            AddTableMetaData(tableId, key, value)
        End If
    End Sub

    Private Function GetTableMetaData(tableId As Guid, key As String) As IQueryable(Of TableMetaData)
        ' Lowering both sides makes "Width" and "width" the same key. The result is a deferred
        ' query, so Count and For Each in MergeTableMetaData each run it again.
        Return From m In DataStore.TableMetaData
               Where m.Table.TableID = tableId AndAlso (m.Key.ToLower = key.ToLower)
    End Function
#End Region

#Region "GroupCollection"
    Private Function CreateGroupCollection(name As String, mapSize As String, mapCommand As String, mapSettings As String) As GroupCollection
        Return GroupCollection.CreateGroupCollection(Guid.NewGuid, name, mapSize, mapCommand, mapSettings)
    End Function
    Private Sub AddToGroupCollection(groupCollection As GroupCollection)
        DataStore.AddToGroupCollection(groupCollection)
        ' Unlike the table and metadata adds, this one saves at once.
        SaveChanges()
    End Sub
    Public Function AddToGroupCollection(name As String, mapSize As String, mapCommand As String, mapSettings As String, user As User, usergrp As UserGroup) As GroupCollection
        Dim grpCollection = CreateGroupCollection(name, mapSize, mapCommand, mapSettings)
        grpCollection.User = user
        grpCollection.UserGroup = usergrp
        ' LastOpened is stamped with the local time of creation.
        grpCollection.LastOpened = Date.Now
        AddToGroupCollection(grpCollection)
        Return grpCollection
    End Function

    Public Function GetDisplayCategory(displaycategory As String) As String
        'Spezialbehandlung f. ProtokollItemdefinitionen:

        'Wenn es einen Doppelpunkt als Trennzeichen gibt
        If displaycategory.Contains(":") Then
            'so gliedern wir die String in zwei Teile
            Dim pos = InStr(1, displaycategory, ":")
            ' InStr is 1-based, so subtracting one gives the length of the text before the first
            ' colon. For example, "Protokoll:Eintrag" gives 10, then 9, then "Protokoll". A
            ' leading colon yields an empty string.
            pos -= 1
            displaycategory = displaycategory.Substring(0, pos)
        End If

        ' Text without a colon is returned unchanged.
        Return displaycategory
    End Function
#End Region

#End Region

End Class
