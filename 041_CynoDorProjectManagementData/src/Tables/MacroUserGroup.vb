' Describes MacroUserGroup, a table pairing macros with user groups, as a TableInfo. GetTabInfo
' adds a Guid key with default newID(), the MacroID and UserGroupID columns, and the key
' PK_MacroUserGroup. It then adds relationships, first to Macro and then to UserGroup.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class MacroUserGroup
        Public Const TableName = "MacroUserGroup"
        Public Const ColMacroUserGroupID = "MacroUserGroupID"
        Public Const ColMacroID = "MacroID"
        Public Const ColUserGroupID = "UserGroupID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            ' Added to the column list first and to the key afterwards, because the key must exist
            ' before its ColumnInfos can be filled.
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMacroUserGroupID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMacroID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserGroupID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            ' PrimaryKey.ColumnInfos is reached through the property set on the line above, so
            ' this line has to follow that assignment.
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            ' Both relationships set this table as the foreign key side and use one constant for
            ' the column on each side.
            Dim xRelationShipInfo As New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Macro"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColMacroID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColMacroID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)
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
