' Describes GroupUserGroup, which links a group to a user group and stores a status for that link,
' as a TableInfo. The layout matches GroupUser with UserGroupID in place of UserID. It has a Guid
' key, two link columns, an Integer status defaulting to 2, and two Identification relationships
' to Group and UserGroup.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class GroupUserGroup
        Public Const TableName = "GroupUserGroup"
        Public Const ColGroupUserGroupID = "GroupUserGroupID"
        Public Const ColGroupID = "GroupID"
        Public Const ColUserGroupID = "UserGroupID"
        Public Const ColUserStatus = "UserStatus"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            ' The ID column is held in a variable so the primary key below can reuse the same
            ' column description.
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupUserGroupID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserGroupID, .DataTypeFullName = GetType(Guid).FullName})
            ' The status default is the string "2", passed on as text like the newID() default
            ' above.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserStatus, .DataTypeFullName = GetType(Integer).FullName, .DefaultValue = "2"})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            Dim xRelationShipInfo As New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Group"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColGroupID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColGroupID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)
            ' The second relationship points at UserGroup and names UserGroupID on both sides, so
            ' the parent table is expected to use that column name too.
            xRelationShipInfo = New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "UserGroup"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColUserGroupID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColUserGroupID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function
    End Class
End Namespace
