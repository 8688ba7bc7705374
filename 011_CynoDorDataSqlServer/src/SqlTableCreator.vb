' Builds and runs SQL Server CREATE TABLE statements from one of two sources: a schema table whose
' rows describe columns (ColumnName, DataType, ColumnSize, AllowDBNull, IsKey, IsHidden), or a
' DataTable's own columns. The instance methods take DestinationTableName and
' DestinationTableSchema, call a shared Get*Sql builder, and run the text on Connection, inside
' Transaction when it is still usable. The shared SqlGetType overloads turn .NET type names into
' bracketed SQL types for both builders. Every identifier is bracketed through EscapeIdentifier.
Imports CynoDor.Contracts.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Environment
Imports DTN = CynoDor.Contracts.Data.DataTypeNames
Imports System.Xml.Linq
Imports System.Xml

Public Class SqlTableCreator
    ''' <summary>
    ''' Specify the connection on which the table will be created.
    ''' </summary>
    Public Property Connection As SqlConnection
    ''' <summary>
    ''' Optionally specify the Transaction within which the table is created.
    ''' </summary>
    Public Property Transaction As SqlTransaction
    ''' <summary>
    ''' Names the new table and its primary key constraint, which is PK_ followed by this value.
    ''' </summary>
    Public Property DestinationTableName As String
    ''' <summary>
    ''' When this is empty the builders use the dbo schema.
    ''' </summary>
    Public Property DestinationTableSchema As String
    ''' <summary>
    ''' Connection must be set before any Create call, because the command runs on it.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal connection As SqlConnection)
        Me.New(connection, Nothing)
    End Sub
    Public Sub New(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        Me.Connection = connection
        Me.Transaction = transaction
    End Sub
    Public Function Create(dt As DataTable) As Integer
        Return Create(dt, 0)
    End Function
    ''' <summary>
    ''' Keys are the first numKeys rows of the schema table; for example, 2 gives {0, 1}. With 0 the
    ''' array is empty, so the IsKey flags decide the key.
    ''' </summary>
    Public Function Create(dt As DataTable, numKeys As Integer) As Integer
        Dim ik(numKeys - 1) As Integer
        For i = 0 To numKeys - 1
            ik(i) = i
        Next
        Return Create(dt, ik)
    End Function
    Public Function Create(dt As DataTable, primaryKeys As Integer()) As Integer
        Dim sql = GetCreateSql(Me.DestinationTableName, Me.DestinationTableSchema, dt, primaryKeys)
        Using cmd As New SqlCommand(sql, Me.Connection)
            ' The transaction is attached only while it still has a connection; a committed or
            ' rolled-back SqlTransaction has none, so the command then runs without one.
            If Me.Transaction IsNot Nothing AndAlso Me.Transaction.Connection IsNot Nothing Then cmd.Transaction = Me.Transaction
            ' The returned count comes straight from ExecuteNonQuery.
            Return cmd.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Reads the live DataTable columns and its PrimaryKey, not a schema table.
    ''' </summary>
    Public Function CreateFromDataTable(table As DataTable) As Integer
        Dim sql = GetCreateFromDataTableSql(DestinationTableName, DestinationTableSchema, table)
        Using cmd As New SqlCommand(sql, Me.Connection)
            If Me.Transaction IsNot Nothing AndAlso Me.Transaction.Connection IsNot Nothing Then cmd.Transaction = Me.Transaction
            Return cmd.ExecuteNonQuery
        End Using
    End Function

#Region "Static Functions"
    Private Shared Function EscapeIdentifier(name As String) As String
        ' Doubling ] keeps a name inside its brackets; for example, a]b becomes a]]b. A Nothing
        ' name becomes "".
        Return If(name, "").Replace("]", "]]")
    End Function

    Public Shared Function GetCreateSql(ByVal tableName As String, tableSchema As String, schema As DataTable, primaryKeys As Integer()) As String
        Dim schema1 = If(tableSchema.IsEmpty, "dbo", tableSchema)
        Dim columnsSql As String = ""
        For Each row As DataRow In schema.Rows
            ' Hidden rows get no column in the table, but they still count as positions for
            ' primaryKeys indexes.
            If schema.Columns.Contains("IsHidden") AndAlso CBool(row("IsHidden")) Then Continue For
            columnsSql &= vbTab & "[" & EscapeIdentifier(row("ColumnName").ToString) & "] " & SqlGetType(row)
            If schema.Columns.Contains("AllowDBNull") AndAlso Not CBool(row("AllowDBNull")) Then columnsSql &= " NOT NULL"
            columnsSql &= "," & vbLf
        Next
        ' This strips the trailing comma and line feed left after the last column.
        columnsSql = columnsSql.TrimEnd(","c, ControlChars.Lf) & vbLf

        ' The leading comma is needed because the column list no longer ends with one.
        Dim pkeyConstraint = ", CONSTRAINT [PK_" & EscapeIdentifier(tableName) & "] PRIMARY KEY CLUSTERED ("
        Dim hasKeys = primaryKeys.IsNotEmpty
        If hasKeys Then
            For Each pk In primaryKeys
                ' Each entry is a row index into schema.Rows, not a column name. For example, {0}
                ' with first row Id gives ([Id]).
                pkeyConstraint &= "[" & EscapeIdentifier(schema.Rows(pk)("ColumnName").ToString) & "], "
            Next
        Else
            ' If no explicit keys are given, the rows flagged IsKey are used. If none are flagged,
            ' hasKeys becomes False and no constraint is emitted.
            Dim keyNames = String.Join(", ", GetPrimaryKeys(schema).Select(Function(k) "[" & EscapeIdentifier(k) & "]"))
            pkeyConstraint &= keyNames
            hasKeys = keyNames.Length > 0
        End If
        pkeyConstraint = pkeyConstraint.TrimEnd(","c, " "c, ControlChars.Lf) & ")" & vbLf

        Return String.Format("CREATE TABLE  [{1}].[{2}] ({0}{3}{0}{4})", NewLine, EscapeIdentifier(schema1), EscapeIdentifier(tableName), columnsSql, If(hasKeys, pkeyConstraint, ""))
    End Function

    Public Shared Function GetCreateFromDataTableSql(tableName As String, tableSchema As String, table As DataTable) As String
        Dim schema = If(tableSchema.IsEmpty, "dbo", tableSchema)
        Dim columnsSql = ""
        Dim pkeyConstraint = ""

        For Each column As DataColumn In table.Columns
            If String.IsNullOrEmpty(column.Expression) Then
                columnsSql &= String.Format("[{0}] {1},{2}", EscapeIdentifier(column.ColumnName), SqlGetType(column), NewLine)
            Else
                ' A computed column's Expression is placed verbatim inside AS ( ), so it must
                ' already be valid T-SQL.
                columnsSql &= String.Format("[{0}] AS ({1}),{2}", EscapeIdentifier(column.ColumnName), column.Expression, NewLine)
            End If
        Next
        columnsSql = columnsSql.TrimEnd(","c, ControlChars.Lf) & vbLf

        If table.PrimaryKey.Length > 0 Then
            pkeyConstraint &= String.Format("CONSTRAINT [PK_{0}] PRIMARY KEY CLUSTERED (", EscapeIdentifier(tableName))
            For Each column As DataColumn In table.PrimaryKey
                pkeyConstraint &= String.Format("[{0}],", EscapeIdentifier(column.ColumnName))
            Next
            pkeyConstraint = pkeyConstraint.TrimEnd(","c) & ")" & vbLf
        End If

        Return String.Format("CREATE TABLE  [{1}].[{2}] ({0}{3}{0}{4})", NewLine, EscapeIdentifier(schema), EscapeIdentifier(tableName), columnsSql, pkeyConstraint)
    End Function

    Public Shared Function GetPrimaryKeys(schema As DataTable) As String()
        Dim keys = New List(Of String)
        For Each row As DataRow In schema.Rows
            ' Keys come back in row order. A table without an IsKey column yields an empty array.
            If schema.Columns.Contains("IsKey") AndAlso CBool(row("IsKey")) Then keys.Add(row("ColumnName").ToString)
        Next
        Return keys.ToArray
    End Function

    ''' <summary>
    ''' The type is matched on the full .NET type name, so callers pass strings such as
    ''' System.String rather than Type objects.
    ''' </summary>
    Public Shared Function SqlGetType(dataTypeFullName As String, columnSize As Integer, numericPrecision As Integer, numericDecimalPlaces As Integer, uniCode As Boolean, meta As String) As String
        If String.IsNullOrEmpty(meta) Then meta = ""
        Select Case dataTypeFullName
            'overrides
            Case GetType(Guid).FullName : Return "[uniqueidentifier]"
            Case GetType(XElement).FullName, GetType(XDocument).FullName, GetType(XmlElement).FullName, GetType(XmlDocument).FullName : Return "[xml]"
            'translations
            Case GetType(String).FullName : Return String.Format("[{0}]({1})", If(uniCode, "nvarchar", "varchar"), If(columnSize < 0, "255", If(columnSize.IsBetween(1, If(uniCode, 4000, 8000)), columnSize.ToString, "MAX")))
            ' Only the meta value Date selects the date-only SQL type.
            Case GetType(Date).FullName : If meta = "Date" Then Return "[date]" Else Return "[datetime]"
            Case GetType(Double).FullName, GetType(Single).FullName : Return "[float]"
            ' Precision and scale are passed through unchecked.
            Case GetType(Decimal).FullName : Return String.Format("[decimal]({0}, {1})", numericPrecision, numericDecimalPlaces)
            Case GetType(Boolean).FullName : Return "[bit]"
            Case GetType(Byte).FullName : Return "[tinyint]"
            Case GetType(Short).FullName : Return "[smallint]"
            Case GetType(Int16).FullName, GetType(Integer).FullName, GetType(Int32).FullName : Return "[int]"
            Case GetType(Long).FullName, GetType(Int64).FullName : Return "[bigint]"
            Case Else
                ' Geometry names are compared in lower case. Any other unmatched name is returned
                ' unchanged as the SQL type text.
                If DTN.GeometryTypeFullNames.Contains(dataTypeFullName.ToLower) Then Return "[geometry]"
                Return dataTypeFullName
        End Select
    End Function

    Public Shared Function SqlGetType(schemaRow As DataRow) As String
        ' The row must hold an integer ColumnSize, because a DBNull value becomes "" and
        ' Int32.Parse throws; a DBNull NumericPrecision or NumericScale is passed as 0. Unicode is
        ' always False here, so strings map to varchar.
        Return SqlGetType(schemaRow("DataType").ToString, Int32.Parse(schemaRow("ColumnSize").ToString), If(schemaRow.IsNull("NumericPrecision"), 0, Int32.Parse(schemaRow("NumericPrecision").ToString)), If(schemaRow.IsNull("NumericScale"), 0, Int32.Parse(schemaRow("NumericScale").ToString)), False, "")
    End Function

    Public Shared Function SqlGetType(column As DataColumn) As String
        ' An extended property named DataType supplies the meta value, which is how a column asks
        ' for [date].
        Dim meta As String = If(column.ExtendedProperties.ContainsKey("DataType"), column.ExtendedProperties("DataType").ToString, "")
        ' Decimals always get precision 18 and scale 2 here. A string column with the default
        ' MaxLength of -1 becomes [varchar](255).
        Return SqlGetType(column.DataType.ToString, column.MaxLength, 18, 2, False, meta)
    End Function

#End Region

End Class
