' Builds Oracle CREATE TABLE statements and runs them over the held connection. Column types come
' either from rows that each describe one column (ColumnName, DataType, ColumnSize and optional
' flags) or from a DataTable's own columns. Both routes end in the string-based SqlGetType. Before
' running, Create and CreateFromDataTable fill DestinationTableSchema from the session's current
' schema when it is empty, so Connection must be set and usable first. The transaction is attached
' to each command only when it still has a connection.
Imports CynoDor.Extensions
Imports CynoDor.Contracts.Data
Imports System.Xml
Imports System.Xml.Linq
Imports Devart.Data.Oracle

Public Class OraTableCreator
  Public Property Connection As OracleConnection
  Public Property Transaction As OracleTransaction
  Public Property DestinationTableName As String
  Public Property DestinationTableSchema As String

  Public Sub New()

  End Sub
  Public Sub New(pConnection As OracleConnection)
    Me.New(pConnection, Nothing)
  End Sub
  Public Sub New(pConnection As OracleConnection, pTransaction As OracleTransaction)
    Connection = pConnection
    Transaction = pTransaction
  End Sub

  Public Function Create(dt As DataTable) As Integer
    Return Create(dt, 0)
  End Function
  ''' <summary>
  ''' Treats the first numKeys schema rows as the primary key, e.g. numKeys 2 gives pks {0, 1}. With
  ''' 0 the array is empty, so GetCreateSql falls back to the IsKey flags.
  ''' </summary>
  Public Function Create(dt As DataTable, numKeys As Integer) As Integer
    Dim pks(numKeys - 1) As Integer
    For i As Integer = 0 To numKeys - 1
      pks(i) = i
    Next
    Return Create(dt, pks)
  End Function
  ''' <summary>
  ''' primaryKeys are row indexes into the schema table. A looked-up schema is stored in the
  ''' property and reused by later calls. The return value is whatever ExecuteNonQuery reports for
  ''' the DDL.
  ''' </summary>
  Public Function Create(dt As DataTable, primaryKeys As Integer()) As Integer
    If DestinationTableSchema.IsEmpty Then DestinationTableSchema = DefaultSchema()
    Dim sql As String = GetCreateSql(DestinationTableName, DestinationTableSchema, dt, primaryKeys)
    Using cmd As New OracleCommand(sql, Connection)
    If Transaction IsNot Nothing AndAlso Transaction.Connection IsNot Nothing Then
      cmd.Transaction = Transaction
    End If

    Return cmd.ExecuteNonQuery
    End Using
  End Function
  ''' <summary>
  ''' Takes the column list and key from the DataTable itself rather than from a schema table.
  ''' </summary>
  Public Function CreateFromDataTable(table As DataTable) As Integer
    If DestinationTableSchema.IsEmpty Then DestinationTableSchema = DefaultSchema()
    Dim sql As String = GetCreateFromDataTableSql(DestinationTableName, DestinationTableSchema, table)
    Using cmd As New OracleCommand(sql, Connection)
    If Transaction.IsNotNull() AndAlso Transaction.Connection.IsNotNull Then
      cmd.Transaction = Transaction
    End If
    Return cmd.ExecuteNonQuery
    End Using
  End Function

  ''' <summary>
  ''' Asks Oracle for the session's current schema, with "" given as the ConvertToString fallback.
  ''' </summary>
  Public Function DefaultSchema() As String
    Using cmd As New OracleCommand("SELECT SYS_CONTEXT('USERENV', 'CURRENT_SCHEMA') FROM DUAL", Connection)
    If Transaction.IsNotNull() AndAlso Transaction.Connection.IsNotNull Then
      cmd.Transaction = Transaction
    End If
    Return cmd.ExecuteScalar.ConvertToString("")
    End Using
  End Function

  ''' <summary>
  ''' Each schema row becomes one tab-indented column line. Rows flagged IsHidden are skipped, and
  ''' AllowDBNull False adds NOT NULL. For rows ID and NAME with key {0} in schema S and table T,
  ''' the result is "CREATE TABLE S.T (\n\tID type,\n\tNAME type\n, CONSTRAINT T_PK PRIMARY KEY (ID)
  ''' ENABLE\n)".
  ''' </summary>
  Public Shared Function GetCreateSql(tableName As String, tableSchema As String, table As DataTable, primaryKeys As Integer()) As String
    Dim sql As String = $"CREATE TABLE {tableSchema}.{tableName} ({vbLf}"
    For Each row As DataRow In table.Rows
      If table.Columns.Contains("IsHidden") AndAlso CBool(row("IsHidden")) Then Continue For
      sql &= vbTab & row("ColumnName").ToString() & " " & SqlGetType(row)
      If table.Columns.Contains("AllowDBNull") AndAlso Not CBool(row("AllowDBNull")) Then
        sql &= " NOT NULL"
      End If
      sql &= "," & vbLf
    Next

    ' Strips the comma and newline left by the last column, then restores one newline so the
    ' constraint or closing parenthesis starts a fresh line.
    sql = sql.TrimEnd(","c, vbLf(0)) & vbLf
    Dim pksql As String = $", CONSTRAINT {tableName}_PK PRIMARY KEY ("
    Dim pksqlkeys As Boolean = primaryKeys.IsNotEmpty()
    If pksqlkeys Then
      For Each i As Integer In primaryKeys
        ' Indexes count over all rows, hidden ones included.
        pksql &= table.Rows(i)("ColumnName").ToString() & ", "
      Next
    Else
      Dim j As String = GetPrimaryKeys(table).Join(", ")

      pksql &= j
      ' With no IsKey rows the joined text is empty, and the constraint clause is left out.
      pksqlkeys = j.Length > 0
    End If

    pksql = pksql.TrimEnd(","c, " "c, vbLf(0)) & ") ENABLE" & vbLf
    If pksqlkeys Then
      sql &= pksql
    End If
    sql &= ")"
    Return sql
  End Function
  ''' <summary>
  ''' Unlike GetCreateSql, this emits no NOT NULL and no indent, and it joins the parts with
  ''' Environment.NewLine. The key clause appears only when table.PrimaryKey has columns.
  ''' </summary>
  Public Shared Function GetCreateFromDataTableSql(tableName As String, tableSchema As String, table As DataTable) As String
    Dim fields As String = ""
    Dim primaryKeys As String = ""
    For Each column As DataColumn In table.Columns
      fields &= column.ColumnName & " " & SqlGetType(column) & "," & vbLf
    Next
    fields = fields.TrimEnd(","c, vbLf(0))
    If table.PrimaryKey.IsNotEmpty Then
      primaryKeys &= $", CONSTRAINT {tableName}_PK PRIMARY KEY ("
      For Each column As DataColumn In table.PrimaryKey
        primaryKeys &= column.ColumnName & ","
      Next
      primaryKeys = primaryKeys.TrimEnd(","c) & ") ENABLE"
    End If
    Return $"CREATE TABLE {tableSchema}.{tableName} ({Environment.NewLine}{fields}{Environment.NewLine}{primaryKeys})"
  End Function


  ''' <summary>
  ''' Returns ColumnName of the rows whose IsKey is True, in row order. Without an IsKey column the
  ''' result is empty.
  ''' </summary>
  Public Shared Function GetPrimaryKeys(schema As DataTable) As String()
    Dim r As New List(Of String)
    For Each sr As DataRow In schema.Rows
      If schema.Columns.Contains("IsKey") AndAlso CBool(sr("IsKey")) Then
        r.Add(sr("ColumnName").ToString)
      End If
    Next
    Return r.ToArray
  End Function

  ''' <summary>
  ''' Maps a .NET type full name to an Oracle column type. columnSize matters only for strings, and
  ''' precision and scale only for Decimal. Unmatched names become SDO_GEOMETRY when their
  ''' lowercased form is in DataTypeNames.GeometryTypeFullNames; otherwise the name is returned as
  ''' is. meta is not read here.
  ''' </summary>
  Public Shared Function SqlGetType(dataTypeFullName As String, columnSize As Integer, numericPrecision As Integer, numericDecimalPlaces As Integer, uniCode As Boolean, meta As String) As String
    Select Case dataTypeFullName
      Case GetType(Guid).FullName
        Return $"{"RAW"}({16})"
      Case GetType(XElement).FullName, GetType(XDocument).FullName, GetType(XmlElement).FullName, GetType(XmlDocument).FullName
        Return "XMLTYPE"

      Case GetType(String).FullName
        ' AndAlso binds tighter than OrElse, so any size up to 4000 takes this branch. A negative
        ' size gives length 255, e.g. -1 gives VARCHAR2(255), while 5000 gives CLOB.
        If uniCode AndAlso columnSize <= 2000 OrElse columnSize <= 4000 Then
          Return $"{If(uniCode, "NVARCHAR2", "VARCHAR2")}({If(columnSize < 0, "255", columnSize.ToString)})"
        End If
        Return "CLOB"

      Case GetType(DateTime).FullName
        Return "DATE"

      Case GetType(Double).FullName, GetType(Single).FullName
        Return "FLOAT"

      Case GetType(Decimal).FullName
        ' e.g. precision 18 and scale 4 give NUMBER(18, 4).
        Return $"NUMBER({numericPrecision}, {numericDecimalPlaces})"

      Case GetType(Boolean).FullName
        Return "Number (1)"

      Case GetType(Byte).FullName
        Return "NUMBER(3)"

      Case GetType(Short).FullName
        Return "NUMBER(6)"
      Case GetType(Short).FullName, GetType(Integer).FullName, GetType(Integer).FullName
        Return "NUMBER(10)"
      Case GetType(Long).FullName, GetType(Long).FullName
        Return "NUMBER(19)"

      Case Else

        If DataTypeNames.GeometryTypeFullNames.Contains(dataTypeFullName.ToLower) Then Return "SDO_GEOMETRY"
        Return dataTypeFullName

    End Select
  End Function

  Public Shared Function SqlGetType(schemaRow As DataRow) As String
    ' A DBNull size gives "", and Integer.Parse then throws; a DBNull precision or scale is
    ' passed as 0. Unicode is always False here, so strings map to VARCHAR2.
    Return SqlGetType(schemaRow("DataType").ToString, Integer.Parse(schemaRow("ColumnSize").ToString), If(schemaRow.IsNull("NumericPrecision"), 0, Integer.Parse(schemaRow("NumericPrecision").ToString)), If(schemaRow.IsNull("NumericScale"), 0, Integer.Parse(schemaRow("NumericScale").ToString)), False, "")
  End Function
  ''' <summary>
  ''' Precision and scale are fixed at 10 and 2, so a Decimal column maps to NUMBER(10, 2).
  ''' MaxLength is -1 for an unlimited string column, which yields VARCHAR2(255). The DataType
  ''' extended property is read into meta, but the type choice does not use it.
  ''' </summary>
  Public Shared Function SqlGetType(column As DataColumn) As String
    Dim meta As String = If(column.ExtendedProperties.ContainsKey("DataType"), column.ExtendedProperties("DataType").ToString, "")
    Return SqlGetType(column.DataType.ToString, column.MaxLength, 10, 2, False, meta)
  End Function

End Class
