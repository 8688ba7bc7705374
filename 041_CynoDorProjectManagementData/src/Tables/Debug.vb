' Describes the Debug table as a TableInfo: a Guid key, text fields for category, message,
' instance, host and user, and a timestamp. Unlike most tables here it has no relationships, so
' GetTabInfo returns as soon as the primary key is set.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools

Namespace Tables

    Public Class Debug

        Public Const TableName = "Debug"
        Public Const ColDebugID = "DebugID"
        Public Const ColCategory = "Category"
        Public Const ColText = "Text"
        Public Const ColDate = "Date"
        Public Const ColHostName = "HostName"
        Public Const ColUserName = "UserName"
        Public Const ColInstanceID = "InstanceID"

        Public Shared Function GetTabInfo() As TableInfo
            Dim xTableInfo As New TableInfo
            xTableInfo.TableName = TableName
            Dim xColumnInfo As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDebugID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            xTableInfo.ColumnInfos.Add(xColumnInfo)
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCategory, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 100, .AllowNull = True})
            ' Text sets no ColumnSize, unlike Category at 100, and does not set AllowNull.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColText, .DataTypeFullName = GetType(String).FullName})
            ' Columns are added in a different order from the constants. InstanceID, HostName and
            ' UserName come before Date, so anything that reads ColumnInfos in order sees Date
            ' last.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColInstanceID, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColHostName, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserName, .DataTypeFullName = GetType(String).FullName, .AllowNull = True})
            ' Date allows null, and its default is given as the expression text getdate() rather
            ' than as a DateTime value.
            xTableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDate, .DataTypeFullName = GetType(DateTime).FullName, .AllowNull = True, .DefaultValue = "getdate()"})
            xTableInfo.PrimaryKey = New IndexInfo With {.IndexName = String.Format("PK_{0}", TableName), .TableName = TableName, .PrimaryKey = True}
            ' The key reuses the DebugID column description built first, so the key and the column
            ' have the same settings.
            xTableInfo.PrimaryKey.ColumnInfos.Add(xColumnInfo)
            Return xTableInfo
        End Function

    End Class
End Namespace
