' Describes the License table as a TableInfo: a GUID key column with the SQL Server newID()
' default, a Code string column, and a primary key index named PK_License over that key.
' GetTabInfo builds a new object on every call, so a caller can change the result without
' affecting later calls.
Imports CynoDor.Contracts.Data

Namespace Tables
    Public Class License
        Public Const TableName As String = "License"
        Public Const ColLicenseID As String = "LicenseID"
        Public Const ColCode As String = "Code"

        Public Shared Function GetTabInfo() As Global.CynoDor.Data.DataTools.TableInfo

            Dim tabInfo As New Global.CynoDor.Data.DataTools.TableInfo With {.TableName = TableName}

            ' columns
            Dim colId As New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColLicenseID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
            ' colId stays in a variable because the same ColumnInfo instance is added again to the
            ' primary key below.
            tabInfo.ColumnInfos.Add(colId)
            tabInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCode, .DataTypeFullName = GetType(String).FullName})

            ' index
            tabInfo.PrimaryKey = New Global.CynoDor.Data.DataTools.IndexInfo With {.IndexName = $"PK_{TableName}", .TableName = TableName, .PrimaryKey = True}
            tabInfo.PrimaryKey.ColumnInfos.Add(colId)

            Return tabInfo
        End Function
    End Class
End Namespace
