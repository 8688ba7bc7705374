' Describes the ColumnMetaData table as a TableInfo. Each row holds key and value strings for a
' column name within a table. GetTabInfo lists the five columns, makes the Guid ID the primary key
' and links TableID to the Table table.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class ColumnMetaData

        Public Const TableName = "ColumnMetaData"
        Public Const ColColumnMetaDataID = "ColumnMetaDataID"
        Public Const ColTableID = "TableID"
        Public Const ColColumnName = "ColumnName"
        ''' <summary>
        ''' Key and Value are stored as text columns with exactly those names. No column in this
        ''' table is marked AllowNull.
        ''' </summary>
        Public Const ColKey = "Key"
        Public Const ColValue = "Value"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            ' Built separately so the same column description can be placed in the primary key
            ' once the column list is filled.
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColColumnMetaDataID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableID, .DataTypeFullName = GetType(Guid).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColColumnName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            ' Value holds up to 255 characters, more than ColumnName and Key at 100 each.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            Dim xRelationShipInfo = New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "Table"
            ' One constant fills both column lists, so the parent table Table is expected to carry
            ' a column named TableID too.
            xRelationShipInfo.PrimaryKeyColumns.Add(ColTableID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColTableID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function

    End Class
End Namespace
