' Describes the FilePath table, which stores a named location in several forms: a required Name
' and NetworkPath, and optional LocalPath, WebPath, Description and CynoDorPathID. GetTabInfo
' builds a new TableInfo on each call, adds the GUID key and the columns in order, attaches a
' primary key index by hand and then adds timestamp info.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports CynoDor.Extensions

Namespace Tables
Public Class FilePath
    Public Const TableName As String = "FilePath"

    Public Const ColFilePathId As String = "FilePathID"

    Public Const ColName As String = "Name"
    Public Const ColNetworkPath As String = "NetworkPath"
    Public Const ColLocalPath As String = "LocalPath"
    Public Const ColWebPath As String = "WebPath"
    Public Const ColDescription As String = "Description"


    Public Const ColCynoDorPathID As String = "CynoDorPathID"


    Public Shared Function GetTabInfo() As TableInfo
        Dim TableInfo As New TableInfo
        TableInfo.TableName = TableName
        ' Kept in a variable so the same key definition can be added to the primary key index
        ' further down.
        Dim FilePathId = New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColFilePathId,
            .DataTypeFullName = GetType(System.Guid).FullName,
            .DefaultValue = "newID()"
        }
        TableInfo.ColumnInfos.Add(FilePathId)

        TableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColName,
            .DataTypeFullName = GetType(System.String).FullName,
            .ColumnSize = 50
        })

        ' NetworkPath is required, while LocalPath and WebPath below are nullable, so a row may
        ' carry only a network path.
        TableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColNetworkPath,
            .DataTypeFullName = GetType(System.String).FullName,
            .ColumnSize = 255
        })

        TableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColLocalPath,
            .DataTypeFullName = GetType(System.String).FullName,
            .ColumnSize = 255,
            .AllowNull = True
        })

        TableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColWebPath,
            .DataTypeFullName = GetType(System.String).FullName,
            .ColumnSize = 255,
            .AllowNull = True
        })

        TableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColDescription,
            .DataTypeFullName = GetType(System.String).FullName,
            .ColumnSize = 255,
            .AllowNull = True
        })

        ' This is the only integer column here and it is nullable; no relation in this method
        ' links it to another table.
        TableInfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo With {
            .ColumnName = ColCynoDorPathID,
            .DataTypeFullName = GetType(System.Int32).FullName,
            .ColumnSize = 255,
            .AllowNull = True
        })


        ' The index name is the fixed text "PK_Path" rather than one built from TableName, so
        ' renaming the table does not change it.
        TableInfo.PrimaryKey = New IndexInfo With {
            .IndexName = "PK_Path",
            .TableName = TableName,
            .PrimaryKey = True
        }
        TableInfo.PrimaryKey.ColumnInfos.Add(FilePathId)

        ' Timestamps
        TableInfo.AddTimestampInfo()
        Return TableInfo

    End Function

End Class
End Namespace
