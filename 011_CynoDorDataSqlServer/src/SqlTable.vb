' Holds a table's name, schema and raw type text. TableType maps that text to DbTableType, and
' TableTypeDescription turns the result into a German display label.
Imports CynoDor.Contracts.Data

Public Class SqlTable
  Implements ITable
  Public Property Name As String Implements ITable.Name
  Public Property [Schema] As String Implements ITable.Schema
  Public Property TableTypeName As String Implements ITable.TableTypeName
  Public ReadOnly Property TableType As DbTableType Implements ITable.TableType
    Get
      ' Only the exact strings "BASE TABLE" and "VIEW" are recognised; any other text, including
      ' Nothing, gives Unknown.
      Select Case TableTypeName
        Case "BASE TABLE"
          Return DbTableType.Table
        Case "VIEW"
          Return DbTableType.View
        Case Else
          Return DbTableType.Unknown
      End Select
    End Get
  End Property
  Public ReadOnly Property TableTypeDescription As String Implements ITable.TableTypeDescription
    Get
      Dim typeName As String
      ' The label comes from TableType, so it changes whenever TableTypeName does.
      Select Case TableType
        Case DbTableType.Table
          typeName = "SQL Server Tabelle"
        Case DbTableType.View
          typeName = "SQL Server Sicht"
        Case Else
          typeName = "SQL Server Unbekannt"
      End Select
      Return typeName
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return Name
  End Function
End Class
