' Describes the CfgView table as a TableInfo for the data tools. The constants hold its table and
' column names, and GetTabInfo turns them into a column list, a primary key and one link to the
' User table. Each call builds a new TableInfo.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports RelationShipInfo = CynoDor.Data.DataTools.RelationShipInfo

Namespace Tables

    Public Class CfgView
        ''' <summary>
        ''' GetTabInfo takes every name from these constants, so changing a value here also renames
        ''' it in the description.
        ''' </summary>
        Public Const TableName = "CfgView"
        Public Const ColCfgViewID = "CfgViewID"
        Public Const ColUserID = "UserID"
        Public Const ColName = "Name"
        Public Const ColCenterX = "CenterX"
        Public Const ColCenterY = "CenterY"
        Public Const ColZoom = "Zoom"
        Public Const ColMapAlias = "MapAlias"
        Public Const ColProjection = "Projection"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            ' Held in a variable because it is added twice, to the column list and to the primary
            ' key below. Its default is the text newID(), not a Guid value.
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCfgViewID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            ' UserID allows null, so a view need not belong to a user even though the table is
            ' linked to User.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName, .AllowNull = True})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCenterX, .DataTypeFullName = GetType(Double).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCenterY, .DataTypeFullName = GetType(Double).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColZoom, .DataTypeFullName = GetType(Double).FullName})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColMapAlias, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            ' Name, MapAlias and Projection are capped at 50, 100 and 255 characters. The three
            ' Double columns take no size.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColProjection, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})
            ' The key name comes from the table name, so here it is PK_CfgView.
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)

            Dim xRelationShipInfo = New RelationShipInfo
            xRelationShipInfo.PrimaryKeyTableName = "User"
            xRelationShipInfo.PrimaryKeyColumns.Add(ColUserID)
            xRelationShipInfo.ForeignKeyTableName = TableName
            xRelationShipInfo.ForeignKeyColumns.Add(ColUserID)
            xRelationShipInfo.RelationShipType = RelationShipType.Identification
            xTableInfo.RelationShipInfos.Add(xRelationShipInfo)

            Return xTableInfo
        End Function

    End Class
End Namespace
