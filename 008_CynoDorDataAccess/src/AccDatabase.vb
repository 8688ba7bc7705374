' Implements the IDatabase contract against an Access database file through OLE DB, covering
' queries, table reads and writes, schema lookups, DDL statements and transactions. Every
' operation gets its connection from OpenConnection and hands it back through CloseConnection. The
' fields _transaction and _exclusiveConnection decide whether that connection is new and closed
' after the call, or shared and left open. BeginTransaction, or OpenExclusiveConnection, must come
' before the calls meant to share a connection. CommitTransaction, RollbackTransaction or
' CloseExclusiveConnection end that sharing. Command variants take a CommandType, run Text
' commands through the plain-string methods and reject stored procedures.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Text
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data

Public Class AccDatabase
    Implements IDatabase

#Region "Fields"
    ''' <summary>
    ''' Default query used whenever a whole table is read or written, e.g. table "Orte" gives SELECT
    ''' * FROM [Orte]; the brackets let names contain spaces.
    ''' </summary>
    Private Const AcSelect As String = "SELECT * FROM [{0}]"
    ''' <summary>
    ''' Supplies Engine, Database and Password for the connection string built in
    ''' OpenConnection(exclusive).
    ''' </summary>
    Private ReadOnly _dbSet As AccSettings

    ''' <summary>
    ''' While set, every operation runs on this transaction's connection, and CloseConnection leaves
    ''' that connection open.
    ''' </summary>
    Private _transaction As OleDbTransaction
    ''' <summary>
    ''' While set, OpenConnection returns this connection to every caller and CloseConnection never
    ''' closes it; only CloseExclusiveConnection releases it.
    ''' </summary>
    Private _exclusiveConnection As OleDbConnection
#End Region

#Region "Contructor"
    Public Sub New(mdbSettings As AccSettings)
        _dbSet = mdbSettings
    End Sub
#End Region

#Region "Public ReadOnly Properties"
    Public ReadOnly Property DbSet As IDbSettings Implements IDatabase.DbSet
        Get
            Return _dbSet
        End Get
    End Property
#End Region

#Region "Public Auto Properties"
    Public Property Timeout As Nullable(Of Integer) Implements IDatabase.Timeout
#End Region

#Region "Properties"
    Public ReadOnly Property HasTransaction As Boolean Implements IDatabase.HasTransaction
        Get
            Return (_transaction IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property HasExclusiveConnection As Boolean
        Get
            Return (_exclusiveConnection IsNot Nothing)
        End Get
    End Property
#End Region

#Region "GetDataTable"
    ''' <summary>
    ''' For Text commands the parameter list must be Nothing or empty, because parameters are
    ''' rejected rather than bound. StoredProcedure and TableDirect always throw.
    ''' </summary>
    Public Function GetDataTable(tblName As String, cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter), Optional addKey As Boolean = True) As DataTable Implements IDatabase.GetDataTable
        Select Case cmdTyp
            Case CommandType.Text
                If params Is Nothing OrElse params.Count = 0 Then
                    Return GetDataTable(tblName, cmdText, addKey)
                Else
                    Throw New NotImplementedException("GetDataTable mit List(Of IDatabase.DataParameter) not implemented in MS Access.")
                End If
            Case CommandType.StoredProcedure
                Throw New NotSupportedException("StoredProcedure not supported in MS Access.")
            Case CommandType.TableDirect
                Throw New NotImplementedException("GetDataTable mit List(Of IDatabase.DataParameter) not implemented in MS Access.")
        End Select
        ' Reached only for CommandType values outside the three named members.
        Return Nothing
    End Function


    Public Function GetDataTable(tableName As String) As DataTable Implements IDatabase.GetDataTable
        ' An empty query makes the three-argument overload read the whole table with key
        ' information.
        Return GetDataTable(tableName, "", True)
    End Function

    ''' <summary>
    ''' Fills a new DataTable from the query, or from SELECT * FROM [tableName] when the query is
    ''' empty, and names it tableName. With addKey, primary-key and schema details are loaded, which
    ''' UpdateDataTable's command builder can later use.
    ''' </summary>
    Public Function GetDataTable(tableName As String, query As String, Optional addKey As Boolean = True) As DataTable Implements IDatabase.GetDataTable
        Dim dt As DataTable
        Dim da As OleDbDataAdapter = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            ' The connection is opened before the default query is built, so if opening fails with
            ' an empty query, the original exception is rethrown unchanged.
            conn = OpenConnection()

            If query.IsEmpty Then
                query = String.Format(AcSelect, tableName)
            End If
            da = New OleDbDataAdapter(query, conn)

            If addKey Then
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey
            End If

            ' Enlists the select in the open transaction, if any; with no transaction this assigns
            ' Nothing.
            da.SelectCommand.Transaction = _transaction
            dt = New DataTable()

            ' BeginLoadData suspends notifications, index upkeep and constraint checks during
            ' Fill; EndLoadData applies them once afterwards.
            dt.BeginInit()

            Call dt.BeginLoadData()
            Call da.Fill(dt)

            ' Set after Fill so the table is named tableName whatever name the adapter would have
            ' given it.
            dt.TableName = tableName

            Call dt.EndLoadData()
            Call dt.EndInit()
        Catch ex As Exception
            Dim err As Exception
            If String.IsNullOrEmpty(query) Then
                err = ex
            Else
                ' Appends the failing SQL to the message and keeps the original exception as
                ' InnerException.
                err = New Exception(ex.Message + Environment.NewLine + query, ex)
            End If

            Throw err

        Finally
            If da IsNot Nothing Then da.Dispose()
            ' Closes the connection only when it is neither the transaction's nor the exclusive
            ' one.
            Call CloseConnection(conn)
        End Try

        Return dt
    End Function


#End Region

    ''' <summary>
    ''' Runs a SQL statement without parameters and returns the provider's count of affected rows.
    ''' It runs inside the current transaction when there is one.
    ''' </summary>
    Public Function ExecuteNonQuery(query As String) As Integer Implements IDatabase.ExecuteNonQuery
        Dim result As Integer
        Dim cmd As IDbCommand = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            cmd = conn.CreateCommand()
            cmd.CommandText = query
            cmd.Transaction = _transaction
            cmd.Prepare()

            result = cmd.ExecuteNonQuery()
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            Call CloseConnection(conn)
        End Try

        Return result
    End Function

    Public Function ExecuteNonQuery(cmdText As String, cmdTyp As CommandType, timeout As Integer?, params As List(Of IDatabase.DataParameter)) As Integer Implements IDatabase.ExecuteNonQuery
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' For Text the params list is not passed on; the statement runs as given through
    ''' ExecuteNonQuery(query).
    ''' </summary>
    Public Function ExecuteNonQuery(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As Integer Implements IDatabase.ExecuteNonQuery
        Select Case cmdTyp
            Case CommandType.Text
                Return ExecuteNonQuery(cmdText)
            Case CommandType.StoredProcedure
                Throw New NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.")
            Case CommandType.TableDirect
                Throw New NotImplementedException("Typ=TableDirect still not implemented.")
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, as given by IDbCommand.ExecuteScalar, on the
    ''' shared or a fresh connection.
    ''' </summary>
    Public Function ExecuteScalar(query As String) As Object Implements IDatabase.ExecuteScalar
        Dim result As Object

        Dim cmd As IDbCommand = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            cmd = conn.CreateCommand()
            cmd.CommandText = query
            cmd.Transaction = _transaction

            result = cmd.ExecuteScalar
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            Call CloseConnection(conn)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Like the ExecuteNonQuery variant, Text commands ignore params and run as plain SQL.
    ''' </summary>
    Public Function ExecuteScalar(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As Object Implements IDatabase.ExecuteScalar
        Select Case cmdTyp
            Case CommandType.Text
                Return ExecuteScalar(cmdText)
            Case CommandType.StoredProcedure
                Throw New NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.")
            Case CommandType.TableDirect
                Throw New NotImplementedException("Typ=TableDirect still not implemented.")
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Loads every user table returned by GetTableList into one DataSet, in name order, each with
    ''' key information. Returns Nothing when the database has no tables.
    ''' </summary>
    Public Function GetDataSet() As DataSet
        Dim dataAdapter As OleDbDataAdapter = Nothing

        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            ' Without a transaction or exclusive connection, GetTableList opens and closes its own
            ' separate connection.
            Dim tabList As List(Of String) = GetTableList()
            If tabList.Count > 0 Then
                Dim ds As DataSet = New DataSet()

                ds.BeginInit()

                For Each tabName In tabList
                    Dim d As DataTable = New DataTable()
                    d.BeginInit()
                    Call d.BeginLoadData()

                    ' The table name is stored before tabName is overwritten with the SELECT text
                    ' below.
                    d.TableName = tabName

                    tabName = String.Format(AcSelect, tabName)
                    dataAdapter = New OleDbDataAdapter(tabName, conn) With {
                    .MissingSchemaAction = MissingSchemaAction.AddWithKey
                }
                    dataAdapter.SelectCommand.Transaction = _transaction

                    dataAdapter.Fill(d)

                    ds.Tables.Add(d)

                    Call d.EndLoadData()
                    Call d.EndInit()
                Next

                ds.EndInit()

                Return ds
            Else
                Return Nothing
            End If

        Finally
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()

            Call CloseConnection(conn)
        End Try
    End Function

    ''' <summary>
    ''' Writes pending changes of every table through UpdateDataTable and returns True, or lets the
    ''' exception propagate. Tables in relations go first, parent before child, so new parent rows
    ''' exist before child rows that point to them.
    ''' </summary>
    Public Function UpdateDataSet(ds As DataSet) As Boolean Implements IDatabase.UpdateDataSet
        Dim cmdBuilder As OleDbCommandBuilder = Nothing
        Dim dataAdapter As OleDbDataAdapter = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            For Each rel As DataRelation In ds.Relations
                UpdateDataTable(rel.ParentTable)
                UpdateDataTable(rel.ChildTable)
            Next

            ' GetChanges returns Nothing when no table has changes, so the full pass is skipped
            ' then. Tables already written above have had AcceptChanges and write nothing again.
            Dim dsChange As DataSet = ds.GetChanges()

            If dsChange IsNot Nothing Then
                For Each itm As DataTable In ds.Tables
                    UpdateDataTable(itm)
                Next
            End If

            Return True
        Finally
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()

            If cmdBuilder IsNot Nothing Then cmdBuilder.Dispose()

            Call CloseConnection(conn)
        End Try
    End Function

    ''' <summary>
    ''' Writes the inserted, changed and deleted rows of dt back to the table of the same name.
    ''' OleDbCommandBuilder derives the INSERT, UPDATE and DELETE commands from the SELECT * and the
    ''' key information.
    ''' </summary>
    Public Function UpdateDataTable(dt As DataTable) As Boolean Implements IDatabase.UpdateDataTable
        Dim cmdBuilder As OleDbCommandBuilder = Nothing
        Dim dataAdapter As OleDbDataAdapter = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            dataAdapter = New OleDbDataAdapter(String.Format(AcSelect, dt.TableName), conn) With {
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
            }

            dataAdapter.SelectCommand.Transaction = _transaction

            ' Bracket quoting keeps generated commands valid for column names with spaces or
            ' reserved words.
            cmdBuilder = New OleDbCommandBuilder(dataAdapter) With {
                .QuotePrefix = "[", .QuoteSuffix = "]"
            }

            ' Ends any initialization still open on dt before rows are written.
            dt.EndInit()
            dataAdapter.Update(dt)
            ' Marks all rows unchanged so a later Update of the same table does not write them
            ' again.
            dt.AcceptChanges()

            Return True
        Finally
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()

            If cmdBuilder IsNot Nothing Then cmdBuilder.Dispose()

            Call CloseConnection(conn)
        End Try
    End Function

    ''' <summary>
    ''' Returns the names of user tables sorted by name. The restriction array is catalog, schema,
    ''' table name, table type, and the type "TABLE" leaves out views and system tables.
    ''' </summary>
    Public Function GetTableList() As List(Of String)
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            Dim dt As DataTable = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            dt.DefaultView.Sort = "TABLE_NAME"
            Return (From rec As DataRowView In dt.DefaultView
                    Select rec.Row.GetString("TABLE_NAME")).ToList()

        Finally
            CloseConnection(conn)
        End Try
    End Function

    ''' <summary>
    ''' Looks for tableName among the user tables, comparing with IsEqual and its True argument.
    ''' schema is not used.
    ''' </summary>
    Public Function TableExists(tableName As String, Optional schema As String = "") As Boolean Implements IDatabase.TableExists

        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            Dim dt As DataTable = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            dt.DefaultView.Sort = "TABLE_NAME"

            Return (From rec As DataRow In dt
                    Where tableName.IsEqual(rec.GetString("TABLE_NAME"), True)).Any

        Finally
            CloseConnection(conn)
        End Try
    End Function

    Public Function ColumnExists(tableName As String, columnName As String, Optional schema As String = "") As Boolean Implements IDatabase.ColumnExists
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Runs SELECT * with SchemaOnly, so no rows are read and the result has one row per column.
    ''' Its ColumnName, DataType, AllowDBNull, ColumnSize, NumericPrecision and NumericScale values
    ''' are read by GetColumnDataType and GetTableInfo. schema is not used.
    ''' </summary>
    Public Function GetSchemaTable(tableName As String, Optional schema As String = "") As DataTable Implements IDatabase.GetSchemaTable
        Dim cmd As IDbCommand = Nothing
        Dim dr As IDataReader = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            cmd = conn.CreateCommand()
            cmd.CommandText = String.Format(AcSelect, tableName)
            cmd.Transaction = _transaction

            dr = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
            Dim dt As DataTable = dr.GetSchemaTable
            ' Closed here so the schema table is complete before the connection may be closed; the
            ' Finally block then skips a second Close.
            dr.Close()
            Return dt
        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then dr.Close()
                dr.Dispose()
            End If
            If cmd IsNot Nothing Then cmd.Dispose()
            Call CloseConnection(conn)
        End Try
    End Function

    ''' <summary>
    ''' Collects the first column of each result row as text and skips DBNull values. Other columns
    ''' of the query are ignored.
    ''' </summary>
    Public Function GetList(query As String) As List(Of String) Implements IDatabase.GetList
        Dim reader As IDataReader = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            Dim cmd As New OleDbCommand(query, conn) With {.Transaction = _transaction}
            reader = cmd.ExecuteReader
            Dim result As New List(Of String)
            While reader.Read
                If Not reader.IsDBNull(0) Then
                    result.Add(reader(0).ToString())
                End If
            End While
            Return result
        Finally
            If reader IsNot Nothing Then
                If Not reader.IsClosed Then reader.Close()
                reader.Dispose()
            End If
            CloseConnection(conn)
        End Try
    End Function

    Public Function GetList(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As List(Of String) Implements IDatabase.GetList
        Select Case cmdTyp
            Case CommandType.Text
                Return GetList(cmdText)
            Case CommandType.StoredProcedure
                Throw New NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.")
            Case CommandType.TableDirect
                Throw New NotImplementedException("Typ=TableDirect still not implemented.")
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the .NET type name of one column, e.g. "System.Int32", from the SchemaOnly metadata.
    ''' DefaultView(0) throws when no column carries that name.
    ''' </summary>
    Public Function GetColumnDataType(tabName As String, colName As String, Optional schema As String = "") As String Implements IDatabase.GetColumnDataType
        Dim dt As DataTable = GetSchemaTable(tabName, schema)
        ' Single quotes are doubled for the filter expression, e.g. O'Brien becomes 'O''Brien'.
        dt.DefaultView.RowFilter = String.Format("ColumnName = '{0}'", If(colName, "").Replace("'", "''"))
        Return DirectCast(dt.DefaultView(0)("DataType"), Type).FullName
    End Function

    Public Function Hq(value As String) As String Implements IDatabase.Hq
        ' Quotes a string as a SQL literal, doubling embedded quotes: it's becomes 'it''s'.
        Return String.Format("'{0}'", value.Replace("'", "''"))
    End Function

    ''' <summary>
    ''' Parses the value with CDate and writes it as an Access date literal #month/day/year#, month
    ''' first whatever the culture, dropping any time part. Unparsable input yields the text 0.
    ''' </summary>
    Public Function HandleDate(value As String) As String Implements IDatabase.HandleDate
        Try
            Dim d As DateTime = CDate(value)
            Return $"#{d.Month}/{d.Day}/{d.Year}#"
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Names are returned unchanged, without brackets; callers quote them where needed.
    ''' </summary>
    Public Function HandleColumnName(value As String) As String Implements IDatabase.HandleColumnName
        Return value
    End Function

    Public Function HandleTableName(tableName As String) As String Implements IDatabase.HandleTableName
        Return tableName
    End Function

    ''' <summary>
    ''' The schema is dropped, because the SQL built in this class uses table names without a schema
    ''' prefix.
    ''' </summary>
    Public Function HandleTableName(schema As String, tableName As String) As String Implements IDatabase.HandleTableName
        Return tableName
    End Function

    Public Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String Implements IDatabase.GetExpression
        Throw New NotImplementedException("GetExpression not implemented.")
    End Function

    ''' <summary>
    ''' Formats val as a SQL literal that matches the column's type, which it looks up with a schema
    ''' query on every call. Strings are quoted with Hq, numbers are written with a dot and dates go
    ''' through HandleDate.
    ''' </summary>
    Public Function CreateSqlValue(tabName As String, colName As String, val As String) As String Implements IDatabase.CreateSqlValue
        Dim typeName As String = GetColumnDataType(tabName, colName)
        Select Case typeName
            Case GetType(String).FullName, GetType(Char).FullName
                Return Hq(val)
            Case GetType(Single).FullName, GetType(Decimal).FullName, GetType(Byte).FullName, GetType(Short).FullName, GetType(Integer).FullName, GetType(Long).FullName, GetType(Double).FullName, GetType(Single).FullName
                If val.IsNumeric Then
                    ' CDbl parses with the current culture and ToString writes with it, so a comma
                    ' decimal separator is swapped for a dot; e.g. "3,5" under a German culture
                    ' gives 3.5 and then "3.5".
                    Return CDbl(val).ToString.Replace(",", ".")
                Else
                    Return "0"
                End If
            Case GetType(Boolean).FullName
                ' Gives True or False; CBool throws for text it cannot convert.
                Return CBool(val).ToString
            Case GetType(DateTime).FullName
                Return HandleDate(val)
            Case Else
                Throw New Exception($"Unbekannter Datentyp {typeName}!")
        End Select
    End Function

    ''' <summary>
    ''' Opens a connection in Share Exclusive mode and keeps it, so other users cannot open the file
    ''' meanwhile. It refuses while a transaction or another exclusive connection exists. All later
    ''' operations reuse the connection until CloseExclusiveConnection.
    ''' </summary>
    Public Sub OpenExclusiveConnection()
        If _transaction IsNot Nothing Then Throw New Exception("Die Datenbank ist bereits für eine Transaktion geöffnet!")

        If _exclusiveConnection IsNot Nothing Then Throw New Exception("Die Datenbank ist bereits exklusiv geöffnet!")

        _exclusiveConnection = OpenConnection(True)
    End Sub

    Private Function OpenConnection() As OleDbConnection
        Return OpenConnection(False)
    End Function

    ''' <summary>
    ''' Picks the connection for the next operation: the exclusive one when set, else the
    ''' transaction's, else a new open connection. Only the new one is closed again by
    ''' CloseConnection.
    ''' </summary>
    Private Function OpenConnection(exclusive As Boolean) As OleDbConnection

        If _exclusiveConnection IsNot Nothing Then Return _exclusiveConnection

        If _transaction Is Nothing Then
            ' Builds e.g. Provider=<Engine>;Data Source=<Database>; and adds the Jet database
            ' password and Share Exclusive mode only when a password is set or exclusive is
            ' requested.
            Dim connString As String = $"Provider={_dbSet.Engine};Data Source={_dbSet.Database};{If(_dbSet.Password.IsNotEmpty, $"Jet OLEDB:Database Password={_dbSet.Password};", "")}{If(exclusive, "Mode=Share Exclusive;", "")}"
            Dim conn As OleDbConnection = New OleDbConnection(connString)
            conn.Open()
            Return conn
        Else
            Return _transaction.Connection
        End If
    End Function

    ''' <summary>
    ''' Throws while a transaction is open, because that transaction may be running on the exclusive
    ''' connection.
    ''' </summary>
    Public Sub CloseExclusiveConnection()
        If _transaction IsNot Nothing Then Throw New Exception("Der Datenbankverbindung ist noch eine offene Transaktion zugeordnet")

        If _exclusiveConnection IsNot Nothing Then
            If _exclusiveConnection.State = ConnectionState.Open Then
                _exclusiveConnection.Close()
            End If
            _exclusiveConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Closes only connections created for a single call; shared ones stay open. ByRef lets it
    ''' clear the caller's variable once the connection is closed.
    ''' </summary>
    Private Sub CloseConnection(ByRef con As OleDbConnection)
        If _transaction Is Nothing AndAlso _exclusiveConnection Is Nothing AndAlso con IsNot Nothing Then
            If con.State = ConnectionState.Open Then
                con.Close()
            End If
            con = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Succeeds silently when the connection opens; otherwise the exception from opening the
    ''' database reaches the caller.
    ''' </summary>
    Public Sub ConnectionTest()
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()
        Finally
            If conn IsNot Nothing Then
                CloseConnection(conn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Starts one transaction on a connection that stays open, and later operations share it until
    ''' commit or rollback. A second call throws. With an exclusive connection open, the transaction
    ''' runs on that connection.
    ''' </summary>
    Public Sub BeginTransaction() Implements IDatabase.BeginTransaction
        If HasTransaction Then
            Throw New NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!")
        End If

        Dim conn As OleDbConnection = OpenConnection()
        _transaction = conn.BeginTransaction()
    End Sub

    ''' <summary>
    ''' Closes the connection the transaction ran on after committing, unless it is the exclusive
    ''' connection. Calling this without a transaction does nothing.
    ''' </summary>
    Public Sub CommitTransaction() Implements IDatabase.CommitTransaction
        If _transaction IsNot Nothing Then
            ' After the commit the transaction no longer reports its connection.
            Dim conn As OleDbConnection = _transaction.Connection
            _transaction.Commit()
            If conn IsNot Nothing AndAlso conn IsNot _exclusiveConnection AndAlso conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            _transaction = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Closes the transaction's connection after rolling back, unless it is the exclusive
    ''' connection. Calling this without a transaction does nothing.
    ''' </summary>
    Public Sub RollbackTransaction() Implements IDatabase.RollbackTransaction
        If _transaction IsNot Nothing Then
            Dim conn As OleDbConnection = _transaction.Connection
            _transaction.Rollback()
            If conn IsNot Nothing AndAlso conn IsNot _exclusiveConnection AndAlso
                            conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            _transaction = Nothing
        End If
    End Sub

    Public Sub AddColumn(tableName As String, columnInfo As IColumnInfo, Optional schema As String = "") Implements IDatabase.AddColumn
        ' The column clause comes from GetColumnCommand, e.g. ALTER TABLE [T] ADD COLUMN
        ' [Wert]DOUBLE DEFAULT 0.
        ExecuteNonQuery($"ALTER TABLE [{tableName}] ADD COLUMN {GetColumnCommand(columnInfo)}")
    End Sub

    ''' <summary>
    ''' Column and key clauses that CreateTable puts into every new table: an autoincrement
    ''' MAPINFO_ID and a primary key named Index1 on it.
    ''' </summary>
    Public Const UG_AUTOCOL As String = "[MAPINFO_ID] Autoincrement"
    Public Const UG_INDEX As String = "CONSTRAINT [Index1] PRIMARY KEY ([MAPINFO_ID])"

    Public Sub AlterColumn(tableName As String, columnInfo As IColumnInfo, Optional schema As String = "") Implements IDatabase.AlterColumn
        ExecuteNonQuery($"ALTER TABLE [{tableName}] ALTER COLUMN {GetColumnCommand(columnInfo)}")
    End Sub

    Public Sub CreateDataBase(dataBaseName As String) Implements IDatabase.CreateDataBase
        Throw New NotImplementedException("CreateDataBase")
    End Sub

    Public Sub CreateIndex(idxInfo As IIndexInfo) Implements IDatabase.CreateIndex
        Throw New NotImplementedException("CreateIndex")
    End Sub

    Public Sub CreateRelationShip(relInfo As IRelationShipInfo) Implements IDatabase.CreateRelationShip
        Throw New NotImplementedException("CreateRelationShip")
    End Sub

    ''' <summary>
    ''' Builds one CREATE TABLE statement with MAPINFO_ID first, then each non-geometry column, then
    ''' the primary key clause. E.g. a String(50) column Name gives CREATE TABLE [T] ([MAPINFO_ID]
    ''' Autoincrement, [Name]TEXT(50) WITH COMPRESSION, CONSTRAINT [Index1] PRIMARY KEY
    ''' ([MAPINFO_ID]));
    ''' </summary>
    Public Sub CreateTable(tabInfo As ITableInfo) Implements IDatabase.CreateTable
        Dim builder As New StringBuilder
        builder.AppendFormat("CREATE TABLE [{0}] (", tabInfo.TableName)

        'Seit Mapinfo 10 Pflichtfeldes autoincrement-Feld
        builder.AppendFormat("{0}, ", UG_AUTOCOL)

        'Alle Spalten einsetzen!
        For Each colInfo In tabInfo.ColumnInfos
            ' The type name is lowercased before it is looked up in GeometryTypeFullNames;
            ' matching columns are left out of the table.
            If Not DataTypeNames.GeometryTypeFullNames.Contains(colInfo.DataTypeFullName.ToLower()) Then
                builder.Append(GetColumnCommand(colInfo))
                ' The trailing comma is always followed by the index clause, so the column list
                ' stays well formed.
                builder.Append(", ")
            End If
        Next
        'Index laut Mapinfo DBF-Import
        builder.AppendFormat("{0});", UG_INDEX)

        ExecuteNonQuery(builder.ToString())
    End Sub

    Public Sub CreateTrigger(trigInfo As ITriggerInfo) Implements IDatabase.CreateTrigger
        Throw New NotSupportedException("CreateTrigger is not Supported by Access!")
    End Sub

    Public Sub CreateView(viewInfo As IViewInfo) Implements IDatabase.CreateView
        ' ViewSql is inserted as given, with no checks or quoting.
        Dim cmdText As String = $"CREATE View [{viewInfo.ViewName}] AS {viewInfo.ViewSql}"
        ExecuteNonQuery(cmdText)
    End Sub

    Public Function DataBaseExists(dataBaseName As String) As Boolean Implements IDatabase.DataBaseExists
        Throw New NotSupportedException("DataBaseExists is not Supported by Access!")
    End Function

    Public Sub DropIndex(idxInfo As IIndexInfo) Implements IDatabase.DropIndex
        ' Does nothing when the index info is missing, has no columns or lacks an index or table
        ' name.
        If (idxInfo Is Nothing) OrElse (idxInfo.ColumnInfos.Count = 0) OrElse (idxInfo.IndexName = "") OrElse (idxInfo.TableName = "") Then Exit Sub

        ' Index and table names go in without brackets, so they must be valid bare identifiers.
        Dim cmdText As String = $"DROP INDEX {idxInfo.IndexName} on {idxInfo.TableName}"
        ExecuteScalar(cmdText)
    End Sub

    Public Sub DropRelationShip(relInfo As IRelationShipInfo) Implements IDatabase.DropRelationShip
        Throw New NotImplementedException("DropRelationShip")
    End Sub

    Public Sub DropRelationShip(relInfos As List(Of IRelationShipInfo)) Implements IDatabase.DropRelationShip
        Throw New NotImplementedException("DropRelationShip")
    End Sub

    Public Sub DropTrigger(trigInfo As ITriggerInfo) Implements IDatabase.DropTrigger
        Throw New NotImplementedException("DropTrigger")
    End Sub

    Public Sub DropView(viewInfo As IViewInfo) Implements IDatabase.DropView
        Throw New NotImplementedException("DropView")
    End Sub

    Public Sub DropTable(tableName As String, Optional schema As String = "") Implements IDatabase.DropTable
        Throw New NotImplementedException("DropTable ist für Access nicht implementiert!")
    End Sub

    Public Function GetPrimaryKeyColumnNames(tableName As String, Optional schema As String = "") As List(Of String) Implements IDatabase.GetPrimaryKeyColumnNames
        Throw New NotImplementedException("GetPrimaryKeyColumnNames")
    End Function

    Public Function GetPrimaryKeyColumnNames(idxInfo As IIndexInfo) As List(Of String) Implements IDatabase.GetPrimaryKeyColumnNames
        Throw New NotImplementedException("GetPrimaryKeyColumnNames")
    End Function

    ''' <summary>
    ''' Turns the SchemaOnly metadata into a TableInfo, with columns in reader order and Position
    ''' counting from 0. For Decimal columns, size and decimal places come from NumericPrecision and
    ''' NumericScale instead of ColumnSize.
    ''' </summary>
    Public Function GetTableInfo(tableName As String, Optional schema As String = "") As ITableInfo Implements IDatabase.GetTableInfo
        Dim dt As DataTable = GetSchemaTable(tableName, schema)
        If dt Is Nothing Then Return Nothing
        Dim ti As New DataTools.TableInfo With {.TableName = tableName}
        Dim pos As Integer = 0
        For Each rec As DataRow In dt.Rows
            Dim i As New DataTools.ColumnInfo With {
                .ColumnName = rec.GetString("ColumnName"),
                .AllowNull = rec.GetBoolean("AllowDBNull"),
                .ColumnSize = rec.GetInt32("ColumnSize"),
                .DataTypeFullName = rec.GetString("DataType"),
                .Position = pos
            }
            If i.DataTypeFullName = GetType(Decimal).FullName Then
                i.ColumnSize = rec.GetInt32("NumericPrecision")
                i.ColumnDecimalPlaces = rec.GetInt32("NumericScale")
            End If
            ti.ColumnInfos.Add(i)
            pos += 1
        Next
        Return ti
    End Function

    Public Function IndexExists(idxInfo As IIndexInfo) As Boolean Implements IDatabase.IndexExists
        ' Reports True for missing info, a missing table name or the table GSysVersion; any other
        ' index throws.
        If (idxInfo Is Nothing) OrElse (idxInfo.TableName Is Nothing) OrElse (idxInfo.TableName = "GSysVersion") Then Return True
        Throw New NotImplementedException("IndexExists")
    End Function

    Public Function RelationShipExists(relInfo As IRelationShipInfo) As Boolean Implements IDatabase.RelationShipExists
        Throw New NotImplementedException("RelationShipExists")
    End Function

    Public Sub DropColumn(tableName As String, columnName As String, Optional schema As String = "") Implements IDatabase.DropColumn
        ' Both names are bracketed, so names with spaces work.
        Dim cmdText As String = $"ALTER TABLE [{tableName}] DROP COLUMN [{columnName}]"
        ExecuteNonQuery(cmdText)
    End Sub

    ''' <summary>
    ''' Translates a column description into a clause of name, Access type and default. It returns
    ''' an empty string when the info, its name or its type name is missing. The first Case that
    ''' matches the type name wins.
    ''' </summary>
    Private Function GetColumnCommand(columnInfo As IColumnInfo) As String
        If (columnInfo Is Nothing) OrElse (columnInfo.ColumnName = "") OrElse (columnInfo.DataTypeFullName = "") Then Return ""

        Dim cmd As New StringBuilder()

        'Technischer Feldname
        cmd.AppendFormat("[{0}]", columnInfo.ColumnName)

        Select Case columnInfo.DataTypeFullName
            Case GetType(String).FullName
                'Texte über 255 Zeichen werden als Memo angelegt!
                If columnInfo.ColumnSize <= 255 Then
                    cmd.AppendFormat("TEXT({0}) WITH COMPRESSION", columnInfo.ColumnSize)
                Else
                    cmd.Append("MEMO")
                End If
            Case GetType(DateTime).FullName
                cmd.Append("datetime")
            Case GetType(Double).FullName
                cmd.Append("DOUBLE")
            Case GetType(Decimal).FullName
                ' ColumnSize is used as precision and ColumnDecimalPlaces as scale, e.g. 10 and 2
                ' give decimal (10, 2).
                cmd.AppendFormat("decimal ({0}, {1})", columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces)
            Case GetType(Boolean).FullName
                cmd.Append("BIT")
            Case GetType(Byte).FullName
                cmd.Append("BYTE")
            Case GetType(Short).FullName
                cmd.Append("smallint")
            Case GetType(Integer).FullName
                cmd.Append("LONG")
            Case GetType(Long).FullName
                cmd.Append("LONG")
            Case GetType(Short).FullName
                cmd.Append("SHORT")
            Case GetType(Integer).FullName
                cmd.Append("LONG")
            Case GetType(Single).FullName
                cmd.Append("SINGLE")
            Case Else
                Throw New NotSupportedException("CreateTable DataType: " & columnInfo.DataTypeFullName)
        End Select

        ' Every type except String and DateTime gets a default: 0 when DefaultValue is Nothing,
        ' otherwise DefaultValue inserted as written, so text defaults must already be quoted.
        If Not columnInfo.DataTypeFullName = GetType(String).FullName AndAlso Not columnInfo.DataTypeFullName = GetType(DateTime).FullName Then
            If columnInfo.DefaultValue Is Nothing Then
                cmd.Append(" DEFAULT 0")
            Else
                cmd.AppendFormat(" DEFAULT {0}", columnInfo.DefaultValue)
            End If
        End If

        Return cmd.ToString()
    End Function

#Region "Stored Procedures"
    Public Sub CreateStoredProcedure(procInfo As IStoredProcedureInfo) Implements IDatabase.CreateStoredProcedure
        Throw New NotSupportedException("StoredProcedures not supported in MS Access.")
    End Sub

    Public Sub DropStoredProcedure(procInfo As IStoredProcedureInfo) Implements IDatabase.DropStoredProcedure
        Throw New NotSupportedException("StoredProcedures not supported in MS Access.")
    End Sub

#End Region

#Region "Functions"
    Public Sub CreateFunction(info As IFunctionInfo) Implements IDatabase.CreateFunction
        Throw New NotSupportedException("Functions not supported in MS Access.")
    End Sub

    Public Sub DropFunction(info As IFunctionInfo) Implements IDatabase.DropFunction
        Throw New NotSupportedException("Functions not supported in MS Access.")
    End Sub
#End Region

    Public Sub CreateTable(table As DataTable) Implements IDatabase.CreateTable
        Throw New NotImplementedException
    End Sub

    Public Sub CreateTable(table As DataTable, ByRef colList As List(Of String)) Implements IDatabase.CreateTable
        Throw New NotImplementedException
    End Sub

    Public Function GetTableTypeDescription(tableName As String, Optional schema As String = "") As String Implements IDatabase.GetTableTypeDescription
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Returns one AccTable per user table, sorted by name. The query runs lazily, but over the
    ''' schema DataTable held in memory, so enumerating it after the connection is closed still
    ''' works. schema is not used.
    ''' </summary>
    Public Function GetTables(Optional schema As String = "") As IEnumerable(Of ITable) Implements IDatabase.GetTables
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            Dim dt As DataTable = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            dt.DefaultView.Sort = "TABLE_NAME"

            Return From rec As DataRowView In dt.DefaultView
                    Select New AccTable() With {
                        .Name = rec.Row.GetString("TABLE_NAME")
                    }

        Finally
            CloseConnection(conn)
        End Try
    End Function

    Function GetSchemaName(tableName As String) As String Implements IDatabase.GetSchemaName
        Throw New NotImplementedException
    End Function

    Function DefaultSchema() As String Implements IDatabase.DefaultSchema
        Throw New NotImplementedException
    End Function

    Function GetColumns(tableName As String, Optional schema As String = "") As IEnumerable(Of IColumn) Implements IDatabase.GetColumns
        Throw New NotImplementedException
    End Function

    Function GetColumnList(tableName As String, Optional schema As String = "") As List(Of String) Implements IDatabase.GetColumnList
        Throw New NotImplementedException
    End Function

    Public Function GetTableSize(tableName As String, Optional schema As String = "") As String Implements IDatabase.GetTableSize
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Yields the raw first-column value of each row and skips DBNull. As an iterator it opens the
    ''' connection on the first MoveNext, and the Finally block closes the reader and connection
    ''' when enumeration ends or the enumerator is disposed.
    ''' </summary>
    Public Iterator Function GetEnumerable(query As String) As IEnumerable(Of Object) Implements IDatabase.GetEnumerable
        Dim reader As IDataReader = Nothing
        Dim conn As OleDbConnection = Nothing
        Try
            conn = OpenConnection()

            Dim cmd As New OleDbCommand(query, conn) With {.Transaction = _transaction}
            reader = cmd.ExecuteReader
            While reader.Read
                If Not reader.IsDBNull(0) Then
                    Yield reader(0)
                End If
            End While
        Finally
            If reader IsNot Nothing Then
                If Not reader.IsClosed Then reader.Close()
                reader.Dispose()
            End If
            CloseConnection(conn)
        End Try
    End Function
End Class
