' Describes TableMetaData as a TableInfo of key and value rows attached to entries of Table. It
' has a GUID key, a required TableID, required Key and Value strings, and optional Value2,
' Category and Description. A single many-to-one relation points TableID at Table.
' AddTimestampInfo runs on the finished object, and each call returns a new one.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.ExtensionsTableInfos
Imports CynoDor.Res

Namespace Tables
    Public Class TableMetaData

        Public Const TableName As String = "TableMetaData"

        Public Const ColTableMetaDataID As String = "TableMetaDataID"
        Public Const ColTableID As String = "TableID"
        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"
        Public Const ColValue2 As String = "Value2"
        Public Const ColCategory As String = "Category"
        Public Const ColDescription As String = "Description"

#Region "Add Tab Info"
        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo
            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableMetaDataID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            tabInfo.ColumnInfos.Add(colId)
            ' TableID has no AllowNull, so each metadata row names a table. The relation below
            ' relies on this column name matching Table.ColTableId, and both are "TableID".
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColTableID, .DataTypeFullName = GetType(Guid).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColKey, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100})
            ' Value sets neither ColumnSize nor AllowNull. Key is capped at 100 characters, and
            ' Value2 is also capped at 100 but allows nulls.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue, .DataTypeFullName = GetType(String).FullName})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColValue2, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
            ' Category and Description are optional and sized 150 and 500 characters.
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCategory, .DataTypeFullName = GetType(String).FullName, .AllowNull = True, .ColumnSize = 150})
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 500, .AllowNull = True})


            tabInfo.PrimaryKey = Global.CynoDor.Data.DataTools.IndexInfo.NewPrimaryKeyIndex(TableName, colId)

            ' Relation
            Dim reIn As New Global.CynoDor.Data.DataTools.RelationShipInfo
            ' Tables.Table.TableName is qualified with the namespace so it resolves to the Table
            ' class declared in it.
            reIn.PrimaryKeyTableName = Tables.Table.TableName
            reIn.PrimaryKeyColumns.Add(ColTableID)
            reIn.ForeignKeyTableName = TableName
            reIn.ForeignKeyColumns.Add(ColTableID)
            reIn.RelationShipType = RelationShipType.ManyToOne
            tabInfo.RelationShipInfos.Add(reIn)

            tabInfo.AddTimestampInfo()
            Return tabInfo
        End Function
#End Region
    End Class
End Namespace
