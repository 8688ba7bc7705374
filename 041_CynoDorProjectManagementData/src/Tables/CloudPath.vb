' Describes the CloudPath table as a TableInfo schema object. GetTabInfo builds a new TableInfo on
' each call with a Guid key column and seven nullable data columns. It then adds a primary key
' over that key column and finishes with timestamp info. The Col constants hold the exact column
' names the schema uses, so code reading or writing rows can share them instead of repeating
' string literals.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data
Imports CynoDor.Data.DataTools

Namespace Tables

Public Class CloudPath

  Public Const TableName As String = "CloudPath"
  Public Const ColCloudPathID As String = "CloudPathID"
  Public Const ColName As String = "Name"
  Public Const ColUrl As String = "Url"
  Public Const ColUserName As String = "UserName"
  Public Const ColPassword As String = "Password"
  Public Const ColType As String = "Type"
  Public Const ColDescription As String = "Description"
  Public Const ColPassive As String = "Passive"


  Public Shared Function GetTabInfo() As TableInfo

    Dim tabInfo As New TableInfo
    tabInfo.TableName = TableName

    ' The key column is kept in colInfo because the same object goes into ColumnInfos and into the
    ' primary key below. Unlike the data columns it sets no AllowNull, and its default "newID()"
    ' is passed as a text expression.
    Dim colInfo As IColumnInfo = New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColCloudPathID, .DataTypeFullName = GetType(Guid).FullName, .DefaultValue = "newID()"}
    tabInfo.ColumnInfos.Add(colInfo)

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUrl, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColUserName, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColPassword, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50, .AllowNull = True})

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColType, .DataTypeFullName = GetType(Integer).FullName, .ColumnSize = 50, .AllowNull = True})

    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColDescription, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 255, .AllowNull = True})

    ' Passive defaults to "1", so a row inserted without a value for it starts with the flag set.
    tabInfo.ColumnInfos.Add(New CynoDor.Data.DataTools.ColumnInfo With {.ColumnName = ColPassive, .DataTypeFullName = GetType(Boolean).FullName, .AllowNull = True, .DefaultValue = "1"})

    tabInfo.PrimaryKey = New IndexInfo With {.IndexName = "PK_Cloudath", .TableName = TableName, .PrimaryKey = True}
    ' The primary key holds the very object added to ColumnInfos above, not a second description
    ' of the column.
    tabInfo.PrimaryKey.ColumnInfos.Add(colInfo)

    ' Timestamp info is added last, after the primary key is set; which columns it adds is decided
    ' inside TableInfo.AddTimestampInfo.
    tabInfo.AddTimestampInfo()

    Return tabInfo

  End Function

End Class

End Namespace
