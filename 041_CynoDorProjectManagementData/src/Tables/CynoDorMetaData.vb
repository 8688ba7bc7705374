' Describes the CynoDorMetaData table as a key/value store: a GUID key, a Key text of up to 100
' characters and a Value text with no size set. GetTabInfo builds it fresh on each call with a
' hand-made primary key index, and it adds no relations or timestamp info.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools

Namespace Tables
Public Class CynoDorMetaData
    Public Const TableName As String = "CynoDorMetaData"

    Public Const ColCynoDorMetaDataId As String = "CynoDorMetaDataID"
    Public Const ColKey As String = "Key"
    Public Const ColValue As String = "Value"

    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColCynoDorMetaDataId,
            .DataTypeFullName = GetType(Guid).FullName,
            .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColKey,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 100
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColValue,
            .DataTypeFullName = GetType(String).FullName
            })

        ' The index name comes from TableName, giving "PK_CynoDorMetaData", and the index reuses
        ' the key column defined above.
        TabInfo.PrimaryKey = New IndexInfo With {
            .IndexName = $"PK_{TableName}",
            .TableName = TableName,
            .PrimaryKey = True
            }
        TabInfo.PrimaryKey.ColumnInfos.Add(PrimaryKey)
        Return TabInfo
    End Function

End Class
End Namespace
