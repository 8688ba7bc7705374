' Describes GroupFolderMetaData, which stores key/value entries belonging to group folders.
' GetTabInfo returns a TableInfo with a Guid key, the owning GroupFolderID, Key and Value text,
' and optional Category and Description. It also adds a primary key and a TabDef relationship to
' the GroupFolder table, joined on GroupFolderID.
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo
Imports CynoDor.Contracts.Data

Namespace Tables
Public Class GroupFolderMetaData
  Public Const TableName As String = "GroupFolderMetaData"
  Public Const ColGroupFolderMetaDataId As String = "GroupFolderMetaDataID"
  Public Const ColGroupFolderID As String = "GroupFolderID"
  Public Const ColKey As String = "Key"
  Public Const ColValue As String = "Value"
  Public Const ColCategory As String = "Category"
  Public Const ColDescription As String = "Description"

  Public Shared Function GetTabInfo() As TableInfo

    Dim tabInfo As New TableInfo
    tabInfo.TableName = TableName

    ' The key column object is reused below as the only column of the primary key.
    Dim colInfo As IColumnInfo = New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupFolderMetaDataId, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
    tabInfo.ColumnInfos.Add(colInfo)
    ' GroupFolderID, Key and Value set no AllowNull, unlike Category and Description. Value also
    ' has no ColumnSize, so its length is whatever the ColumnInfo defaults give.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupFolderID, .DataTypeFullName = GetType(Guid).FullName})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCategory, .DataTypeFullName = GetType(String).FullName, .AllowNull = True, .ColumnSize = 150})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 500, .AllowNull = True})

    ' The key name is built from TableName, giving "PK_GroupFolderMetaData".
    tabInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
    tabInfo.PrimaryKey.ColumnInfos.Add(colInfo)

    ' "GroupFolder" is a literal equal to GroupFolder.TableName. ColGroupFolderID fills both
    ' column lists because the column has the same name in both tables.
    Dim relationShip = New RelationShipInfo With {.PrimaryKeyTableName = "GroupFolder", .ForeignKeyTableName = TableName, .RelationShipType = RelationShipType.TabDef}
    relationShip.PrimaryKeyColumns.Add(ColGroupFolderID)
    relationShip.ForeignKeyColumns.Add(ColGroupFolderID)
    tabInfo.RelationShipInfos.Add(relationShip)

    Return tabInfo

  End Function
End Class

End Namespace
