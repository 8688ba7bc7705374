' Describes the DeveloperMakro table's schema as name constants plus a GetTabInfo method.
' GetTabInfo returns a new TableInfo each time. Its first column is MakroName, since this table
' declares no ID column.
Imports CynoDor.Contracts.Data

Namespace Data.Tables.Gcf
Public Class DeveloperMakro

    Public Const TableName As String = "DeveloperMakro"

    Public Const ColMakroname As String = "MakroName"

    Public Const ColMakromenu As String = "MakroMenu"

    Public Const ColMakrotext As String = "MakroText"

    Public Const ColSortierung As String = "Sortierung"

    Public Const ColButtonpad As String = "Buttonpad"

    Public Const ColIcon As String = "Icon"

    ''' <summary>
    ''' Adds six columns in a fixed order. Five are String columns with a size, and Sortierung is a
    ''' Short ("System.Int16", -32768 to 32767). AllowNull is never set, so every column keeps
    ''' ColumnInfo's default.
    ''' </summary>
    Public Shared Function GetTabInfo() As DataTools.TableInfo
        Dim tabInfo As New DataTools.TableInfo
        tabInfo.TableName = TableName
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColMakroname, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColMakromenu, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        ' MakroText gets the size 536870910, far above the 50 given to every other text column
        ' here.
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColMakrotext, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 536870910})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColSortierung, .DataTypeFullName = GetType(Short).FullName})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColButtonpad, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        tabInfo.ColumnInfos.Add(New DataTools.ColumnInfo() With {
                .ColumnName = ColIcon, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
        Return tabInfo
    End Function

End Class

End Namespace
