' Declares the contract for a database access layer. It covers reading query results into
' DataTables, lists or single values, and running commands with or without a list of DataParameter
' name/value pairs. It also covers looking up and changing schema objects (tables, columns,
' indexes, relationships, triggers, views, procedures, functions) and a begin/commit/rollback
' transaction cycle. DbSet exposes the connection settings the implementation works with.
Imports CynoDor.Contracts.Gis
Imports System.Collections.Generic
Imports System.Data

Namespace Data
  Public Interface IDatabase
    ''' <summary>
    ''' Nullable, so a caller can leave the command timeout unset. The four-argument ExecuteNonQuery
    ''' overload takes its own nullable timeout for a single call.
    ''' </summary>
    Property Timeout As Integer?
    ReadOnly Property DbSet As IDbSettings

    ReadOnly Property HasTransaction As Boolean
    Function DatabaseExists(ByVal databaseName As String) As Boolean
    Function GetDataTable(ByVal tableName As String) As DataTable
    ''' <summary>
    ''' addKey defaults to True here and in the parameterized overload, so a caller must pass False
    ''' explicitly to opt out.
    ''' </summary>
    Function GetDataTable(ByVal tableName As String, ByVal query As String, Optional addKey As Boolean = True) As DataTable
    ''' <summary>
    ''' cmdTyp is the System.Data CommandType, so cmdText can be plain SQL text or a stored
    ''' procedure name. The params pairs travel with it.
    ''' </summary>
    Function GetDataTable(ByVal tableName As String, ByVal cmdText As String, ByVal cmdTyp As CommandType, ByVal params As List(Of DataParameter), Optional addKey As Boolean = True) As DataTable
    Function TableExists(ByVal tableName As String, Optional schema As String = "") As Boolean
    Function GetTableTypeDescription(ByVal tableName As String, Optional schema As String = "") As String
    Function GetTables(Optional schema As String = "") As IEnumerable(Of ITable)
    Function GetColumns(tableName As String, Optional schema As String = "") As IEnumerable(Of IColumn)
    Function GetColumnList(ByVal tableName As String, Optional schema As String = "") As List(Of String)
    Function ColumnExists(ByVal tableName As String, ByVal columnName As String, Optional schema As String = "") As Boolean
    Function GetColumnDataType(ByVal tableName As String, ByVal columnName As String, Optional schema As String = "") As String
    Function GetTableInfo(ByVal tableName As String, Optional schema As String = "") As ITableInfo
    Function GetTableSize(tableName As String, Optional schema As String = "") As String


    Function Hq(ByVal value As String) As String
    Function HandleDate(ByVal value As String) As String
    Function HandleColumnName(ByVal value As String) As String
    Function HandleTableName(ByVal tableName As String) As String
    ''' <summary>
    ''' Schema-qualified form of the single-argument overload above. The caller passes the schema
    ''' and table separately.
    ''' </summary>
    Function HandleTableName(ByVal schema As String, ByVal tableName As String) As String
    Function CreateSqlValue(ByVal tableName As String, ByVal colName As String, ByVal val As String) As String

    Function GetSchemaName(ByVal tableName As String) As String

    Function GetSchemaTable(ByVal tableName As String, Optional schema As String = "") As DataTable

    Function GetList(ByVal query As String) As List(Of String)
    ''' <summary>
    ''' Parameterized twin of GetList(query), with the same CommandType and DataParameter rules as
    ''' the GetDataTable overload.
    ''' </summary>
    Function GetList(ByVal cmdText As String, ByVal cmdTyp As CommandType, ByVal params As List(Of DataParameter)) As List(Of String)
    Function GetEnumerable(ByVal query As String) As IEnumerable(Of Object)

    Function ExecuteScalar(ByVal query As String) As Object
    Function ExecuteScalar(ByVal cmdText As String, ByVal cmdTyp As CommandType, ByVal params As List(Of DataParameter)) As Object

    Function ExecuteNonQuery(ByVal query As String) As Integer
    Function ExecuteNonQuery(ByVal cmdText As String, ByVal cmdTyp As CommandType, ByVal params As List(Of DataParameter)) As Integer
    ''' <summary>
    ''' Same as the three-argument overload, plus a per-call nullable timeout placed before the
    ''' parameter list.
    ''' </summary>
    Function ExecuteNonQuery(ByVal cmdText As String, ByVal cmdTyp As CommandType, ByVal timeoutVal As Integer?, ByVal params As List(Of DataParameter)) As Integer

    Function UpdateDataTable(ByVal dt As DataTable) As Boolean
    Function UpdateDataSet(ByVal ds As DataSet) As Boolean

    Sub CreateTable(ByVal tableInfo As ITableInfo)
    Sub CreateTable(ByVal table As DataTable)
    ''' <summary>
    ''' colList is passed ByRef, so the implementation may hand back a different list instance than
    ''' the one the caller passed in.
    ''' </summary>
    Sub CreateTable(ByVal table As DataTable, ByRef colList As List(Of String))
    Sub AddColumn(ByVal tableName As String, ByVal columnInfo As IColumnInfo, Optional schema As String = "")
    Sub DropColumn(ByVal tableName As String, ByVal columnName As String, Optional schema As String = "")
    Sub AlterColumn(ByVal tableName As String, ByVal columnInfo As IColumnInfo, Optional schema As String = "")
    ''' <summary>
    ''' CommitTransaction and RollbackTransaction are declared as the ends of the cycle begun here.
    ''' HasTransaction is the matching read-only state flag.
    ''' </summary>
    Sub BeginTransaction()
    Sub CommitTransaction()
    Sub RollbackTransaction()
    Function GetPrimaryKeyColumnNames(ByVal tableName As String, Optional schema As String = "") As List(Of String)
    ''' <summary>
    ''' Overload that takes the table from an IIndexInfo instead of a name and schema pair.
    ''' </summary>
    Function GetPrimaryKeyColumnNames(ByVal indexInfo As IIndexInfo) As List(Of String)
    Function IndexExists(ByVal indexInfo As IIndexInfo) As Boolean
    Sub CreateIndex(ByVal indexInfo As IIndexInfo)
    Sub DropIndex(ByVal indexInfo As IIndexInfo)
    Sub CreateDatabase(ByVal databaseName As String)
    Sub CreateRelationShip(ByVal relInfo As IRelationShipInfo)
    Sub DropRelationShip(ByVal relInfo As IRelationShipInfo)
    ''' <summary>
    ''' List overload, so several relationships can be dropped in one call.
    ''' </summary>
    Sub DropRelationShip(ByVal relInfos As List(Of IRelationShipInfo))
    Function RelationShipExists(ByVal relInfo As IRelationShipInfo) As Boolean
    Sub CreateTrigger(ByVal trigInfo As ITriggerInfo)
    Sub DropTrigger(ByVal trigInfo As ITriggerInfo)
    Sub CreateView(ByVal viewInfo As IViewInfo)
    Sub DropView(ByVal viewInfo As IViewInfo)
    Sub DropTable(ByVal tableName As String, Optional schema As String = "")
    Function DefaultSchema() As String
    ''' <summary>
    ''' ParamArray lets callers pass the expression arguments as separate strings, or as no strings
    ''' at all.
    ''' </summary>
    Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String
    Sub CreateStoredProcedure(procInfo As IStoredProcedureInfo)
    Sub DropStoredProcedure(procInfo As IStoredProcedureInfo)
    Sub CreateFunction(info As IFunctionInfo)
    Sub DropFunction(info As IFunctionInfo)
    ''' <summary>
    ''' Nested name/value pair used by every parameterized overload. Value is Object so any
    ''' parameter type fits. The empty constructor allows object-initializer syntax.
    ''' </summary>
    Class DataParameter
      Public Property Name As String
      Public Property Value As Object
      Public Sub New()
      End Sub
      Public Sub New(paramName As String, paramValue As Object)
        Name = paramName
        Value = paramValue
      End Sub
    End Class
  End Interface
End Namespace
