' Describes the DevMenu table's schema. GetTabInfo builds it from the name constants and, unlike
' the other table classes in this folder, states AllowNull explicitly for every column. Each call
' returns a new TableInfo in the order of its Add calls.
Imports CynoDor.Contracts.Data

Namespace Data.Tables.Gcf
Public Class DevMenu

    Public Const TableName As String = "DevMenu"

    Public Const ColId As String = "ID"

    ''' <summary>
    ''' ParentID is an Integer like ID and is declared non-nullable.
    ''' </summary>
    Public Const ColParentId As String = "ParentID"

    Public Const ColName As String = "Name"

    Public Const ColTooltip As String = "ToolTip"

    Public Const ColTyp As String = "Typ"

    Public Const ColTypId As String = "TypID"

    Public Const ColIconId As String = "IconID"

    Public Const ColIconDll As String = "IconDLL"

    ''' <summary>
    ''' The ID, ParentID, Name, IconID and IconDLL columns set AllowNull to False. The ToolTip, Typ
    ''' and TypID columns set it to True. Because the flag is set on every column, ColumnInfo's
    ''' default for AllowNull does not affect this table.
    ''' </summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As New DataTools.TableInfo
        tabInfo.TableName = TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = False})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColParentId, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = False})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTooltip, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 254, .AllowNull = True})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTyp, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColTypId, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColIconId, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = False})
        ' IconDLL is required text of up to 100 characters, while IconID beside it is a required
        ' Integer.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColIconDll, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = False})
        Return tabInfo
    End Function

End Class
End Namespace
