' Describes GroupCollectionGroup as a TableInfo. Each row pairs a GroupCollectionID with a GroupID
' under its own Guid key. GetTabInfo adds both columns and then two relationships, one to Group
' and one to GroupCollection, both of type Identification.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class GroupCollectionGroup
        Public Const TableName = "GroupCollectionGroup"
        Public Const ColGroupCollectionGroupID = "GroupCollectionGroupID"
        Public Const ColGroupCollectionID = "GroupCollectionID"
        Public Const ColGroupID = "GroupID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            ' The row's own ID gets the newID() default text. The two link columns set no default.
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupCollectionGroupID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupCollectionID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            ' Each relationship names the parent table and its column, then this table and its
            ' matching column. Both lists use the same constant, so the parent's column is
            ' expected to have the same name.
            Dim xRelationShipInfo As New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Group"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColGroupID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColGroupID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)
            ' A new object is made for the second relationship so the settings of the first,
            ' already added, stay as they are.
            xRelationShipInfo = New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "GroupCollection"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColGroupCollectionID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColGroupCollectionID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function
    End Class
End Namespace
