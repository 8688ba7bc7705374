' Describes the GroupFolder table, whose rows can point to a parent row in the same table.
' GetTabInfo returns a TableInfo with a Guid key, a nullable ParentID, a name and an order value.
' It also adds a primary key and a foreign key from ParentID back to GroupFolderID.
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo
Imports CynoDor.Contracts.Data

Namespace Tables
Public Class GroupFolder
  Public Const TableName As String = "GroupFolder"
  Public Const ColGroupFolderId As String = "GroupFolderID"
  Public Const ColParentId As String = "ParentID"
  Public Const ColName As String = "Name"
  Public Const ColOrder As String = "Order"

  Public Shared Function GetTabInfo() As TableInfo

    Dim tabInfo As New TableInfo
    tabInfo.TableName = TableName
    ' The key column object is kept in colInfo because it is added to ColumnInfos and again to the
    ' primary key.
    Dim colInfo As IColumnInfo = New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupFolderId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
    tabInfo.ColumnInfos.Add(colInfo)
    ' ParentID is the only nullable column, so a row can be stored with no parent.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColParentId, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255})
    ' Order defaults to -1 when a row is inserted without a value for it.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColOrder, .DataTypeFullName = GetType(Integer).FullName, .DefaultValue = "-1"})

    tabInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
    tabInfo.PrimaryKey.ColumnInfos.Add(colInfo)

    ' Both table names are TableName, so this is a self-reference: GroupFolderID is the referenced
    ' key and ParentID is the referencing column.
    Dim relationShip = New RelationShipInfo With {.PrimaryKeyTableName = TableName, .ForeignKeyTableName = TableName, .RelationShipType = RelationShipType.ForeignKey}
    relationShip.PrimaryKeyColumns.Add(ColGroupFolderId)
    relationShip.ForeignKeyColumns.Add(ColParentId)
    tabInfo.RelationShipInfos.Add(relationShip)
    Return tabInfo

  End Function

End Class
End Namespace
