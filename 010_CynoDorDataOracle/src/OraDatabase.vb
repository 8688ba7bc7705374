' Implements the IDatabase contract for Oracle. It runs queries and commands, reads catalog views
' such as ALL_TABLES, ALL_VIEWS, ALL_TAB_COLUMNS and ALL_CONSTRAINTS for metadata, and issues DDL
' for tables, views, columns, indexes and foreign keys. Most methods get their connection from
' OpenConnection and return it through CloseConnection, so the single _transaction field decides
' the path. Without a transaction, each call opens and closes its own connection; with one, every
' call shares the transaction's connection until CommitTransaction or RollbackTransaction.
' Identifiers are uppercased and qualified with the schema that GetSchema resolves, and iterator
' members run lazily, holding their connection until enumeration ends.
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports System.Text

Imports Devart.Data.Oracle

Public Class OraDatabase
	Implements IDatabase

	Public Const TypeString As String = "Oracle"

#Region "Konstruktor & Properties"

	''' <summary>
	''' Command timeout in seconds for the whole instance. The four-argument ExecuteScalar falls
	''' back to it when no per-call value is given; left null, the provider default applies.
	''' </summary>
	Public Property Timeout As Integer? Implements IDatabase.Timeout

	''' <summary>
	''' Keeps the same settings object twice: as OraSettings for the Oracle-specific members read
	''' here (connection, schema, user, Unicode) and as IDbSettings for the interface.
	''' </summary>
	Public Sub New(oracleSettings As OraSettings)
		_DbSettings = oracleSettings
		_DbSet = oracleSettings
	End Sub

	Public Sub New(oracleSettings As OraSettings, timeout As Integer)
		Me.New(oracleSettings)

		Me.Timeout = timeout
	End Sub

	''' <summary>
	''' Passing True starts a transaction at once, so every later call on this instance shares one
	''' connection until it is committed or rolled back.
	''' </summary>
	Public Sub New(oracleSettings As OraSettings, hasTransaction As Boolean)
		Me.New(oracleSettings)

		If hasTransaction Then
			Me.BeginTransaction()
		End If
	End Sub

	Private ReadOnly Property DbSettings As OraSettings
	Public ReadOnly Property DbSet As IDbSettings Implements IDatabase.DbSet
	''' <summary>
	''' True from BeginTransaction until CommitTransaction or RollbackTransaction clears the field.
	''' </summary>
	Public ReadOnly Property HasTransaction As Boolean Implements IDatabase.HasTransaction
		Get
			Return (_transaction IsNot Nothing)
		End Get
	End Property

	''' <summary>
	''' Outside a transaction this returns a fresh connection opened from the settings; inside one
	''' it hands back the transaction's connection, which is already open. Callers pair it with
	''' CloseConnection, which closes only the fresh kind.
	''' </summary>
	Private Function OpenConnection() As OracleConnection
		Dim con As OracleConnection
		If _transaction Is Nothing Then
			con = DbSettings.OracleConnectionDirect
			con.Open()
		Else
			con = _transaction.Connection
		End If
		Return con
	End Function

	Private Function CloseConnection(ByRef con As OracleConnection) As Boolean
		Return CloseConnection(con, False)
	End Function

	''' <summary>
	''' Outside a transaction it closes an open connection, sets the caller's variable to Nothing
	''' and returns True; a connection that is Nothing or not open is only cleared. Inside a
	''' transaction it leaves the shared connection alone and returns False. With closePool, the
	''' provider's pools are emptied after the close.
	''' </summary>
	Private Function CloseConnection(ByRef con As OracleConnection, closePool As Boolean) As Boolean
		If _transaction Is Nothing Then
			If Not IsNothing(con) Then
				If con.State = ConnectionState.Open Then
					con.Close()
					If closePool Then
						OracleConnection.ClearAllPools()
					End If
				End If
				con = Nothing
			End If
			CloseConnection = True
		Else
			CloseConnection = False
		End If
	End Function

#End Region

#Region "Informationen über die Datenbank"

	''' <summary>
	''' The schema goes through HandleTableName, so with configured schema GIS and table roads this
	''' yields select * from GIS.ROADS.
	''' </summary>
	Public Function GetSelectAllQuery(tableName As String, schema As String) As String
		Return String.Format("select * from {0}", HandleTableName(schema, tableName))
	End Function

	''' <summary>
	''' Passes an empty query, which the full overload turns into a select-all over the default
	''' schema.
	''' </summary>
	<Obsolete("Nicht benutzen -> ohne Schema")>
	Public Function GetDataTable(tableName As String) As DataTable Implements IDatabase.GetDataTable
		Return GetDataTable(tableName, "")
	End Function

	Public Function GetDataTable(tableName As String, query As String, Optional addKey As Boolean = True) As DataTable Implements IDatabase.GetDataTable
		Return GetDataTable(tableName, query, CommandType.Text, Nothing, addKey)
	End Function

	''' <summary>
	''' An empty cmdText becomes a select-all on the table in the default schema. Parameters are
	''' copied into provider parameters by name and value. A failure is rethrown with the command
	''' text appended to its message, and Finally disposes the adapter and releases the connection
	''' either way.
	''' </summary>
	Public Function GetDataTable(tableName As String,
															 cmdText As String,
															 cmdTyp As CommandType,
															 params As List(Of IDatabase.DataParameter),
															 Optional addKey As Boolean = True) As DataTable Implements IDatabase.GetDataTable
		Dim da As OracleDataAdapter = Nothing
		Dim con As OracleConnection = Nothing

		Try
			If cmdText.IsEmpty(True) Then
				cmdText = GetSelectAllQuery(tableName, GetSchema(""))
			End If

			con = OpenConnection()
			Dim scmd = con.CreateCommand()
			scmd.CommandType = cmdTyp
			scmd.Transaction = _transaction
			scmd.CommandText = cmdText
			If params.IsNotNull Then
				scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
			End If
			da = New OracleDataAdapter(scmd)

			' AddWithKey also loads primary-key information into the table, which row lookups by
			' key and later adapter updates rely on.
			If addKey Then
				da.MissingSchemaAction = MissingSchemaAction.AddWithKey
			End If
			da.SelectCommand.Transaction = _transaction

			Dim dt = New DataTable
			' Load mode suspends notifications, index maintenance and constraint checks while Fill
			' adds rows; EndLoadData applies them again.
			dt.BeginInit()
			dt.BeginLoadData()
			da.Fill(dt)
			' The table takes the caller's name, which UpdateDataTable later uses to build its
			' SELECT.
			dt.TableName = tableName
			dt.EndLoadData()
			dt.EndInit()

			Return dt

		Catch ex As Exception
			Throw New Exception(ex.Message & Environment.NewLine & cmdText, ex)

		Finally
			If da.IsNotNull Then
				da.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

#End Region

#Region "Datenänderungen: ExecuteQuery, ExecuteScalar, ExecuteNonQuery, ..."

	Public Function ExecuteScalar(query As String) As Object Implements IDatabase.ExecuteScalar
		Return ExecuteScalar(query, CommandType.Text, Nothing, Nothing)
	End Function

	Public Function ExecuteScalar(cmdText As String,
																cmdTyp As CommandType,
																params As List(Of IDatabase.DataParameter)) As Object Implements IDatabase.ExecuteScalar
		Return ExecuteScalar(cmdText, cmdTyp, Nothing, params)
	End Function

	''' <summary>
	''' The timeout is timeoutVal if given, then the instance Timeout, else the provider default.
	''' With Timeout 30 and timeoutVal 5 the command gets 5; with timeoutVal null it gets 30.
	''' Returns the first column of the first row, and errors are not wrapped with the command text.
	''' </summary>
	Public Function ExecuteScalar(cmdText As String,
																cmdTyp As CommandType,
																timeoutVal As Integer?,
																params As List(Of IDatabase.DataParameter)) As Object
		Dim scmd As OracleCommand = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			scmd = con.CreateCommand()

			If timeoutVal.HasValue Then
				scmd.CommandTimeout = timeoutVal.Value
			Else
				If Timeout.HasValue Then
					scmd.CommandTimeout = Me.Timeout.Value
				End If
			End If

			scmd.CommandType = cmdTyp
			scmd.Transaction = _transaction
			scmd.CommandText = cmdText
			If params.IsNotEmpty Then
				scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
			End If

			Return scmd.ExecuteScalar

		Finally
			If scmd.IsNotNull Then
				scmd.Dispose()
			End If
			CloseConnection(con)
		End Try

	End Function

	Public Function ExecuteNonQuery(query As String) As Integer Implements IDatabase.ExecuteNonQuery
		Return ExecuteNonQuery(query, CommandType.Text, Nothing)
	End Function

	''' <summary>
	''' With ignoreError True, any failure is swallowed and reported as 0 affected rows; DropTable
	''' and DropView call it this way.
	''' </summary>
	Public Function ExecuteNonQuery(query As String, ignoreError As Boolean) As Integer
		Try
			Return ExecuteNonQuery(query, CommandType.Text, Nothing)
		Catch ex As Exception
			If ignoreError Then
				Return 0
			End If
			Throw
		End Try
	End Function

	''' <summary>
	''' Returns the affected-row count from the provider; errors are rethrown with the command text
	''' appended.
	''' </summary>
	Public Function ExecuteNonQuery(cmdText As String,
																	cmdTyp As CommandType,
																	params As List(Of IDatabase.DataParameter)) As Integer Implements IDatabase.ExecuteNonQuery
		Dim scmd As OracleCommand = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			scmd = con.CreateCommand()
			scmd.CommandType = cmdTyp
			scmd.Transaction = _transaction
			scmd.CommandText = cmdText
			If params.IsNotEmpty Then
				scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
			End If

			Return scmd.ExecuteNonQuery

		Catch ex As Exception
			Throw New Exception(ex.Message & Environment.NewLine & cmdText, ex)

		Finally
			If scmd.IsNotNull Then
				scmd.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

	Public Function ExecuteNonQueryBatch(query As String) As Integer
		Return ExecuteNonQueryBatch(query, _
																CommandType.Text, _
																Nothing)
	End Function

	''' <summary>
	''' Splits cmdText at every semicolon and runs each non-empty piece in order on one command and
	''' connection, reusing the same parameters. For A;B; the statements A and B run and the
	''' trailing empty piece is skipped. The result is 1 when all pieces succeed, not a row count.
	''' The first failure stops the remaining pieces and is rethrown with the full text.
	''' </summary>
	Public Function ExecuteNonQueryBatch(cmdText As String,
																			 cmdTyp As CommandType,
																			 params As List(Of IDatabase.DataParameter)) As Integer
		Dim scmd As OracleCommand = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			scmd = con.CreateCommand()
			scmd.CommandType = cmdTyp
			scmd.Transaction = _transaction
			If params.IsNotEmpty Then
				scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
			End If
			For Each q As String In cmdText.Split(";"c)
				If q.IsNotEmpty Then
					scmd.CommandText = q
					scmd.ExecuteNonQuery()
				End If
			Next

			Return 1

		Catch ex As Exception
			Throw New Exception(ex.Message & Environment.NewLine & cmdText, ex)

		Finally
			If scmd.IsNotNull Then
				scmd.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

#End Region

#Region "Table / View Infos"

	''' <summary>
	''' A name exists if it is a base table or, failing that, a view in the resolved schema.
	''' </summary>
	Public Function TableExists(tableName As String, Optional schema As String = "") As Boolean Implements IDatabase.TableExists
		Return TableExistsBase(tableName, schema) OrElse TableExistsView(tableName, schema)
	End Function

	''' <summary>
	''' Matches the catalog's uppercase names, so roads in schema gis is looked up as TABLE_NAME
	''' ROADS and OWNER GIS. A result that cannot be converted maps to -1 and so to False.
	''' </summary>
	Public Function TableExistsBase(tableName As String, Optional schema As String = "") As Boolean
		Dim cmdText As String = String.Format("SELECT COUNT(*) FROM ALL_TABLES WHERE TABLE_NAME = '{0}' AND OWNER = '{1}'", tableName.ToUpper.Replace("'", "''"), GetSchema(schema).ToUpper.Replace("'", "''"))
		Return ObjectExtensions.ConvertToInt(ExecuteScalar(cmdText), -1) > 0
	End Function

	Public Function TableExistsView(tableName As String, Optional schema As String = "") As Boolean
		Dim cmdText As String = String.Format("SELECT COUNT(*) FROM ALL_VIEWS WHERE VIEW_NAME = '{0}' AND OWNER = '{1}'", tableName.ToUpper.Replace("'", "''"), GetSchema(schema).ToUpper.Replace("'", "''"))
		Return ObjectExtensions.ConvertToInt(ExecuteScalar(cmdText), -1) > 0
	End Function

	''' <summary>
	''' ToList runs GetColumns to the end, so its connection is released before this returns.
	''' </summary>
	Public Function GetColumnList(tableName As String, Optional schema As String = "") As List(Of String) Implements IDatabase.GetColumnList
		Return GetColumns(tableName, schema).Select(Function(c) c.Name).ToList
	End Function

	''' <summary>
	''' Looks up one column in ALL_TAB_COLUMNS and returns it from the first row read, or Nothing
	''' when none matches. The Using over If(...) disposes the connection only when it was opened
	''' here; inside a transaction it gets Nothing, which VB's Using skips. Only the first
	''' primary-key column by position is flagged, so in a composite key the other columns report
	''' False.
	''' </summary>
	Public Function GetColumn(tableName As String, columnName As String, Optional schema As String = "") As IColumn
		Dim owner As String = GetSchema(schema)
		Dim c As OracleConnection = OpenConnection()
		Using If(_transaction Is Nothing, c, Nothing)
			Using scmd As OracleCommand = c.CreateCommand()
				scmd.CommandText = String.Format("SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = '{0}' AND OWNER = '{1}' AND COLUMN_NAME = '{2}'", tableName.ToUpper.Replace("'", "''"), owner.ToUpper.Replace("'", "''"), columnName.ToUpper.Replace("'", "''"))
				' Runs before the reader opens; outside a transaction GetList opens its own
				' connection, inside one it shares the transaction's.
				Dim primaryKeyColumnName As String = GetPrimaryKeyColumnNames(tableName, owner).FirstOrDefault
				Using dr As OracleDataReader = scmd.ExecuteReader(CommandBehavior.Default)
					Do While dr.Read
						Dim dataTypeLength As Integer = 0
						Dim dataTypeDecimalplaces As Integer = 0

						Dim cName As String = dr.GetString("COLUMN_NAME")
						Dim dataType As String = dr.GetString("DATA_TYPE")
						Dim primaryKey As Boolean = (cName = primaryKeyColumnName)

						' Character, geometry and date types take their length from DATA_LENGTH,
						' and numbers take length and scale from DATA_PRECISION and DATA_SCALE.
						' Any other type keeps both at 0. NUMBER(10,2) gives length 10 and 2
						' decimal places.
						Select Case dataType.ToLower
							Case "varchar2", "nvarchar2", "char", "varchar", "sdo_geometry", "nvarchar", "nchar", "st_annotation_text"
								dataTypeLength = dr.GetInt32("DATA_LENGTH")
							Case "number", "decimal", "int", "float"
								dataTypeLength = dr.GetInt32("DATA_PRECISION")
								dataTypeDecimalplaces = dr.GetInt32("DATA_SCALE")
							Case "date", "datetime", "datetime2"
								dataTypeLength = dr.GetInt32("DATA_LENGTH")
						End Select

						' DefaultOrder is -1 here, whereas GetColumns numbers columns from 0.
						Return New OraColumn With {.IsPrimaryKey = primaryKey,
																			 .Name = cName,
																			 .DisplayName = cName,
																			 .DataType = dataType,
																			 .DataTypeLength = dataTypeLength,
																			 .DataTypeDecimalplaces = dataTypeDecimalplaces,
																			 .DefaultOrder = -1}
					Loop

				End Using
			End Using
		End Using
		Return Nothing
	End Function

	''' <summary>
	''' Base tables are checked before views, and a name found in neither yields Unknown; each check
	''' is a separate catalog query.
	''' </summary>
	Public Function GetTableType(tblName As String, Optional schema As String = "") As DbTableType
		Return If(TableExistsBase(tblName, schema), DbTableType.Table, If(TableExistsView(tblName, schema), DbTableType.View, DbTableType.Unknown))
	End Function

	Public Function GetTableTypeDescription(tblName As String, Optional schema As String = "") As String Implements IDatabase.GetTableTypeDescription
		Return GetTableType(tblName, schema).GetEnumDescription
	End Function

	''' <summary>
	''' Reads a provider metadata collection by name, and throws instead while a transaction is
	''' active.
	''' </summary>
	Public Function GetConnectionSchemaTable(collectionName As String) As DataTable
		Dim con As OracleConnection = Nothing

		Try
			If _transaction.IsNotNull Then
				Throw New Exception("GetSchema funktioniert nicht innerhalb einer Transaktion!")
			End If

			con = OpenConnection()
			Return con.GetSchema(collectionName)
		Finally
			CloseConnection(con)
		End Try
	End Function

	''' <summary>
	''' SchemaOnly makes the reader return column metadata, one row per column, without fetching
	''' data rows. Callers below read ColumnName, DataType, AllowDBNull, ColumnSize,
	''' NumericPrecision and NumericScale from it. Schema and table are uppercased but not quoted.
	''' </summary>
	Public Function GetSchemaTable(tableName As String, Optional schema As String = "") As DataTable Implements IDatabase.GetSchemaTable
		Dim cmd As IDbCommand = Nothing
		Dim dr As IDataReader = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			cmd = con.CreateCommand
			cmd.CommandText = String.Format("SELECT * FROM {0}.{1} ", GetSchema(schema).ToUpper, tableName.ToUpper)
			cmd.Transaction = _transaction
			dr = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
			Dim dt As DataTable = dr.GetSchemaTable
			' The reader is closed here and again in Finally only if it is still open, so an
			' exception from GetSchemaTable still releases it.
			dr.Close()
			Return dt

		Finally
			If dr.IsNotNull Then
				If Not dr.IsClosed Then
					dr.Close()
				End If
				dr.Dispose()
			End If
			If cmd.IsNotNull Then
				cmd.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

	Public Function GetList(query As String) As List(Of String) Implements IDatabase.GetList
		Return GetList(query, _
									 CommandType.Text, _
									 Nothing)
	End Function

	''' <summary>
	''' Collects the first column of every row as text. DB nulls are skipped, so the list can be
	''' shorter than the row count.
	''' </summary>
	Public Function GetList(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As List(Of String) Implements IDatabase.GetList
		Dim rd As IDataReader = Nothing
		Dim resList As New List(Of String)
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			Dim scmd As OracleCommand = con.CreateCommand()
			scmd.CommandType = cmdTyp
			scmd.Transaction = _transaction
			scmd.CommandText = cmdText
			If params.IsNotNull Then
				scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
			End If
			rd = scmd.ExecuteReader
			Do While rd.Read
				If Not rd.IsDBNull(0) Then
					resList.Add(rd(0).ToString)
				End If
			Loop
			Return resList

		Finally
			If rd.IsNotNull Then
				If Not rd.IsClosed Then
					rd.Close()
				End If
				rd.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

#End Region

#Region "Transaktion"

	''' <summary>
	''' The shared state of the class. While it is set, OpenConnection, CloseConnection and every
	''' command go through this transaction's connection.
	''' </summary>
	Private _transaction As OracleTransaction

	''' <summary>
	''' Throws if a transaction already exists, so each instance holds at most one. Otherwise it
	''' opens a dedicated connection and starts the transaction on it; the other methods leave that
	''' connection open.
	''' </summary>
	Public Sub BeginTransaction() Implements IDatabase.BeginTransaction
		If Me.HasTransaction Then
			Throw New NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!")
		End If
		Dim con = OpenConnection()
		_transaction = con.BeginTransaction()
	End Sub

	''' <summary>
	''' Does nothing without an active transaction. After the commit it closes the transaction's
	''' connection and clears the field, so later calls open their own connections again.
	''' </summary>
	Public Sub CommitTransaction() Implements IDatabase.CommitTransaction
		If _transaction Is Nothing Then
			Exit Sub
		End If

		_transaction.Commit()
		If _transaction.Connection.IsNotNull AndAlso _transaction.Connection.State = ConnectionState.Open Then
			_transaction.Connection.Close()
		End If

		_transaction = Nothing
	End Sub

	''' <summary>
	''' Works like CommitTransaction: no-op without a transaction; otherwise roll back, close the
	''' connection and clear the field.
	''' </summary>
	Public Sub RollbackTransaction() Implements IDatabase.RollbackTransaction
		If _transaction Is Nothing Then
			Exit Sub
		End If

		_transaction.Rollback()
		If _transaction.Connection.IsNotNull AndAlso _transaction.Connection.State = ConnectionState.Open Then
			_transaction.Connection.Close()
		End If

		_transaction = Nothing
	End Sub

#End Region

#Region "Update"

	Public Function UpdateDataTable(dt As DataTable) As Boolean Implements IDatabase.UpdateDataTable
		Return UpdateDataTable(dt, GetSchema(""))
	End Function

	''' <summary>
	''' Rebuilds SELECT * over SCHEMA.TABLE from the DataTable's name, so that name must match the
	''' database table. The command builder derives INSERT, UPDATE and DELETE from it, using the key
	''' loaded by AddWithKey. Returns True on success; failures propagate.
	''' </summary>
	Public Function UpdateDataTable(dt As DataTable, schema As String) As Boolean
		Dim da As OracleDataAdapter = Nothing
		Dim dcb As OracleCommandBuilder = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()

			Dim sqlp As String = String.Format("SELECT * FROM {0}.{1}", schema.ToUpper, dt.TableName.ToUpper)
			da = New OracleDataAdapter(sqlp, con) With {.MissingSchemaAction = MissingSchemaAction.AddWithKey}

			da.SelectCommand.Transaction = _transaction
			dcb = New OracleCommandBuilder(da)
			dt.EndInit()
			da.Update(dt)
			' Marks every row unchanged after the write, so calling again with no new edits sends
			' nothing.
			dt.AcceptChanges()

			Return True

		Finally
			If da.IsNotNull Then
				da.Dispose()
			End If
			If dcb.IsNotNull Then
				dcb.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

	''' <summary>
	''' For each relation, the parent table is written before the child, so new parent rows exist
	''' before their children. A table in several relations is written once per relation. If the set
	''' still holds changes afterwards, every table is written; rows already sent were accepted and
	''' are not sent again.
	''' </summary>
	Public Function UpdateDataSet(ds As DataSet) As Boolean Implements IDatabase.UpdateDataSet
		For Each dr As DataRelation In ds.Relations
			UpdateDataTable(dr.ParentTable)
			UpdateDataTable(dr.ChildTable)
		Next

		' GetChanges returns Nothing when no row in the set has changed, which skips the second
		' pass.
		If ds.GetChanges.IsNotNull Then
			For Each dt As DataTable In ds.Tables
				UpdateDataTable(dt)
			Next
		End If

		Return True
	End Function

#End Region

#Region "Spalten allgemein"

	''' <summary>
	''' Filters the schema-only column list by name; zero matches means the column is absent.
	''' </summary>
	Public Function ColumnExists(tableName As String, columnName As String, Optional schema As String = "") As Boolean Implements IDatabase.ColumnExists
		Dim schemaTab = GetSchemaTable(tableName, schema)
		schemaTab.DefaultView.RowFilter = String.Format("ColumnName = '{0}'", columnName)

		Return (schemaTab.DefaultView.Count <> 0)
	End Function

	''' <summary>
	''' Returns the .NET type's full name from the schema table, such as System.String or
	''' System.Decimal, and throws when the column is not found.
	''' </summary>
	Public Function GetColumnDataType(tableName As String, columnName As String, Optional schema As String = "") As String Implements IDatabase.GetColumnDataType
		Dim schemaTab = GetSchemaTable(tableName, schema)
		schemaTab.DefaultView.RowFilter = String.Format("ColumnName = '{0}'", columnName)

		If schemaTab.DefaultView.Count = 0 Then
			Throw New Exception("Die Spalte " & columnName & " ist nicht vorhanden.")
		End If

		Return DirectCast(schemaTab.DefaultView(0)("DataType"), Type).FullName
	End Function

	''' <summary>
	''' Builds a TableInfo from the schema-only column list, with Position counting from 0 in column
	''' order. Decimal columns take size and scale from NumericPrecision and NumericScale, and
	''' string columns keep ColumnSize. Any other type whose lowercased name is in
	''' DataTypeNames.GeometryTypeFullNames is renamed to geometry.
	''' </summary>
	Public Function GetTableInfo(tableName As String, Optional schema As String = "") As ITableInfo Implements IDatabase.GetTableInfo
		Dim schemaTab = GetSchemaTable(tableName, schema)

		If schemaTab.IsNull Then
			Return Nothing
		End If

		Dim ti As New DataTools.TableInfo With {.TableName = tableName, .TableSchema = schema}

		Dim idx As Integer = 0
		For Each row As DataRow In schemaTab.Rows
			Dim ci As New DataTools.ColumnInfo With {
				.ColumnName = row.GetString("ColumnName", ""),
				.AllowNull = row.GetBoolean("AllowDBNull", False),
				.ColumnSize = row.GetInt32("ColumnSize", 0),
				.DataTypeFullName = row.GetString("DataType", ""),
				.Position = idx
			}

			Select Case ci.DataTypeFullName
				Case GetType(Decimal).FullName
					ci.ColumnSize = row.GetInt32("NumericPrecision", 0)
					ci.ColumnDecimalPlaces = row.GetInt32("NumericScale", 0)
				Case GetType(String).FullName
				Case Else
					If DataTypeNames.GeometryTypeFullNames.Contains(ci.DataTypeFullName.ToLower) Then
						ci.DataTypeFullName = "geometry"
					End If
			End Select

			ti.ColumnInfos.Add(ci)

			idx += 1
		Next

		Return ti
	End Function

	''' <summary>
	''' USER_SEGMENTS covers only the connected user's segments, and the schema argument does not
	''' enter the query. The first matching segment's bytes are rounded up to whole kilobytes: 5000
	''' bytes gives 5 KB. No matching segment gives just the unit, KB.
	''' </summary>
	Public Function GetTableSize(tableName As String, Optional schema As String = "") As String Implements IDatabase.GetTableSize
		Dim cmdText As String = String.Format("SELECT CEIL(BYTES / 1024 ) FROM USER_SEGMENTS WHERE  SEGMENT_NAME = '{0}'", tableName.ToUpper.Replace("'", "''"))
		Return String.Format("{0} KB", ExecuteScalar(cmdText))
	End Function

#End Region

#Region "Index allgemein"

	''' <summary>
	''' Key columns come back in constraint position order, so the first entry is the leading key
	''' column. A table without a primary key gives an empty list.
	''' </summary>
	Public Function GetPrimaryKeyColumnNames(tableName As String, Optional schema As String = "") As List(Of String) Implements IDatabase.GetPrimaryKeyColumnNames
		Dim sqlCmd As String = String.Format("SELECT COLS.COLUMN_NAME FROM ALL_CONSTRAINTS CONS, ALL_CONS_COLUMNS COLS WHERE COLS.TABLE_NAME = '{0}' AND COLS.OWNER = '{1}' AND CONS.CONSTRAINT_TYPE = 'P' AND CONS.CONSTRAINT_NAME = COLS.CONSTRAINT_NAME AND CONS.OWNER = COLS.OWNER ORDER BY COLS.TABLE_NAME, COLS.POSITION", tableName.ToUpper.Replace("'", "''"), GetSchema(schema).ToUpper.Replace("'", "''"))
		Return GetList(sqlCmd)
	End Function

#End Region

#Region "Tabelle"

	''' <summary>
	''' Converts every DataColumn and creates the table in the default schema, since TableSchema
	''' stays empty.
	''' </summary>
	Public Sub CreateTable(table As DataTable) Implements IDatabase.CreateTable
		Dim tabInfo As New DataTools.TableInfo With {.TableName = table.TableName}

		For Each col As DataColumn In table.Columns
			tabInfo.ColumnInfos.Add(ColumnInfoFromColumn(col))
		Next

		CreateTable(tabInfo)
	End Sub

	''' <summary>
	''' Creates only the columns whose names appear in colList, in the DataTable's column order.
	''' Each match is removed from colList, so on return it holds the names no column matched. The
	''' inner loop runs backwards so that RemoveAt does not shift entries still to be checked; a
	''' name listed twice loses only one entry per matching column.
	''' </summary>
	Public Sub CreateTable(table As DataTable, ByRef colList As List(Of String)) Implements IDatabase.CreateTable
		Dim tabInfo As New DataTools.TableInfo With {.TableName = table.TableName}

		For Each col As DataColumn In table.Columns
			For index As Integer = (colList.Count - 1) To 0 Step -1
				If colList(index) = col.ColumnName Then
					tabInfo.ColumnInfos.Add(ColumnInfoFromColumn(col))
					colList.RemoveAt(index)
					Exit For
				End If
			Next
		Next

		CreateTable(tabInfo)
	End Sub

	''' <summary>
	''' Joins the column definitions with commas, so table roads with an empty schema and configured
	''' schema GIS becomes CREATE TABLE GIS.ROADS (...).
	''' </summary>
	Public Sub CreateTable(tabInfo As ITableInfo) Implements IDatabase.CreateTable
		Dim name As String = tabInfo.TableName

		Dim col As String = (From c As IColumnInfo In tabInfo.ColumnInfos
												 Select
													 GetColumnCommand(c, True)).ToArray.Join(", ")

		Dim cmdText As String = String.Format("CREATE TABLE {0}.{1} ({2})",
																					GetSchema(tabInfo.TableSchema).ToUpper,
																					name.ToUpper,
																					col)
		ExecuteNonQuery(cmdText)
	End Sub

	''' <summary>
	''' Empty names and names that are not base tables are ignored. CASCADE CONSTRAINTS also removes
	''' foreign keys pointing at the table, PURGE bypasses the recycle bin, and errors are swallowed
	''' through ignoreError.
	''' </summary>
	Public Sub DropTable(tableName As String, Optional schema As String = "") Implements IDatabase.DropTable
		If tableName.IsEmpty Then
			Exit Sub
		End If

		If TableExistsBase(tableName, schema) Then
			Dim cmdText = String.Format("DROP TABLE {0}.{1} CASCADE CONSTRAINTS PURGE", GetSchema(schema).ToUpper, tableName.ToUpper)
			ExecuteNonQuery(cmdText, True)
		End If
	End Sub

#End Region

#Region "View"

	''' <summary>
	''' Nothing happens unless both a name and SQL are given. Any existing view of that name is
	''' dropped first, so this acts as a replace.
	''' </summary>
	Public Sub CreateView(viewInfo As IViewInfo) Implements IDatabase.CreateView
		If viewInfo.ViewName.IsEmpty OrElse viewInfo.ViewSql.IsEmpty Then
			Exit Sub
		End If

		DropView(viewInfo)
		Dim cmdText As String = String.Format("CREATE VIEW {0}.{1} AS {2}",
																					GetSchema(viewInfo.ViewSchema).ToUpper,
																					viewInfo.ViewName.ToUpper,
																					viewInfo.ViewSql)
		ExecuteNonQuery(cmdText)
	End Sub

	Public Sub DropView(viewInfo As IViewInfo) Implements IDatabase.DropView
		If viewInfo.ViewName.IsNotEmpty Then
			DropView(viewInfo.ViewName, viewInfo.ViewSchema)
		End If
	End Sub

	''' <summary>
	''' Checks that the view exists before dropping it, and ignores any error from the DROP itself.
	''' </summary>
	Public Sub DropView(viewName As String, Optional schema As String = "")
		If viewName.IsNotEmpty AndAlso TableExistsView(viewName, GetSchema(schema)) Then
			Dim cmdText As String = String.Format("DROP VIEW {0}.{1} CASCADE CONSTRAINTS",
																						GetSchema(schema).ToUpper,
																						viewName.ToUpper)
			ExecuteNonQuery(cmdText, True)
		End If
	End Sub

#End Region

#Region "Spalte"

	''' <summary>
	''' The definition comes from GetColumnCommand and includes its default clause.
	''' </summary>
	Public Sub AddColumn(tableName As String, columnInfo As IColumnInfo, Optional schema As String = "") Implements IDatabase.AddColumn
		Dim cmdText As String = String.Format("ALTER TABLE {0}.{1} ADD {2}",
																					GetSchema(schema).ToUpper,
																					tableName.ToUpper,
																					GetColumnCommand(columnInfo, True))
		ExecuteNonQuery(cmdText)
	End Sub

	''' <summary>
	''' The column name goes in as given, while schema and table are uppercased.
	''' </summary>
	Public Sub DropColumn(tableName As String, columnName As String, Optional schema As String = "") Implements IDatabase.DropColumn
		Dim s As String = String.Format("ALTER TABLE {0}.{1} DROP COLUMN {2}",
																		GetSchema(schema).ToUpper,
																		tableName.ToUpper,
																		columnName)
		ExecuteNonQuery(s)
	End Sub

	Public Sub AlterColumn(tableName As String, columnInfo As IColumnInfo, Optional schema As String = "") Implements IDatabase.AlterColumn
		Dim cmdText As String = String.Format("ALTER TABLE {0}.{1} ALTER COLUMN {2}",
																					GetSchema(schema).ToUpper,
																					tableName.ToUpper,
																					GetColumnCommand(columnInfo, True))
		ExecuteNonQuery(cmdText)
	End Sub

#End Region

#Region "Andere"

	''' <summary>
	''' Asks the session for its current schema; a null result becomes an empty string. GetSchema
	''' falls back to this under integrated security.
	''' </summary>
	Public Function DefaultSchema() As String Implements IDatabase.DefaultSchema
		Return ObjectExtensions.ConvertToString(ExecuteScalar("SELECT SYS_CONTEXT('USERENV', 'CURRENT_SCHEMA') FROM DUAL"), "")
	End Function

	''' <summary>
	''' Ignores tableName: the answer is the schema GetSchema resolves from the settings.
	''' </summary>
	Public Function GetSchemaName(tableName As String) As String Implements IDatabase.GetSchemaName
		Return GetSchema("")
	End Function

	Public Function CreateTableFromDatatableWithContent(dataTable As DataTable,
																											tableName As String) As Boolean
		Return CreateTableFromDatatableWithContent(dataTable, tableName, DefaultSchema)
	End Function

	''' <summary>
	''' Creates the table through OraTableCreator on a connection opened here. It then loads the new
	''' table through GetDataTable, imports the source rows and writes them with UpdateDataTable.
	''' The result reports only whether the creator returned a positive count; failures of the row
	''' upload propagate.
	''' </summary>
	Public Function CreateTableFromDatatableWithContent(dataTable As DataTable,
																											tableName As String,
																											tableSchema As String) As Boolean

		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			Dim tc = New OraTableCreator With {.Connection = con,
																				 .DestinationTableName = tableName,
																				 .DestinationTableSchema = tableSchema}
			Dim success As Boolean = (tc.CreateFromDataTable(dataTable) > 0)

			Dim dt = GetDataTable(tableName, GetSelectAllQuery(tableName, tableSchema))
			For Each dRow As DataRow In dataTable.Rows
				' ImportRow keeps each row's state, and only Added rows become INSERTs, so
				' Unchanged rows are switched to Added first; SetAdded is allowed only on
				' Unchanged rows. This alters row states in the caller's table.
				If dRow.RowState = DataRowState.Unchanged Then
					dRow.SetAdded()
				End If
				dt.ImportRow(dRow)
			Next
			UpdateDataTable(dt, tableSchema)

			Return success

		Finally
			CloseConnection(con)
		End Try

	End Function

#End Region

#Region "Hilfsfunktionen"

	''' <summary>
	''' Precedence is explicit argument, then the configured schema, then (with OS authentication)
	''' the session's current schema, else the login user name.
	''' For example, with no schema configured and user "gis", GetSchema("") returns "gis".
	''' </summary>
	Public Function GetSchema(schema As String) As String
		If schema.IsNotEmpty Then
			Return schema
		ElseIf DbSettings.Schema.IsNotEmpty Then
			Return DbSettings.Schema
		ElseIf DbSettings.IntegratedSecurity Then
			Return DefaultSchema()
		Else
			Return DbSettings.UserName
		End If
	End Function

	''' <summary>
	''' Doubles embedded quotes and wraps the value in single quotes, so it's becomes 'it''s'.
	''' </summary>
	Public Function Hq(value As String) As String Implements IDatabase.Hq
		Return value.Replace("'", "''").Quote("'", "'")
	End Function

	''' <summary>
	''' Parses the text with the current culture and renders it as a quoted yyyy-MM-dd literal,
	''' dropping any time part; text that cannot be parsed yields 0.
	''' </summary>
	Public Function HandleDate(value As String) As String Implements IDatabase.HandleDate
		Try
			Return CDate(value).ToString("\'yyyy-MM-dd\'")
		Catch ex As Exception
			Return "0"
		End Try
	End Function

	''' <summary>
	''' Column names pass through unchanged, with no quoting or case change.
	''' </summary>
	Public Function HandleColumnName(value As String) As String Implements IDatabase.HandleColumnName
		Return value
	End Function

	Public Function HandleTableName(tableName As String) As String Implements IDatabase.HandleTableName
		Return HandleTableName("", tableName)
	End Function

	Public Function HandleTableName(schema As String, tableName As String) As String Implements IDatabase.HandleTableName
		Return HandleNames(GetSchema(schema), tableName)
	End Function

	''' <summary>
	''' Drops empty parts, uppercases the rest and joins them with dots: (gis, roads) gives
	''' GIS.ROADS and (empty, roads) gives ROADS.
	''' </summary>
	Public Function HandleNames(ParamArray values() As String) As String
		Return (From v As String In values
						Where v.IsNotEmpty
						Select
							v.ToUpper).ToList.Join(".")
	End Function

	''' <summary>
	''' Concat joins all arguments with Oracle's concatenation operator, so (A, B) gives A || B. Any
	''' other expression becomes a call named after the enum member, using only the first argument.
	''' </summary>
	Public Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String Implements IDatabase.GetExpression
		Select Case expression
			Case IGisData.DbExpression.Concat
				Return arguments.Join(" || ")
			Case Else
				Return String.Format("{0}({1})", expression.ToString, arguments(0))
		End Select
	End Function

	''' <summary>
	''' Renders val as a literal for the column's .NET type, read from schema-only metadata in the
	''' default schema. Text is quoted. Numbers are parsed and written with a dot, so 1,5 under a
	''' decimal-comma culture becomes 1.5, and non-numeric text becomes 0. Booleans become True or
	''' False, DateTime goes through HandleDate, and any other type throws.
	''' </summary>
	Public Function CreateSqlValue(tabName As String, colName As String, val As String) As String Implements IDatabase.CreateSqlValue
		Dim dt As String = GetColumnDataType(tabName, colName)

		Select Case dt
			Case GetType(String).FullName, GetType(Char).FullName
				Return Hq(val)
			Case GetType(Single).FullName, GetType(Decimal).FullName, GetType(Byte).FullName, GetType(Int16).FullName, GetType(Int32).FullName, GetType(Int64).FullName, GetType(Double).FullName, GetType(Single).FullName
				If val.IsNumeric Then
					Return CDbl(val).ToString.Replace(",", ".")
				Else
					Return "0"
				End If
			Case GetType(Boolean).FullName
				Return CBool(val).ToString
			Case GetType(DateTime).FullName
				Return HandleDate(val)
			Case Else
				Throw New Exception(String.Format("Unbekannter Datentyp {0}!", dt))
		End Select
	End Function

#Region "Spaltenhelferanweisungen"

	''' <summary>
	''' DataType.ToString gives the full type name, such as System.Int32. MaxLength is -1 for
	''' columns without a length limit. A DBNull default turns into an empty string, which
	''' GetDefaultValue treats as no default.
	''' </summary>
	Private Function ColumnInfoFromColumn(column As DataColumn) As IColumnInfo
		Return New DataTools.ColumnInfo With {.AllowNull = column.AllowDBNull,
																.AutoValue = column.AutoIncrement,
																.ColumnName = column.ColumnName,
																.ColumnSize = column.MaxLength,
																.DataTypeFullName = column.DataType.ToString,
																.DefaultValue = column.DefaultValue.ToString,
																.Position = column.Ordinal}
	End Function

	''' <summary>
	''' Builds, in order: the name, the type text appended directly after it, an identity clause,
	''' NOT NULL ENABLE for non-nullable columns and, with withDefault, the default clause. A
	''' missing description, name or type name yields an empty string.
	''' </summary>
	Private Function GetColumnCommand(columnInfo As IColumnInfo, withDefault As Boolean) As String
		If columnInfo.IsNull OrElse columnInfo.ColumnName = "" OrElse columnInfo.DataTypeFullName = "" Then
			Return ""
		End If

		Dim s As New StringBuilder
		s.Append(String.Format("{0}", columnInfo.ColumnName))
		s.Append(GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces))

		If columnInfo.AutoValue And withDefault Then
			s.Append(" IDENTITY(1, 1)")
		End If

		If columnInfo.AllowNull = False Then
			s.Append(" NOT NULL ENABLE")
		End If

		If withDefault Then
			s.Append(GetDefaultValue(columnInfo))
		End If

		Return s.ToString
	End Function

	''' <summary>
	''' Delegates the type mapping to OraTableCreator.SqlGetType, passing the column size, decimal
	''' places and the settings' Unicode flag.
	''' </summary>
	Private Function GetColumnType(dataTypeFullName As String, columnsize As Integer, columnDecimalPlaces As Integer) As String
		Return OraTableCreator.SqlGetType(dataTypeFullName, columnsize, columnsize, columnDecimalPlaces, DbSettings.Unicode, Nothing)
	End Function

	''' <summary>
	''' String defaults are quoted through Hq and all others go in verbatim: a string default abc
	''' gives DEFAULT 'abc', and an Int32 default 0 gives DEFAULT 0.
	''' </summary>
	Private Function GetDefaultValue(columnInfo As IColumnInfo) As String
		If columnInfo.IsNotNull AndAlso columnInfo.DefaultValue.IsNotEmpty Then
			Return String.Format(" DEFAULT {0}", If(columnInfo.DataTypeFullName = GetType(String).FullName, Hq(columnInfo.DefaultValue), columnInfo.DefaultValue))
		End If

		Return ""
	End Function

#End Region

#End Region

#Region "Nicht für Transaktionen"

	''' <summary>
	''' Lists one owner's base tables and views, ordered by name. As an iterator, nothing runs until
	''' enumeration starts. The reader and connection stay open until enumeration ends or the
	''' enumerator is disposed, when Finally releases them.
	''' </summary>
	Public Iterator Function GetTables(Optional schema As String = "") As IEnumerable(Of ITable) Implements IDatabase.GetTables
		Dim cmdText As String = String.Format("(SELECT TABLE_NAME AS TABLE_NAME, OWNER AS TABLE_SCHEMA, 'BASE TABLE' AS TABLE_TYPE FROM ALL_TABLES WHERE OWNER = '{0}') UNION (SELECT VIEW_NAME AS TABLE_NAME, OWNER AS TABLE_SCHEMA, 'VIEW' AS TABLE_TYPE FROM ALL_VIEWS WHERE OWNER = '{0}') ORDER BY TABLE_NAME", GetSchema(schema).ToUpper.Replace("'", "''"))
		Dim rd As IDataReader = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			Dim scmd As OracleCommand = con.CreateCommand()
			scmd.CommandType = CommandType.Text
			scmd.Transaction = _transaction
			scmd.CommandText = cmdText
			rd = scmd.ExecuteReader

			Do While rd.Read
				Yield New OraTable With {.Name = rd.GetString("TABLE_NAME", ""),
																 .Schema = rd.GetString("TABLE_SCHEMA", ""),
																 .TableTypeName = rd.GetString("TABLE_TYPE", "")}
			Loop

		Finally
			If rd.IsNotNull Then
				If Not rd.IsClosed Then
					rd.Close()
				End If
				rd.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

	''' <summary>
	''' Streams columns in COLUMN_ID order, with DefaultOrder counting from 0. As in GetColumn, the
	''' connection is disposed only when opened here, the key list is fetched before the reader
	''' opens, and only its first column is flagged as key.
	''' </summary>
	Public Iterator Function GetColumns(tableName As String, Optional schema As String = "") As IEnumerable(Of IColumn) Implements IDatabase.GetColumns
		Dim owner As String = GetSchema(schema)
		Dim c As OracleConnection = OpenConnection()
		Using If(_transaction Is Nothing, c, Nothing)
			Using scmd As OracleCommand = c.CreateCommand()

				scmd.CommandText = String.Format("SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = '{0}' AND OWNER = '{1}' ORDER BY Column_ID", tableName.ToUpper.Replace("'", "''"), owner.ToUpper.Replace("'", "''"))
				Dim primaryKeyColumnName As String = GetPrimaryKeyColumnNames(tableName, owner).FirstOrDefault
				Dim defaultOrder As Integer = 0

				Using dr As OracleDataReader = scmd.ExecuteReader(CommandBehavior.Default)
					Do While dr.Read
						Dim dataTypeLength As Integer = 0
						Dim dataTypeDecimalplaces As Integer = 0

						Dim cName As String = dr.GetString("COLUMN_NAME")
						Dim dataType As String = dr.GetString("DATA_TYPE")
						Dim primaryKey As Boolean = (cName = primaryKeyColumnName)

						Select Case dataType.ToLower
							Case "varchar2", "nvarchar2", "char", "varchar", "sdo_geometry", "nvarchar", "nchar", "st_annotation_text"
								dataTypeLength = dr.GetInt32("DATA_LENGTH")
							Case "number", "decimal", "int", "float"
								dataTypeLength = dr.GetInt32("DATA_PRECISION")
								dataTypeDecimalplaces = dr.GetInt32("DATA_SCALE")
							Case "date", "datetime", "datetime2"
								dataTypeLength = dr.GetInt32("DATA_LENGTH")
						End Select

						Yield New OraColumn With {.IsPrimaryKey = primaryKey,
																			.Name = cName,
																			.DisplayName = cName,
																			.DataType = dataType,
																			.DataTypeLength = dataTypeLength,
																			.DataTypeDecimalplaces = dataTypeDecimalplaces,
																			.DefaultOrder = defaultOrder
						}
						defaultOrder += 1
					Loop
				End Using
			End Using
		End Using
	End Function

	Public Iterator Function GetEnumerable(query As String) As IEnumerable(Of Object) Implements IDatabase.GetEnumerable
		For Each o As Object In GetEnumerable(query, CommandType.Text, Nothing)
			Yield o
		Next
	End Function

	''' <summary>
	''' Yields the raw value of each row's first column, skipping DB nulls. Execution waits until
	''' enumeration; stopping early disposes the enumerator and runs Finally, which closes the
	''' reader and connection.
	''' </summary>
	Public Iterator Function GetEnumerable(cmdText As String,
																cmdTyp As CommandType,
																params As IEnumerable(Of IDatabase.DataParameter)) As IEnumerable(Of Object)
		Dim rd As IDataReader = Nothing
		Dim con As OracleConnection = Nothing

		Try
			con = OpenConnection()
			Dim scmd As OracleCommand = con.CreateCommand()
			scmd.CommandType = cmdTyp
			scmd.Transaction = _transaction
			scmd.CommandText = cmdText
			If params.IsNotNull Then
				scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
			End If
			rd = scmd.ExecuteReader
			Do While rd.Read
				If Not rd.IsDBNull(0) Then
					Yield rd(0)
				End If
			Loop

		Finally
			If rd.IsNotNull Then
				If Not rd.IsClosed Then
					rd.Close()
				End If
				rd.Dispose()
			End If
			CloseConnection(con)
		End Try
	End Function

#End Region

#Region "IDatabase: Datenbank, Index, Beziehung, Trigger, Prozedur"

	''' <summary>
	''' Eine Oracle-Verbindung hat genau eine Datenbank: gibt es die Verbindung, gibt es die
	''' Datenbank. databaseName wird nicht ausgewertet; ein Verbindungsfehler wird geworfen.
	''' </summary>
	Public Function DataBaseExists(databaseName As String) As Boolean Implements IDatabase.DataBaseExists
		Return ObjectExtensions.ConvertToInt(ExecuteScalar("SELECT 1 FROM DUAL"), 0) = 1
	End Function

	Public Sub CreateDataBase(databaseName As String) Implements IDatabase.CreateDataBase
		Throw New NotSupportedException("CreateDataBase wird für Oracle nicht unterstützt (Schema/Benutzer legt der DBA an).")
	End Sub

	''' <summary>
	''' Wie ExecuteNonQuery(cmdText, cmdTyp, params), mit eigenem Timeout für diesen Aufruf.
	''' </summary>
	Public Function ExecuteNonQuery(cmdText As String, cmdTyp As CommandType, timeoutVal As Integer?, params As List(Of IDatabase.DataParameter)) As Integer Implements IDatabase.ExecuteNonQuery
		Dim con As OracleConnection = Nothing
		Try
			con = OpenConnection()
			Using scmd As OracleCommand = con.CreateCommand()
				' Only an explicit timeoutVal is applied; without one the provider default stays,
				' and the instance Timeout is not consulted here.
				If timeoutVal.HasValue Then scmd.CommandTimeout = timeoutVal.Value
				scmd.CommandType = cmdTyp
				scmd.Transaction = _transaction
				scmd.CommandText = cmdText
				If params.IsNotNull Then
					scmd.Parameters.AddRange(params.Select(Function(param) New OracleParameter(param.Name, param.Value)).ToArray)
				End If
				Return scmd.ExecuteNonQuery
			End Using
		Catch ex As Exception
			Throw New Exception(ex.Message & Environment.NewLine & cmdText, ex)
		Finally
			CloseConnection(con)
		End Try
	End Function

	Public Function GetPrimaryKeyColumnNames(indexInfo As IIndexInfo) As List(Of String) Implements IDatabase.GetPrimaryKeyColumnNames
		Return GetPrimaryKeyColumnNames(indexInfo.TableName, indexInfo.TableSchema)
	End Function

	''' <summary>
	''' An incomplete description returns False without querying. Otherwise the index name and
	''' resolved owner are passed as bind parameters.
	''' </summary>
	Public Function IndexExists(indexInfo As IIndexInfo) As Boolean Implements IDatabase.IndexExists
		If indexInfo.IsNull OrElse indexInfo.IndexName.IsEmpty OrElse indexInfo.TableName.IsEmpty Then Return False
		Dim params As New List(Of IDatabase.DataParameter) From {
			New IDatabase.DataParameter("idx", indexInfo.IndexName.ToUpper),
			New IDatabase.DataParameter("owner", GetSchema(indexInfo.TableSchema).ToUpper)}
		Return ObjectExtensions.ConvertToInt(ExecuteScalar("SELECT COUNT(*) FROM ALL_INDEXES WHERE INDEX_NAME = :idx AND OWNER = :owner", CommandType.Text, params), 0) > 0
	End Function

	''' <summary>
	''' Primärschlüssel als Constraint, sonst (UNIQUE) INDEX. Räumliche Indizes brauchen
	''' USER_SDO_GEOM_METADATA und werden hier nicht angelegt.
	''' </summary>
	Public Sub CreateIndex(indexInfo As IIndexInfo) Implements IDatabase.CreateIndex
		If indexInfo.IsNull OrElse indexInfo.ColumnInfos.Count = 0 OrElse indexInfo.IndexName.IsEmpty OrElse indexInfo.TableName.IsEmpty Then Exit Sub
		If indexInfo.Spatial Then Throw New NotSupportedException("Räumliche Indizes werden für Oracle nicht angelegt.")
		' Column names are uppercased and joined with commas. For a unique index ix_a on roads
		' with configured schema GIS, this runs CREATE UNIQUE INDEX GIS.IX_A ON GIS.ROADS (COL);
		' the index goes into the table's resolved schema, as in IndexExists and DropIndex.
		Dim cols As String = indexInfo.ColumnInfos.Select(Function(c) HandleNames(c.ColumnName)).ToList.Join(", ")
		If indexInfo.PrimaryKey Then
			ExecuteNonQuery(String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} PRIMARY KEY ({2})", HandleTableName(indexInfo.TableSchema, indexInfo.TableName), HandleNames(indexInfo.IndexName), cols))
		Else
			ExecuteNonQuery(String.Format("CREATE {0}INDEX {1} ON {2} ({3})", If(indexInfo.Unique, "UNIQUE ", ""), HandleNames(GetSchema(indexInfo.TableSchema), indexInfo.IndexName), HandleTableName(indexInfo.TableSchema, indexInfo.TableName), cols))
		End If
	End Sub

	Public Sub DropIndex(indexInfo As IIndexInfo) Implements IDatabase.DropIndex
		If indexInfo.IsNull OrElse indexInfo.IndexName.IsEmpty OrElse indexInfo.TableName.IsEmpty Then Exit Sub
		' Primary keys were created as constraints, so they are removed with DROP CONSTRAINT;
		' other indexes are dropped by their schema-qualified name.
		If indexInfo.PrimaryKey Then
			ExecuteNonQuery(String.Format("ALTER TABLE {0} DROP CONSTRAINT {1}", HandleTableName(indexInfo.TableSchema, indexInfo.TableName), HandleNames(indexInfo.IndexName)))
		Else
			ExecuteNonQuery(String.Format("DROP INDEX {0}", HandleNames(GetSchema(indexInfo.TableSchema), indexInfo.IndexName)))
		End If
	End Sub

	Public Sub CreateRelationShip(relInfo As IRelationShipInfo) Implements IDatabase.CreateRelationShip
		' Nothing happens without columns on both sides. A typical statement is ALTER TABLE
		' GIS.PARCELS ADD CONSTRAINT FK_P FOREIGN KEY (ROAD_ID) REFERENCES GIS.ROADS (ID).
		If relInfo.IsNull OrElse relInfo.PrimaryKeyColumns.Count = 0 OrElse relInfo.ForeignKeyColumns.Count = 0 Then Exit Sub
		ExecuteNonQuery(String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} FOREIGN KEY ({2}) REFERENCES {3} ({4})",
																	HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName), HandleNames(relInfo.RelationShipName),
																	relInfo.ForeignKeyColumns.Select(Function(c) HandleNames(c)).ToList.Join(", "),
																	HandleTableName(relInfo.PrimaryKeyTableSchema, relInfo.PrimaryKeyTableName),
																	relInfo.PrimaryKeyColumns.Select(Function(c) HandleNames(c)).ToList.Join(", ")))
	End Sub

	Public Sub DropRelationShip(relInfo As IRelationShipInfo) Implements IDatabase.DropRelationShip
		' Checks the catalog first, so a constraint that does not exist is skipped rather than
		' failing.
		If relInfo.IsNull OrElse Not RelationShipExists(relInfo) Then Exit Sub
		ExecuteNonQuery(String.Format("ALTER TABLE {0} DROP CONSTRAINT {1}", HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName), HandleNames(relInfo.RelationShipName)))
	End Sub

	Public Sub DropRelationShip(relInfos As List(Of IRelationShipInfo)) Implements IDatabase.DropRelationShip
		For Each relInfo In relInfos
			DropRelationShip(relInfo)
		Next
	End Sub

	''' <summary>
	''' Looks for a referential constraint (type R) of that name, owned by the foreign-key table's
	''' resolved schema, using bind parameters.
	''' </summary>
	Public Function RelationShipExists(relInfo As IRelationShipInfo) As Boolean Implements IDatabase.RelationShipExists
		Dim params As New List(Of IDatabase.DataParameter) From {
			New IDatabase.DataParameter("name", relInfo.RelationShipName.ToUpper),
			New IDatabase.DataParameter("owner", GetSchema(relInfo.ForeignKeyTableSchema).ToUpper)}
		Return ObjectExtensions.ConvertToInt(ExecuteScalar("SELECT COUNT(*) FROM ALL_CONSTRAINTS WHERE CONSTRAINT_TYPE = 'R' AND CONSTRAINT_NAME = :name AND OWNER = :owner", CommandType.Text, params), 0) > 0
	End Function

	''' <summary>
	''' The trigger, stored-procedure and function members all throw NotSupportedException without
	''' touching the database.
	''' </summary>
	Public Sub CreateTrigger(trigInfo As ITriggerInfo) Implements IDatabase.CreateTrigger
		Throw New NotSupportedException("CreateTrigger wird für Oracle nicht unterstützt.")
	End Sub

	Public Sub DropTrigger(trigInfo As ITriggerInfo) Implements IDatabase.DropTrigger
		Throw New NotSupportedException("DropTrigger wird für Oracle nicht unterstützt.")
	End Sub

	Public Sub CreateStoredProcedure(procInfo As IStoredProcedureInfo) Implements IDatabase.CreateStoredProcedure
		Throw New NotSupportedException("StoredProcedures werden für Oracle nicht unterstützt.")
	End Sub

	Public Sub DropStoredProcedure(procInfo As IStoredProcedureInfo) Implements IDatabase.DropStoredProcedure
		Throw New NotSupportedException("StoredProcedures werden für Oracle nicht unterstützt.")
	End Sub

	Public Sub CreateFunction(info As IFunctionInfo) Implements IDatabase.CreateFunction
		Throw New NotSupportedException("Functions werden für Oracle nicht unterstützt.")
	End Sub

	Public Sub DropFunction(info As IFunctionInfo) Implements IDatabase.DropFunction
		Throw New NotSupportedException("Functions werden für Oracle nicht unterstützt.")
	End Sub

#End Region

End Class
