' Describes the DatabasePath table, whose rows hold the details for reaching a database: a
' required Name, ServerName and DatabaseName, plus optional DSN, UserName, Password, Type,
' Description and MetaData texts. GetTabInfo creates a new TableInfo per call and adds the GUID
' key and the text columns in order. It then builds the primary key through
' IndexInfo.NewPrimaryKeyIndex and finishes with AddTimestampInfo. No relations are declared.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports CynoDor.Extensions

Namespace Tables
Public Class DatabasePath
    Public Const TableName As String = "DatabasePath"

    Public Const ColDatabasePathId As String = "DatabasePathID"
    Public Const ColName As String = "Name"
    Public Const ColServerName = "ServerName"
    Public Const ColDatabaseName = "DatabaseName"
    Public Const ColDsn = "DSN"
    Public Const ColUserName = "UserName"
    Public Const ColPassword = "Password"
    Public Const ColType = "Type"
    Public Const ColDescription = "Description"
    Public Const ColMetaData = "MetaData"

    Public Shared Function GetTabInfo() As TableInfo
        Dim TabInfo = New TableInfo With {
          .TableName = TableName
            }
        ' The same key definition is handed to NewPrimaryKeyIndex at the end, so the index refers
        ' to this column.
        Dim PrimaryKey = New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColDatabasePathId,
        .DataTypeFullName = GetType(Guid).FullName,
        .DefaultValue = "newID()"
            }
        TabInfo.ColumnInfos.Add(PrimaryKey)

        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColName,
        .DataTypeFullName = GetType(String).FullName,
        .ColumnSize = 50
            })
        ' ServerName and DatabaseName are required and allow up to 255 characters, while the
        ' optional connection fields that follow are capped at 50.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
        .ColumnName = ColServerName,
        .DataTypeFullName = GetType(String).FullName,
        .ColumnSize = 255
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColDatabaseName,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 255
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColDsn,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 50,
            .AllowNull = True
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColUserName,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 50,
            .AllowNull = True
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColPassword,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 50,
            .AllowNull = True
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColType,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 50,
            .AllowNull = True
            })
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColDescription,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 255,
            .AllowNull = True
            })
        ' MetaData is the largest text column here, with room for 1024 characters, and may be
        ' null.
        TabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColMetaData,
            .DataTypeFullName = GetType(String).FullName,
            .ColumnSize = 1024,
            .AllowNull = True
            })

        ' Uses the NewPrimaryKeyIndex helper with the table name and key column instead of filling
        ' an IndexInfo by hand as the Cfg tables do.
        TabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(TableName, PrimaryKey)
        ' Called after the primary key is set and with no argument, unlike GroupCollection, which
        ' passes its LastOpened column name.
        TabInfo.AddTimestampInfo()
        Return TabInfo
    End Function

End Class
End Namespace
