' Describes GroupMacro, a table that pairs groups with macros, as a TableInfo. GetTabInfo builds a
' Guid key column, the GroupID and MacroID columns, and the primary key PK_GroupMacro. It then
' adds two Identification relationships, first to Group and then to Macro.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class GroupMacro
        Public Const TableName = "GroupMacro"
        Public Const ColGroupMacroID = "GroupMacroID"
        Public Const ColGroupID = "GroupID"
        Public Const ColMacroID = "MacroID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            ' Built first and held in a variable so it can serve both as a column and as the only
            ' column of the primary key.
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupMacroID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            ' Neither link column sets AllowNull or a default.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColGroupID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMacroID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            ' Only the ID column is in the key, so as far as this description goes, the same group
            ' and macro pair may appear on more than one row.
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)
            Dim xRelationShipInfo As New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Group"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColGroupID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColGroupID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)
            xRelationShipInfo = New RelationShipInfo
            ' Macro's key column is expected to be named MacroID, the same constant used on this
            ' side.
            xRelationShipInfo.PrimaryKeyTableName = "Macro"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColMacroID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColMacroID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function
    End Class
End Namespace
