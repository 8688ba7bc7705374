Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools

Namespace Tables
''' <summary>
''' Schema for version records. It has no relations and no timestamp info.
''' </summary>
Public Class GSysVersion
    Public Const TableName As String = "GSysVersion"

    Public Const ColGSysVersionId As String = "GSysVersionID"
    Public Const ColVersion As String = "Version"
    Public Const ColType As String = "Type"

    ''' <summary>
    ''' Builds a new TableInfo on each call, listing the key, Version and Type columns in that
    ''' order, then a primary-key index over the key column.
    ''' </summary>
    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        ' Kept in a variable because this same ColumnInfo instance is added to both the table's
        ' column list and the primary-key index; its default is given as the text newID() rather
        ' than a Guid value.
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColGSysVersionId,
            .DataTypeFullName = GetType(Guid).FullName,
            .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        ' Version holds at most 10 characters and, unlike Type, leaves AllowNull unset.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColVersion,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 10
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColType,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 50,
            .AllowNull = True
            })

        ' The index name is derived from the table name, giving PK_GSysVersion here.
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
