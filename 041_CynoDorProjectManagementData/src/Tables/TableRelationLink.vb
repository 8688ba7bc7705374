' Describes TableRelationLink, whose rows connect two rows of the TableRelation table as parent
' and child. GetTabInfo returns a TableInfo with a Guid key, two Guid reference columns and an
' optional order. It also adds a primary key and two foreign keys, each pointing into
' TableRelation.TableRelationID.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

Public Class TableRelationLink

  Public Const TableName As String = "TableRelationLink"

  Public Const ColTableRelationLinkID As String = "TableRelationLinkID"

  Public Const ColParentTableRelationID As String = "ParentTableRelationID"
  Public Const ColChildTableRelationID As String = "ChildTableRelationID"

  Public Const ColOrder As String = "Order"

  Public Shared Function GetTabInfo() As TableInfo

    Dim tabInfo As New TableInfo
    tabInfo.TableName = TableName

    ' The key column object is kept in colInfo for the primary key added below.
    Dim colInfo As IColumnInfo = New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableRelationLinkID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
    tabInfo.ColumnInfos.Add(colInfo)

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColParentTableRelationID, .DataTypeFullName = GetType(Guid).FullName})
    ' Both reference columns set no AllowNull, while Order is nullable.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColChildTableRelationID, .DataTypeFullName = GetType(Guid).FullName})
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColOrder, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})

    tabInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
    tabInfo.PrimaryKey.ColumnInfos.Add(colInfo)

    ' The first foreign key ties ParentTableRelationID to TableRelation.TableRelationID. The
    ' referenced table and column are string literals rather than constants.
    Dim relationShip = New RelationShipInfo With {.PrimaryKeyTableName = "TableRelation", .ForeignKeyTableName = TableName, .RelationShipType = RelationShipType.ForeignKey}
    relationShip.PrimaryKeyColumns.Add("TableRelationID")
    relationShip.ForeignKeyColumns.Add(ColParentTableRelationID)
    ' Explicit names keep the two relations to the same table apart: this one becomes
    ' "FK_Table_Parent" and the next "FK_Table_Child".
    relationShip.RelationShipName = String.Format("FK_{0}_{1}", "Table", "Parent")
    tabInfo.RelationShipInfos.Add(relationShip)

    ' The variable is pointed at a new object. The first relation already sits in
    ' RelationShipInfos, so filling this one in does not alter it.
    relationShip = New RelationShipInfo With {.PrimaryKeyTableName = "TableRelation", .ForeignKeyTableName = TableName, .RelationShipType = RelationShipType.ForeignKey}
    relationShip.PrimaryKeyColumns.Add("TableRelationID")
    ' The second foreign key uses the same referenced column but ChildTableRelationID as the
    ' referencing column.
    relationShip.ForeignKeyColumns.Add(ColChildTableRelationID)
    relationShip.RelationShipName = String.Format("FK_{0}_{1}", "Table", "Child")
    tabInfo.RelationShipInfos.Add(relationShip)

    Return tabInfo

  End Function

End Class

End Namespace
