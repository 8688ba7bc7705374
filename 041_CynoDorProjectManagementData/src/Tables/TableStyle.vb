' Describes the TableStyle table as a TableInfo that links a style string and an integer order to
' one entry of Table and one User, with a GUID TableStyleID key. Both links are many-to-one. Every
' column is required, since none sets AllowNull. Each GetTabInfo call returns a new object.
Namespace Tables
    Public Class TableStyle

        Public Const TableName As String = "TableStyle"

        Public Const ColTableStyleID As String = "TableStyleID"
        Public Const ColTableID As String = "TableID"
        Public Const ColUserID As String = "UserID"
        Public Const ColStyle As String = "Style"
        Public Const ColOrder As String = "Order"

        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo
            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableStyleID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableID, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserID, .DataTypeFullName = GetType(Guid).FullName})
            ' Style sets no ColumnSize. Neither it nor the Integer Order column may be left null.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColStyle, .DataTypeFullName = GetType(String).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColOrder, .DataTypeFullName = GetType(Integer).FullName})

            ' index
            tabInfo.PrimaryKey = New Global.CynoDor.Data.DataTools.IndexInfo With {.IndexName = $"PK_{TableName}", .TableName = TableName, .PrimaryKey = True}
            tabInfo.PrimaryKey.ColumnInfos.Add(colId)

            ' Relation
            Dim reIn As New Global.CynoDor.Data.DataTools.RelationShipInfo
            reIn.PrimaryKeyTableName = Tables.Table.TableName
            ' The key column comes from this class's ColTableID, which equals Table.ColTableId
            ' ("TableID"). The two constants must stay equal for the link to match.
            reIn.PrimaryKeyColumns.Add(ColTableID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColTableID)
            ' RelationShipType is fully qualified because this file has no Imports.
            reIn.RelationShipType = Global.CynoDor.Contracts.Data.RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            reIn = New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' User is a literal name with no constant in reach, so it must match that table's name
            ' exactly.
            reIn.PrimaryKeyTableName = "User"
            reIn.PrimaryKeyColumns.Add(ColUserID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColUserID)
            reIn.RelationShipType = Global.CynoDor.Contracts.Data.RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            Return tabInfo
        End Function
    End Class
End Namespace
