' Describes the TableRelation table as a TableInfo that records a link between two entries of
' Table. It has GUID source and destination table IDs, optional column names, a required
' RelationType string and further optional settings. Two one-to-N relations both point at Table's
' TableID, one through SourceTableID and one through DestinationTableID. The second relation gets
' a modified name so the two can be told apart. No AddTimestampInfo call is made here.
Imports CynoDor.Res

Namespace Tables
    Public Class TableRelation

        Public Const TableName As String = "TableRelation"
        Public Const ColTableRelationID As String = "TableRelationID"
        Public Const ColSourceTableID As String = "SourceTableID"
        Public Const ColDestinationTableID As String = "DestinationTableID"
        Public Const ColSourceColumn As String = "SourceColumn"
        Public Const ColDestinationColumn As String = "DestinationColumn"
        Public Const ColRelationType As String = "RelationType"
        Public Const ColMultiJoin As String = "MultiJoin"
        Public Const ColType As String = "Type"
        Public Const ColNoDeleteCascade As String = "NoDeleteCascade"
        Public Const ColSort As String = "Sort"
        Public Const ColCynoDorLinkID As String = "CynoDorLinkID"

        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo
            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableRelationID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            ' SourceTableID and DestinationTableID are required GUIDs. SourceColumn and
            ' DestinationColumn below are optional and capped at 50 characters.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSourceTableID, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDestinationTableID, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSourceColumn, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDestinationColumn, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            ' RelationType is the only string column here without AllowNull = True, so it must
            ' always be supplied. It is a String, not the RelationShipType enum used by the
            ' relation objects below.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColRelationType, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMultiJoin, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColType, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})
            ' NoDeleteCascade is a nullable Boolean, so a missing value is distinct from False.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColNoDeleteCascade, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColSort, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})
            ' CynoDorLinkID is a nullable integer, not a GUID like the other ID columns.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCynoDorLinkID, .DataTypeFullName = GetType(Integer).FullName, .AllowNull = True})

            ' The key is built by hand with the name PK_TableRelation, over the same colId
            ' instance already in ColumnInfos.
            tabInfo.PrimaryKey = New Global.CynoDor.Data.DataTools.IndexInfo With {.IndexName = $"PK_{TableName}", .TableName = TableName, .PrimaryKey = True}
            tabInfo.PrimaryKey.ColumnInfos.Add(colId)

            Dim re As New Global.CynoDor.Data.DataTools.RelationShipInfo
            re.PrimaryKeyTableName = Tables.Table.TableName
            ' The parent column comes from Table.ColTableId while the child column is
            ' SourceTableID. Unlike the same-name links in the other tables, the two sides here
            ' use different column names.
            re.PrimaryKeyColumns.Add(Tables.Table.ColTableId)
            re.ForeignKeyTableName = TableName
            re.ForeignKeyColumns.Add(ColSourceTableID)
            re.RelationShipType = Global.CynoDor.Contracts.Data.RelationShipType.OneToN
            tabInfo.RelationShipInfos.Add(re)

            re = New Global.CynoDor.Data.DataTools.RelationShipInfo
            re.PrimaryKeyTableName = Tables.Table.TableName
            re.PrimaryKeyColumns.Add(Tables.Table.ColTableId)
            re.ForeignKeyTableName = TableName
            re.ForeignKeyColumns.Add(ColDestinationTableID)
            re.RelationShipType = Global.CynoDor.Contracts.Data.RelationShipType.OneToN
            ' Both relations join TableRelation to Table. Appending 1 to the second one's name
            ' keeps it from matching the first's name whenever the two start out the same.
            re.RelationShipName &= "1"
            tabInfo.RelationShipInfos.Add(re)

            Return tabInfo
        End Function
    End Class
End Namespace
