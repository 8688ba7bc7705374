' Defines the ColumnInfo table, whose rows describe columns and are tied to rows of the table
' named "Table" through TableID. GetTabInfo returns a new TableInfo containing a Guid key and the
' TableID reference. It also adds required text columns for name and types, nullable integers for
' length, decimals and index, a required sequence number and a set of nullable Boolean flags. It
' ends with a primary key on the Guid and a TabDef relationship to "Table". Each Col constant is
' the column name used in the schema, so row-handling code can use it instead of a literal.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

''' <summary>
''' This class shares its name with CynoDor.Data.DataTools.ColumnInfo. Inside it the bare name
''' means this class, which is why the data tools type is always written out in full.
''' </summary>
Public Class ColumnInfo

  Public Const TableName As String = "ColumnInfo"

  ''' <summary>
  ''' ColColumnInfoID is the key column; ColTableID carries the reference to the parent table that
  ''' GetTabInfo declares in its relationship.
  ''' </summary>
  Public Const ColColumnInfoID As String = "ColumnInfoID"
  Public Const ColTableID As String = "TableID"

  Public Const ColName As String = "Name"
  Public Const ColDisplayName As String = "DisplayName"
  Public Const ColNetType As String = "NetType"
  Public Const ColDataType As String = "DataType"
  Public Const ColDataTypeLength As String = "DataTypeLength"
  Public Const ColDataTypeDecimals As String = "DataTypeDecimals"
  Public Const ColSequenceNumber As String = "SequenceNumber"
  Public Const ColIsPrimaryKey As String = "IsPrimaryKey"
  Public Const ColFormat As String = "Format"
  Public Const ColIsIncludedInQuery As String = "IsIncludedInQuery"
  Public Const ColIsForSearchDialog As String = "IsForSearchDialog"
  Public Const ColIsForFileCard As String = "IsForFileCard"
  Public Const ColHasHyperlink As String = "HasHyperlink"
  Public Const ColHasFileLink As String = "HasFileLink"
  Public Const ColHasPictureHeaderLink As String = "HasPictureHeaderLink"
  Public Const ColIsForEqualitySearch As String = "IsForEqualitySearch"
  Public Const ColIsSpatial As String = "IsSpatial"
  Public Const ColIndex As String = "Index"

  ''' <summary>
  ''' Builds a fresh TableInfo on every call, so a caller changing the result does not affect later
  ''' calls. ColumnInfos follows the order of the Add calls, not the order of the constants above.
  ''' For example, Format is added before IsPrimaryKey.
  ''' </summary>
  Public Shared Function GetTabInfo() As TableInfo

    Dim tabInfo As New TableInfo
    tabInfo.TableName = TableName

    ' The key column object is kept in colInfo so it can be added again to the primary key further
    ' down.
    Dim colInfo As IColumnInfo = New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColColumnInfoID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
    tabInfo.ColumnInfos.Add(colInfo)

    ' TableID sets neither AllowNull nor a default, so its nullability comes from the ColumnInfo
    ' defaults. Its name matches the column the relationship below pairs it with in "Table".
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableID, .DataTypeFullName = GetType(Guid).FullName})

    ' Name, DisplayName, NetType and DataType are the required text columns, with AllowNull False
    ' and sizes 50, 50, 20 and 50.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDisplayName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColNetType, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 20, .AllowNull = False})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataType, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = False})
    ' Length and decimals are nullable, while SequenceNumber two lines down is required.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataTypeLength, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDataTypeDecimals, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSequenceNumber, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = False})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColFormat, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 20, .AllowNull = True})
    ' From here to IsSpatial every flag is a nullable Boolean with no default, so a row can leave
    ' any of them unset.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIsPrimaryKey, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIsIncludedInQuery, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIsForSearchDialog, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIsForFileCard, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIsForEqualitySearch, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHasHyperlink, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHasFileLink, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHasPictureHeaderLink, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIsSpatial, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColIndex, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})

    ' The key name is built from TableName, giving "PK_ColumnInfo".
    tabInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
    tabInfo.PrimaryKey.ColumnInfos.Add(colInfo)

    ' The parent table name is the literal "Table" rather than a constant. Both column lists hold
    ' TableID, so the relation joins "Table".TableID to ColumnInfo.TableID.
    Dim relationShip = New RelationShipInfo With {.PrimaryKeyTableName = "Table", .ForeignKeyTableName = TableName, .RelationShipType = RelationShipType.TabDef}
    relationShip.PrimaryKeyColumns.Add(ColTableID)
    relationShip.ForeignKeyColumns.Add(ColTableID)
    tabInfo.RelationShipInfos.Add(relationShip)

    Return tabInfo

  End Function

End Class

End Namespace
