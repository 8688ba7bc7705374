Imports System.Data.SqlClient
Imports System.Text
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis

''' <summary>
''' IDatabase implementation for SQL Server over System.Data.SqlClient. Without a transaction each
''' call opens and closes its own connection; with one, all calls share the transaction's
''' connection. Names are quoted in brackets, values travel as parameters.
''' </summary>
Public Class SqlDatabase
  Implements IDatabase

  Public Const TypeString As String = "SQLServer"

#Region "Constructor & Properties"

  Private ReadOnly _dbSettings As SqlSettings
  Private _transaction As SqlTransaction

  Public Sub New(settings As SqlSettings)
    _dbSettings = settings
  End Sub

  ''' <summary>
  ''' Command timeout in seconds for every call; Nothing leaves the provider's default (30).
  ''' </summary>
  Public Property Timeout As Integer? Implements IDatabase.Timeout

  Public ReadOnly Property DbSet As IDbSettings Implements IDatabase.DbSet
    Get
      Return _dbSettings
    End Get
  End Property

  Public ReadOnly Property HasTransaction As Boolean Implements IDatabase.HasTransaction
    Get
      Return _transaction IsNot Nothing
    End Get
  End Property

#End Region

#Region "Connection & Commands"

  Private Function OpenConnection() As SqlConnection
    If _transaction IsNot Nothing Then Return _transaction.Connection
    Dim con As SqlConnection = _dbSettings.SqlConnection
    con.Open()
    Return con
  End Function

  ''' <summary>
  ''' Closes only a connection of a single call; the transaction's connection stays open.
  ''' </summary>
  Private Sub CloseConnection(ByRef con As SqlConnection)
    If _transaction Is Nothing AndAlso con IsNot Nothing Then
      con.Close()
      con = Nothing
    End If
  End Sub

  Private Function CreateCommand(con As SqlConnection, cmdText As String, cmdTyp As CommandType, params As IEnumerable(Of IDatabase.DataParameter), Optional timeoutVal As Integer? = Nothing) As SqlCommand
    Dim cmd As New SqlCommand(cmdText, con, _transaction) With {.CommandType = cmdTyp}
    Dim t As Integer? = If(timeoutVal.HasValue, timeoutVal, Timeout)
    If t.HasValue Then cmd.CommandTimeout = t.Value
    If params IsNot Nothing Then
      For Each p In params
        cmd.Parameters.AddWithValue(p.Name, If(p.Value, DBNull.Value))
      Next
    End If
    Return cmd
  End Function

  ''' <summary>
  ''' Runs work on an open connection; the SQL text is added to the message of an error.
  ''' </summary>
  Private Function Run(Of T)(cmdText As String, cmdTyp As CommandType, params As IEnumerable(Of IDatabase.DataParameter), timeoutVal As Integer?, work As Func(Of SqlCommand, T)) As T
    Dim con As SqlConnection = Nothing
    Try
      con = OpenConnection()
      Using cmd = CreateCommand(con, cmdText, cmdTyp, params, timeoutVal)
        Return work(cmd)
      End Using
    Catch ex As Exception
      Throw New Exception(ex.Message & Environment.NewLine & cmdText, ex)
    Finally
      CloseConnection(con)
    End Try
  End Function

  Private Shared Function NewParams(ParamArray nameValues() As Object) As List(Of IDatabase.DataParameter)
    Dim list As New List(Of IDatabase.DataParameter)
    For i As Integer = 0 To nameValues.Length - 2 Step 2
      list.Add(New IDatabase.DataParameter(CStr(nameValues(i)), nameValues(i + 1)))
    Next
    Return list
  End Function

#End Region

#Region "Database"

  ''' <summary>
  ''' Asks the server (without a database in the connection) whether the database exists.
  ''' </summary>
  Public Function DataBaseExists(databaseName As String) As Boolean Implements IDatabase.DataBaseExists
    Using con = _dbSettings.SqlServerConnection
      con.Open()
      Using cmd As New SqlCommand("SELECT COUNT(*) FROM sys.databases WHERE name = @name", con)
        cmd.Parameters.AddWithValue("@name", databaseName)
        Return CInt(cmd.ExecuteScalar()) > 0
      End Using
    End Using
  End Function

  Public Sub CreateDataBase(databaseName As String) Implements IDatabase.CreateDataBase
    ExecuteOnServer("CREATE DATABASE " & QuoteName(databaseName))
  End Sub

  Public Sub DropDatabase(databaseName As String)
    ExecuteOnServer("DROP DATABASE " & QuoteName(databaseName))
  End Sub

  Private Sub ExecuteOnServer(cmdText As String)
    Using con = _dbSettings.SqlServerConnection
      con.Open()
      Using cmd As New SqlCommand(cmdText, con)
        cmd.ExecuteNonQuery()
      End Using
    End Using
  End Sub

#End Region

#Region "Select"

  Public Function GetSelectAllQuery(tableName As String, schema As String) As String
    Return "SELECT * FROM " & HandleTableName(schema, tableName)
  End Function

  Public Function GetDataTable(tableName As String) As DataTable Implements IDatabase.GetDataTable
    Return GetDataTable(tableName, "")
  End Function

  Public Function GetDataTable(tableName As String, query As String, Optional addKey As Boolean = True) As DataTable Implements IDatabase.GetDataTable
    Return GetDataTable(tableName, query, CommandType.Text, Nothing, addKey)
  End Function

  ''' <summary>
  ''' An empty command text selects the whole table. The result carries tableName, which
  ''' UpdateDataTable uses to build its SELECT.
  ''' </summary>
  Public Function GetDataTable(tableName As String, cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter), Optional addKey As Boolean = True) As DataTable Implements IDatabase.GetDataTable
    If cmdText.IsEmpty Then cmdText = GetSelectAllQuery(tableName, "")
    Return Run(cmdText, cmdTyp, params, Nothing,
               Function(cmd)
                 Using da As New SqlDataAdapter(cmd)
                   If addKey Then da.MissingSchemaAction = MissingSchemaAction.AddWithKey
                   Dim dt As New DataTable
                   da.Fill(dt)
                   dt.TableName = tableName
                   Return dt
                 End Using
               End Function)
  End Function

  Public Function GetList(query As String) As List(Of String) Implements IDatabase.GetList
    Return GetList(query, CommandType.Text, Nothing)
  End Function

  ''' <summary>
  ''' The first column of every row, null values skipped.
  ''' </summary>
  Public Function GetList(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As List(Of String) Implements IDatabase.GetList
    Return GetEnumerable(cmdText, cmdTyp, params).Select(Function(o) o.ToString()).ToList()
  End Function

  Public Function GetEnumerable(query As String) As IEnumerable(Of Object) Implements IDatabase.GetEnumerable
    Return GetEnumerable(query, CommandType.Text, Nothing)
  End Function

  Public Function GetEnumerable(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As IEnumerable(Of Object)
    Return Run(cmdText, cmdTyp, params, Nothing,
               Function(cmd)
                 Dim result As New List(Of Object)
                 Using rd = cmd.ExecuteReader()
                   While rd.Read()
                     If Not rd.IsDBNull(0) Then result.Add(rd(0))
                   End While
                 End Using
                 Return result
               End Function)
  End Function

  Public Function ExecuteScalar(query As String) As Object Implements IDatabase.ExecuteScalar
    Return ExecuteScalar(query, CommandType.Text, Nothing)
  End Function

  Public Function ExecuteScalar(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As Object Implements IDatabase.ExecuteScalar
    Return Run(cmdText, cmdTyp, params, Nothing, Function(cmd) cmd.ExecuteScalar())
  End Function

  Public Function ExecuteNonQuery(query As String) As Integer Implements IDatabase.ExecuteNonQuery
    Return ExecuteNonQuery(query, CommandType.Text, Nothing, Nothing)
  End Function

  Public Function ExecuteNonQuery(cmdText As String, cmdTyp As CommandType, params As List(Of IDatabase.DataParameter)) As Integer Implements IDatabase.ExecuteNonQuery
    Return ExecuteNonQuery(cmdText, cmdTyp, Nothing, params)
  End Function

  Public Function ExecuteNonQuery(cmdText As String, cmdTyp As CommandType, timeoutVal As Integer?, params As List(Of IDatabase.DataParameter)) As Integer Implements IDatabase.ExecuteNonQuery
    Return Run(cmdText, cmdTyp, params, timeoutVal, Function(cmd) cmd.ExecuteNonQuery())
  End Function

#End Region

#Region "Update"

  Public Function UpdateDataTable(dt As DataTable) As Boolean Implements IDatabase.UpdateDataTable
    Return UpdateDataTable(dt, "")
  End Function

  ''' <summary>
  ''' The command builder derives INSERT, UPDATE and DELETE from SELECT * of dt.TableName, which
  ''' needs the table's primary key.
  ''' </summary>
  Public Function UpdateDataTable(dt As DataTable, schema As String) As Boolean
    Return Run(GetSelectAllQuery(dt.TableName, schema), CommandType.Text, Nothing, Nothing,
               Function(cmd)
                 Using da As New SqlDataAdapter(cmd) With {.MissingSchemaAction = MissingSchemaAction.AddWithKey},
                       cb As New SqlCommandBuilder(da) With {.QuotePrefix = "[", .QuoteSuffix = "]"}
                   da.Update(dt)
                   dt.AcceptChanges()
                   Return True
                 End Using
               End Function)
  End Function

  ''' <summary>
  ''' Parent tables before child tables, then every table that still has changes.
  ''' </summary>
  Public Function UpdateDataSet(ds As DataSet) As Boolean Implements IDatabase.UpdateDataSet
    For Each rel As DataRelation In ds.Relations
      UpdateDataTable(rel.ParentTable)
      UpdateDataTable(rel.ChildTable)
    Next
    If ds.GetChanges() IsNot Nothing Then
      For Each dt As DataTable In ds.Tables
        UpdateDataTable(dt)
      Next
    End If
    Return True
  End Function

#End Region

#Region "Tables & Columns"

  Private Function GetTableTypeName(tableName As String, schema As String) As String
    Return ObjectExtensions.ConvertToString(ExecuteScalar("SELECT TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @table AND TABLE_SCHEMA = @schema", CommandType.Text,
                                                        NewParams("@table", tableName, "@schema", GetSchema(schema))), "")
  End Function

  Public Function TableExists(tableName As String, Optional schema As String = "") As Boolean Implements IDatabase.TableExists
    Return GetTableTypeName(tableName, schema).IsNotEmpty
  End Function

  Public Function GetTableType(tableName As String, Optional schema As String = "") As DbTableType
    Return New SqlTable With {.TableTypeName = GetTableTypeName(tableName, schema)}.TableType
  End Function

  Public Function GetTableTypeDescription(tableName As String, Optional schema As String = "") As String Implements IDatabase.GetTableTypeDescription
    Return New SqlTable With {.TableTypeName = GetTableTypeName(tableName, schema)}.TableTypeDescription
  End Function

  ''' <summary>
  ''' Tables and views of one schema, or of all schemas when schema is empty.
  ''' </summary>
  Public Function GetTables(Optional schema As String = "") As IEnumerable(Of ITable) Implements IDatabase.GetTables
    Dim dt = GetDataTable("TABLES", "SELECT TABLE_NAME, TABLE_SCHEMA, TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES WHERE @schema = '' OR TABLE_SCHEMA = @schema ORDER BY TABLE_NAME",
                          CommandType.Text, NewParams("@schema", If(schema, "")), False)
    Return (From r As DataRow In dt.Rows
            Select New SqlTable With {.Name = CStr(r("TABLE_NAME")), .Schema = CStr(r("TABLE_SCHEMA")), .TableTypeName = CStr(r("TABLE_TYPE"))}).
            Cast(Of ITable).ToList()
  End Function

  Public Function GetColumns(tableName As String, Optional schema As String = "") As IEnumerable(Of IColumn) Implements IDatabase.GetColumns
    Dim dt = GetDataTable("COLUMNS", "SELECT COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @table AND TABLE_SCHEMA = @schema ORDER BY ORDINAL_POSITION",
                          CommandType.Text, NewParams("@table", tableName, "@schema", GetSchema(schema)), False)
    Dim keys = GetPrimaryKeyColumnNames(tableName, schema)
    Dim order As Integer = 0
    Dim result As New List(Of IColumn)
    For Each r As DataRow In dt.Rows
      Dim name = CStr(r("COLUMN_NAME"))
      Dim col As New SqlColumn(name) With {.DataType = CStr(r("DATA_TYPE")), .IsPrimaryKey = keys.Contains(name), .DefaultOrder = order}
      col.DataTypeLength = ObjectExtensions.ConvertToInt(If(r.IsNull("CHARACTER_MAXIMUM_LENGTH"), r("NUMERIC_PRECISION"), r("CHARACTER_MAXIMUM_LENGTH")), 0)
      col.DataTypeDecimalplaces = ObjectExtensions.ConvertToInt(r("NUMERIC_SCALE"), 0)
      result.Add(col)
      order += 1
    Next
    Return result
  End Function

  Public Function GetColumnList(tableName As String, Optional schema As String = "") As List(Of String) Implements IDatabase.GetColumnList
    Return GetColumns(tableName, schema).Select(Function(c) c.Name).ToList()
  End Function

  Public Function ColumnExists(tableName As String, columnName As String, Optional schema As String = "") As Boolean Implements IDatabase.ColumnExists
    Return GetColumnList(tableName, schema).Any(Function(c) c.Equals(columnName, StringComparison.OrdinalIgnoreCase))
  End Function

  ''' <summary>
  ''' Column metadata of the table without reading rows (CommandBehavior.SchemaOnly).
  ''' </summary>
  Public Function GetSchemaTable(tableName As String, Optional schema As String = "") As DataTable Implements IDatabase.GetSchemaTable
    Return Run(GetSelectAllQuery(tableName, schema), CommandType.Text, Nothing, Nothing,
               Function(cmd)
                 Using rd = cmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                   Return rd.GetSchemaTable()
                 End Using
               End Function)
  End Function

  ''' <summary>
  ''' The .NET type name of the column, e.g. "System.Int32".
  ''' </summary>
  Public Function GetColumnDataType(tableName As String, columnName As String, Optional schema As String = "") As String Implements IDatabase.GetColumnDataType
    Dim row = GetSchemaTable(tableName, schema).Rows.Cast(Of DataRow).FirstOrDefault(Function(r) CStr(r("ColumnName")).Equals(columnName, StringComparison.OrdinalIgnoreCase))
    If row Is Nothing Then Throw New Exception("Die Spalte " & columnName & " ist nicht vorhanden.")
    Return DirectCast(row("DataType"), Type).FullName
  End Function

  Public Function GetTableInfo(tableName As String, Optional schema As String = "") As ITableInfo Implements IDatabase.GetTableInfo
    Dim ti As New DataTools.TableInfo With {.TableName = tableName, .TableSchema = schema}
    Dim pos As Integer = 0
    For Each r As DataRow In GetSchemaTable(tableName, schema).Rows
      Dim ci As New DataTools.ColumnInfo With {
        .ColumnName = CStr(r("ColumnName")),
        .AllowNull = CBool(r("AllowDBNull")),
        .AutoValue = CBool(r("IsAutoIncrement")),
        .ColumnSize = CInt(r("ColumnSize")),
        .DataTypeFullName = DirectCast(r("DataType"), Type).FullName,
        .Position = pos}
      ' Decimal keeps precision and scale, the form GetColumnCommand writes back.
      If ci.DataTypeFullName = GetType(Decimal).FullName Then
        ci.ColumnSize = CInt(r("NumericPrecision"))
        ci.ColumnDecimalPlaces = CInt(r("NumericScale"))
      End If
      ti.ColumnInfos.Add(ci)
      pos += 1
    Next
    Return ti
  End Function

  Public Function GetTableSize(tableName As String, Optional schema As String = "") As String Implements IDatabase.GetTableSize
    Return String.Format("{0} KB", ExecuteScalar("SELECT SUM(reserved_page_count) * 8 FROM sys.dm_db_partition_stats WHERE object_id = OBJECT_ID(@name)", CommandType.Text,
                                                 NewParams("@name", HandleTableName(schema, tableName))))
  End Function

#End Region

#Region "Transaction"

  Public Sub BeginTransaction() Implements IDatabase.BeginTransaction
    If HasTransaction Then Throw New NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!")
    _transaction = OpenConnection().BeginTransaction()
  End Sub

  Public Sub CommitTransaction() Implements IDatabase.CommitTransaction
    EndTransaction(True)
  End Sub

  Public Sub RollbackTransaction() Implements IDatabase.RollbackTransaction
    EndTransaction(False)
  End Sub

  Private Sub EndTransaction(commit As Boolean)
    If _transaction Is Nothing Then Exit Sub
    Dim con = _transaction.Connection
    If commit Then _transaction.Commit() Else _transaction.Rollback()
    _transaction = Nothing
    con?.Close()
  End Sub

#End Region

#Region "Structure"

  Public Sub CreateTable(tableInfo As ITableInfo) Implements IDatabase.CreateTable
    Dim cols = tableInfo.ColumnInfos.Select(Function(c) GetColumnCommand(c)).ToList()
    ExecuteNonQuery(String.Format("CREATE TABLE {0} ({1})", HandleTableName(tableInfo.TableSchema, tableInfo.TableName), String.Join(", ", cols)))
  End Sub

  Public Sub CreateTable(table As DataTable) Implements IDatabase.CreateTable
    CreateTable(table, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToList())
  End Sub

  ''' <summary>
  ''' Only the columns named in colList are created; each one found is removed from colList.
  ''' </summary>
  Public Sub CreateTable(table As DataTable, ByRef colList As List(Of String)) Implements IDatabase.CreateTable
    Dim ti As New DataTools.TableInfo With {.TableName = table.TableName}
    For Each col As DataColumn In table.Columns
      If colList.Remove(col.ColumnName) Then
        ti.ColumnInfos.Add(New DataTools.ColumnInfo With {.ColumnName = col.ColumnName, .AllowNull = col.AllowDBNull, .AutoValue = col.AutoIncrement,
                           .ColumnSize = col.MaxLength, .DataTypeFullName = col.DataType.FullName, .Position = col.Ordinal})
      End If
    Next
    CreateTable(ti)
  End Sub

  ''' <summary>
  ''' Creates the table from the DataTable's columns and primary key, then inserts its rows.
  ''' </summary>
  Public Function CreateTableFromDatatableWithContent(dataTable As DataTable, tableName As String, Optional tableSchema As String = "") As Boolean
    Dim created As Boolean = Run(SqlTableCreator.GetCreateFromDataTableSql(tableName, GetSchema(tableSchema), dataTable), CommandType.Text, Nothing, Nothing,
                                 Function(cmd) cmd.ExecuteNonQuery() <> 0)
    Dim dt = GetDataTable(tableName, GetSelectAllQuery(tableName, tableSchema))
    For Each row As DataRow In dataTable.Rows
      If row.RowState = DataRowState.Unchanged Then row.SetAdded()
      dt.ImportRow(row)
    Next
    UpdateDataTable(dt, tableSchema)
    Return created
  End Function

  Public Sub DropTable(tableName As String, Optional schema As String = "") Implements IDatabase.DropTable
    If TableExists(tableName, schema) Then ExecuteNonQuery("DROP TABLE " & HandleTableName(schema, tableName))
  End Sub

  Public Sub AddColumn(tableName As String, columnInfo As IColumnInfo, Optional schema As String = "") Implements IDatabase.AddColumn
    ExecuteNonQuery(String.Format("ALTER TABLE {0} ADD {1}", HandleTableName(schema, tableName), GetColumnCommand(columnInfo)))
  End Sub

  Public Sub DropColumn(tableName As String, columnName As String, Optional schema As String = "") Implements IDatabase.DropColumn
    ExecuteNonQuery(String.Format("ALTER TABLE {0} DROP COLUMN {1}", HandleTableName(schema, tableName), HandleColumnName(columnName)))
  End Sub

  ''' <summary>
  ''' ALTER COLUMN takes no DEFAULT and no IDENTITY, so those parts are left out.
  ''' </summary>
  Public Sub AlterColumn(tableName As String, columnInfo As IColumnInfo, Optional schema As String = "") Implements IDatabase.AlterColumn
    ExecuteNonQuery(String.Format("ALTER TABLE {0} ALTER COLUMN {1}", HandleTableName(schema, tableName), GetColumnCommand(columnInfo, False)))
  End Sub

  ''' <summary>
  ''' Column definition, e.g. "[Name] [nvarchar](50) NULL" or "[ID] [int] IDENTITY(1, 1) NOT NULL".
  ''' </summary>
  Public Function GetColumnCommand(columnInfo As IColumnInfo, Optional withDefault As Boolean = True) As String
    Dim s As New StringBuilder(HandleColumnName(columnInfo.ColumnName))
    s.Append(" ").Append(SqlTableCreator.SqlGetType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces, _dbSettings.Unicode, Nothing))
    If columnInfo.AutoValue AndAlso withDefault Then s.Append(" IDENTITY(1, 1)")
    s.Append(If(columnInfo.AllowNull, " NULL", " NOT NULL"))
    If withDefault AndAlso columnInfo.DefaultValue.IsNotEmpty Then
      s.Append(" DEFAULT ").Append(If(columnInfo.DataTypeFullName = GetType(String).FullName, Hq(columnInfo.DefaultValue), columnInfo.DefaultValue))
    End If
    Return s.ToString()
  End Function

#End Region

#Region "Index & Primary key"

  Public Function GetPrimaryKeyColumnNames(tableName As String, Optional schema As String = "") As List(Of String) Implements IDatabase.GetPrimaryKeyColumnNames
    Return GetList("SELECT k.COLUMN_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS c JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE k ON k.CONSTRAINT_NAME = c.CONSTRAINT_NAME AND k.TABLE_SCHEMA = c.TABLE_SCHEMA " &
                   "WHERE c.CONSTRAINT_TYPE = 'PRIMARY KEY' AND c.TABLE_NAME = @table AND c.TABLE_SCHEMA = @schema ORDER BY k.ORDINAL_POSITION", CommandType.Text,
                   NewParams("@table", tableName, "@schema", GetSchema(schema)))
  End Function

  Public Function GetPrimaryKeyColumnNames(indexInfo As IIndexInfo) As List(Of String) Implements IDatabase.GetPrimaryKeyColumnNames
    Return GetPrimaryKeyColumnNames(indexInfo.TableName, indexInfo.TableSchema)
  End Function

  Public Function IndexExists(indexInfo As IIndexInfo) As Boolean Implements IDatabase.IndexExists
    If indexInfo Is Nothing OrElse indexInfo.IndexName.IsEmpty OrElse indexInfo.TableName.IsEmpty Then Return False
    Return CInt(ExecuteScalar("SELECT COUNT(*) FROM sys.indexes WHERE name = @index AND object_id = OBJECT_ID(@table)", CommandType.Text,
                              NewParams("@index", indexInfo.IndexName, "@table", HandleTableName(indexInfo.TableSchema, indexInfo.TableName)))) > 0
  End Function

  ''' <summary>
  ''' A primary key becomes a constraint, a spatial index a geometry grid over Bounds, any other
  ''' index a (unique, clustered) index.
  ''' </summary>
  Public Sub CreateIndex(indexInfo As IIndexInfo) Implements IDatabase.CreateIndex
    ExecuteNonQuery(GetCreateIndexSql(indexInfo))
  End Sub

  Public Function GetCreateIndexSql(indexInfo As IIndexInfo) As String
    Dim table = HandleTableName(indexInfo.TableSchema, indexInfo.TableName)
    Dim cols = String.Join(", ", indexInfo.ColumnInfos.Select(Function(c) HandleColumnName(c.ColumnName)))
    Dim clustered = If(indexInfo.Clustered, "CLUSTERED", "NONCLUSTERED")
    If indexInfo.PrimaryKey Then
      Return String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} PRIMARY KEY {2} ({3})", table, HandleColumnName(indexInfo.IndexName), clustered, cols)
    ElseIf indexInfo.Spatial Then
      Dim b = indexInfo.Bounds
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE SPATIAL INDEX {0} ON {1} ({2}) USING GEOMETRY_GRID WITH (BOUNDING_BOX = ({3}, {4}, {5}, {6}))",
                           HandleColumnName(indexInfo.IndexName), table, cols, b.MinX, b.MinY, b.MaxX, b.MaxY)
    End If
    Return String.Format("CREATE {0}{1} INDEX {2} ON {3} ({4})", If(indexInfo.Unique, "UNIQUE ", ""), clustered, HandleColumnName(indexInfo.IndexName), table, cols)
  End Function

  Public Sub DropIndex(indexInfo As IIndexInfo) Implements IDatabase.DropIndex
    If Not IndexExists(indexInfo) Then Exit Sub
    Dim table = HandleTableName(indexInfo.TableSchema, indexInfo.TableName)
    If indexInfo.PrimaryKey Then
      ExecuteNonQuery(String.Format("ALTER TABLE {0} DROP CONSTRAINT {1}", table, HandleColumnName(indexInfo.IndexName)))
    Else
      ExecuteNonQuery(String.Format("DROP INDEX {0} ON {1}", HandleColumnName(indexInfo.IndexName), table))
    End If
  End Sub

#End Region

#Region "Relations, Triggers, Views, Procedures, Functions"

  ''' <summary>
  ''' The RelationShipType picks ON UPDATE / ON DELETE CASCADE.
  ''' </summary>
  Public Sub CreateRelationShip(relInfo As IRelationShipInfo) Implements IDatabase.CreateRelationShip
    If RelationShipExists(relInfo) Then Exit Sub
    Dim cascade As String = ""
    Select Case relInfo.RelationShipType
      Case RelationShipType.AktualisierungsWeitergabe : cascade = " ON UPDATE CASCADE"
      Case RelationShipType.LoeschWeitergabe : cascade = " ON DELETE CASCADE"
      Case RelationShipType.LoeschUndAktualisierungsWeitergabe : cascade = " ON UPDATE CASCADE ON DELETE CASCADE"
    End Select
    ExecuteNonQuery(String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} FOREIGN KEY ({2}) REFERENCES {3} ({4}){5}",
                                  HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName), HandleColumnName(relInfo.RelationShipName),
                                  String.Join(", ", relInfo.ForeignKeyColumns.Select(AddressOf HandleColumnName)),
                                  HandleTableName(relInfo.PrimaryKeyTableSchema, relInfo.PrimaryKeyTableName),
                                  String.Join(", ", relInfo.PrimaryKeyColumns.Select(AddressOf HandleColumnName)), cascade))
  End Sub

  Public Sub DropRelationShip(relInfo As IRelationShipInfo) Implements IDatabase.DropRelationShip
    If RelationShipExists(relInfo) Then
      ExecuteNonQuery(String.Format("ALTER TABLE {0} DROP CONSTRAINT {1}", HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName), HandleColumnName(relInfo.RelationShipName)))
    End If
  End Sub

  Public Sub DropRelationShip(relInfos As List(Of IRelationShipInfo)) Implements IDatabase.DropRelationShip
    relInfos.ForEach(AddressOf DropRelationShip)
  End Sub

  Public Function RelationShipExists(relInfo As IRelationShipInfo) As Boolean Implements IDatabase.RelationShipExists
    Return CInt(ExecuteScalar("SELECT COUNT(*) FROM sys.foreign_keys WHERE name = @name", CommandType.Text, NewParams("@name", relInfo.RelationShipName))) > 0
  End Function

  ''' <summary>
  ''' TriggerFunction holds the T-SQL body, run AFTER the operations the TriggerType names.
  ''' </summary>
  Public Sub CreateTrigger(trigInfo As ITriggerInfo) Implements IDatabase.CreateTrigger
    Dim ops As New List(Of String)
    If (trigInfo.TriggerType And TriggerType.Insert) = TriggerType.Insert Then ops.Add("INSERT")
    If (trigInfo.TriggerType And TriggerType.Update) = TriggerType.Update Then ops.Add("UPDATE")
    If (trigInfo.TriggerType And TriggerType.Delete) = TriggerType.Delete Then ops.Add("DELETE")
    If ops.Count = 0 OrElse trigInfo.TriggerFunction.IsEmpty Then Exit Sub
    DropTrigger(trigInfo)
    ExecuteNonQuery(String.Format("CREATE TRIGGER {0} ON {1} AFTER {2} AS {3}", HandleTableName(trigInfo.SchemaName, trigInfo.TriggerName),
                                  HandleTableName(trigInfo.SchemaName, trigInfo.TableName), String.Join(", ", ops), trigInfo.TriggerFunction))
  End Sub

  Public Sub DropTrigger(trigInfo As ITriggerInfo) Implements IDatabase.DropTrigger
    DropObject("TR", "TRIGGER", trigInfo.SchemaName, trigInfo.TriggerName)
  End Sub

  ''' <summary>
  ''' Recreates the view; with SchemaBinding and a PrimaryKey it becomes an indexed view.
  ''' </summary>
  Public Sub CreateView(viewInfo As IViewInfo) Implements IDatabase.CreateView
    If viewInfo.ViewName.IsEmpty OrElse viewInfo.ViewSql.IsEmpty Then Exit Sub
    DropView(viewInfo)
    ExecuteNonQuery(String.Format("CREATE VIEW {0}{1} AS {2}", HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName), If(viewInfo.SchemaBinding, " WITH SCHEMABINDING", ""), viewInfo.ViewSql))
    If viewInfo.SchemaBinding AndAlso viewInfo.PrimaryKey IsNot Nothing Then CreateIndex(viewInfo.PrimaryKey)
  End Sub

  Public Sub DropView(viewInfo As IViewInfo) Implements IDatabase.DropView
    DropObject("V", "VIEW", viewInfo.ViewSchema, viewInfo.ViewName)
  End Sub

  Public Sub CreateStoredProcedure(procInfo As IStoredProcedureInfo) Implements IDatabase.CreateStoredProcedure
    DropStoredProcedure(procInfo)
    ExecuteNonQuery(String.Format("CREATE PROCEDURE {0} {1} AS {2}", HandleTableName(procInfo.Schema, procInfo.Name), procInfo.Params, procInfo.Sql))
  End Sub

  Public Sub DropStoredProcedure(procInfo As IStoredProcedureInfo) Implements IDatabase.DropStoredProcedure
    DropObject("P", "PROCEDURE", procInfo.Schema, procInfo.Name)
  End Sub

  Public Sub CreateFunction(info As IFunctionInfo) Implements IDatabase.CreateFunction
    DropFunction(info)
    ExecuteNonQuery(String.Format("CREATE FUNCTION {0} ({1}) RETURNS {2} AS {3}", HandleTableName(info.Schema, info.Name), info.Params,
                                  SqlTableCreator.SqlGetType(info.ReturnDataTypeFullName, info.ReturnDataTypeColumnSize, info.ReturnDataTypeColumnSize, info.ReturnDataTypeDecimalPlaces, _dbSettings.Unicode, Nothing), info.SQL))
  End Sub

  Public Sub DropFunction(info As IFunctionInfo) Implements IDatabase.DropFunction
    DropObject("FN", "FUNCTION", info.Schema, info.Name)
  End Sub

  ''' <summary>
  ''' Drops the object when OBJECT_ID finds it with the given type (V, P, FN, TR).
  ''' </summary>
  Private Sub DropObject(objectType As String, keyword As String, schema As String, name As String)
    Dim fullName = HandleTableName(schema, name)
    If ObjectExtensions.ConvertToInt(ExecuteScalar("SELECT COUNT(*) FROM sys.objects WHERE object_id = OBJECT_ID(@name) AND RTRIM(type) = @type", CommandType.Text,
                                                   NewParams("@name", fullName, "@type", objectType)), 0) > 0 Then
      ExecuteNonQuery(String.Format("DROP {0} {1}", keyword, fullName))
    End If
  End Sub

#End Region

#Region "Names & Values"

  ''' <summary>
  ''' The schema for a name: the given one, else the user's default schema (dbo for most logins).
  ''' </summary>
  Public Function GetSchema(schema As String) As String
    Return If(schema.IsEmpty, DefaultSchema(), schema)
  End Function

  Public Function DefaultSchema() As String Implements IDatabase.DefaultSchema
    Return ObjectExtensions.ConvertToString(ExecuteScalar("SELECT SCHEMA_NAME()"), "dbo")
  End Function

  ''' <summary>
  ''' The schema holding the table, or the default schema when no table of that name exists.
  ''' </summary>
  Public Function GetSchemaName(tableName As String) As String Implements IDatabase.GetSchemaName
    Return ObjectExtensions.ConvertToString(ExecuteScalar("SELECT TOP 1 TABLE_SCHEMA FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @table", CommandType.Text, NewParams("@table", tableName)), DefaultSchema())
  End Function

  Private Shared Function QuoteName(name As String) As String
    Return "[" & If(name, "").Replace("]", "]]") & "]"
  End Function

  Public Function Hq(value As String) As String Implements IDatabase.Hq
    Return "'" & If(value, "").Replace("'", "''") & "'"
  End Function

  ''' <summary>
  ''' A date literal SQL Server reads the same under every language setting ('yyyyMMdd'); text
  ''' that is no date gives "0".
  ''' </summary>
  Public Function HandleDate(value As String) As String Implements IDatabase.HandleDate
    Try
      Return CDate(value).ToString("\'yyyyMMdd\'")
    Catch ex As Exception
      Return "0"
    End Try
  End Function

  Public Function HandleColumnName(value As String) As String Implements IDatabase.HandleColumnName
    Return QuoteName(value)
  End Function

  Public Function HandleTableName(tableName As String) As String Implements IDatabase.HandleTableName
    Return HandleTableName("", tableName)
  End Function

  ''' <summary>
  ''' [schema].[table]; without a schema only [table], which SQL Server resolves in the user's
  ''' default schema.
  ''' </summary>
  Public Function HandleTableName(schema As String, tableName As String) As String Implements IDatabase.HandleTableName
    Return If(schema.IsEmpty, "", QuoteName(schema) & ".") & QuoteName(tableName)
  End Function

  ''' <summary>
  ''' T-SQL for the expression; unlisted ones are called as a function of the first argument.
  ''' </summary>
  Public Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String Implements IDatabase.GetExpression
    Select Case expression
      Case IGisData.DbExpression.Concat : Return String.Join(" + ", arguments)
      Case IGisData.DbExpression.IsNull : Return String.Format("ISNULL({0}, {1})", arguments(0), arguments(1))
      Case IGisData.DbExpression.ConvertToDate : Return String.Format("CONVERT(datetime, {0})", arguments(0))
      Case IGisData.DbExpression.ConvertToXml : Return String.Format("CONVERT(xml, {0})", arguments(0))
      Case IGisData.DbExpression.ConvertToInt : Return String.Format("CONVERT(int, {0})", arguments(0))
      Case IGisData.DbExpression.ConvertToVarchar : Return String.Format("CONVERT(nvarchar(max), {0})", arguments(0))
      Case IGisData.DbExpression.ConvertWktToGeom : Return String.Format("geometry::STGeomFromText({0}, {1})", arguments(0), If(arguments.Length > 1, arguments(1), "0"))
      Case IGisData.DbExpression.ConvertGeomToWkt : Return String.Format("{0}.STAsText()", arguments(0))
      Case IGisData.DbExpression.Srid : Return String.Format("{0}.STSrid", arguments(0))
      Case IGisData.DbExpression.BoolTrue : Return "1"
      Case IGisData.DbExpression.BoolFalse : Return "0"
      Case Else : Return String.Format("{0}({1})", expression.ToString().ToUpper(), arguments(0))
    End Select
  End Function

  ''' <summary>
  ''' A text value as an SQL literal of the column's type (one schema query per call).
  ''' </summary>
  Public Function CreateSqlValue(tableName As String, colName As String, val As String) As String Implements IDatabase.CreateSqlValue
    Dim typeName As String = GetColumnDataType(tableName, colName)
    Select Case typeName
      Case GetType(String).FullName, GetType(Char).FullName, GetType(Guid).FullName
        Return Hq(val)
      Case GetType(Single).FullName, GetType(Decimal).FullName, GetType(Byte).FullName, GetType(Short).FullName, GetType(Integer).FullName, GetType(Long).FullName, GetType(Double).FullName
        Return If(IsNumeric(val), CDbl(val).ToString(Globalization.CultureInfo.InvariantCulture), "0")
      Case GetType(Boolean).FullName
        Return If(CBool(val), "1", "0")
      Case GetType(DateTime).FullName
        Return HandleDate(val)
      Case Else
        Throw New Exception($"Unbekannter Datentyp {typeName}!")
    End Select
  End Function

#End Region

End Class
