' Answers questions about tables in SQL Server, Oracle and PostgreSQL databases through shared
' functions. Each call builds a fresh IDatabase with GetDb from a DatabasePath or TableParams,
' choosing SqlDatabase, OraDatabase or PgDatabase by table type. It then runs one lookup:
' existence, schema, size, type description, columns, view text or the MapInfo geometry column.
' The static arrays hold table, schema, column-type and column-name exclusions, and
' GetFilteredTables applies the table and schema lists. The class implements IDisposable but holds
' no resources, and no database object is kept between calls.
Imports System.Data.Common
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.Oracle
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.Data.SqlServer
Imports CynoDor.Extensions

Public Class DatabaseInfo
  Implements IDisposable

  Public Shared ReadOnly ExcludeDboTables() As String = {"sysdiagrams", "mapinfo_mapcatalog", "raster_columns",
                                                         "raster_overviews", "spatial_ref_sys", "geography_columns",
                                                         "geometry_columns", "debuglog", "errorlog",
                                                         "import_export_log", "gsysversion"}

  Public Shared ReadOnly ExcludeDboTablesPartials() As String = {"_wahl_", "_wakt_"}
  Public Shared ReadOnly ExcludeDboTablesBeginnings() As String = {"tmp", "selectionsql_", "searchresulttmp_", "mdrt_", "refliste_", "verfolgungkanten"}
  Public Shared ReadOnly ExcludeColumnTypes() As String = {"xml", "filestream", "uniqueidentifier"}

  Public Shared ReadOnly ExcludeSearchColumnTypes() As String = {"geometry", "geography", "sdo_geometry",
                                                                 "st_annotation_text", "xml", "filestream"}
  Public Shared ReadOnly ExcludeSearchColumnNames() As String = {"mi_style", "sp_geometry"}
  Public Shared ReadOnly ExcludeFileCardColumnTypes() As String = {"geometry", "geography", "sdo_geometry",
                                                                   "st_annotation_text", "xml", "filestream"}
  Public Shared ReadOnly ExcludeFileCardColumnNames() As String = {"mi_style", "sp_geometry"}
  Public Shared ReadOnly ExcludeSchemaNames() As String = {"information_schema", "pg_catalog"}
  Public Shared ReadOnly DataTypesGeometry() As String = {"geometry", "geography", "sdo_geometry",
                                                          "st_annotation_text"}

  ''' <summary>
  ''' Passed to GetDb only by GetSchemaName, both TableExists overloads and GetViewDefinition. Every
  ''' other call leaves Timeout as the database class sets it.
  ''' </summary>
  Public Const DbTimeout As Integer = 5

  ''' <summary>
  ''' Schemanamen für die übergebene Tabelle bestimmen
  ''' </summary>
  ''' <param name="table"></param>
  ''' <returns></returns>
  Public Shared Function GetSchemaName(table As Table) As String
    ' When the path's type is none of the three that GetDb handles, GetDb returns Nothing and this
    ' call throws NullReferenceException. The same holds for the other wrappers that sit outside a
    ' Try.
    Return GetDb(table.DatabasePath, DbTimeout).GetSchemaName(table.DbName)
  End Function

  ''' <summary>
  ''' Gibt es die Tabelle nach Parametern?
  ''' </summary>
  ''' <param name="tableParams"></param>
  ''' <returns></returns>
  Public Shared Function TableExists(tableParams As IGisData.ITable.TableParams) As Boolean
    Dim db As IDatabase = GetDb(tableParams, DbTimeout)
    Return db.TableExists(tableParams.DbmsTable, tableParams.DbmsSchema)
  End Function

  ''' <summary>
  ''' Gibt es die Tabelle nach Parametern?
  ''' </summary>
  ''' <param name="table"></param>
  ''' <returns></returns>
  Public Shared Function TableExists(table As Table) As Boolean
    Dim db As IDatabase = GetDb(table.DatabasePath, DbTimeout)
    Return db.TableExists(table.DbName, table.Schema)
  End Function

  ''' <summary>
  ''' Bestimmen, ob die übergebene Tabelle Geometrien enthält
  ''' </summary>
  ''' <param name="table"></param>
  ''' <returns></returns>
  Public Shared Function TableIsMappable(table As Table) As Boolean
    Return GetMiGeometryColumn(table).IsNotEmpty
  End Function

  ''' <summary>
  ''' Geometriespalte bestimmen
  ''' </summary>
  ''' <param name="table"></param>
  ''' <returns></returns>
  Public Shared Function GetMiGeometryColumn(table As Table) As String
    Return GetMiGeometryColumn(table.DbName, table.Schema, GetDb(table.DatabasePath))
  End Function

  ''' <summary>
  ''' Errors of any kind, such as a missing mapinfo catalog or a failed connection, are caught and
  ''' become an empty result, so TableIsMappable treats them as not mappable.
  ''' </summary>
  Public Shared Function GetMiGeometryColumn(tableName As String, ByVal schema As String, db As IDatabase) As String
    Try
      ' Without a schema, the database's own schema lookup for the table name fills it in before
      ' the catalog query runs.
      If schema.IsNull Then
        schema = db.GetSchemaName(tableName)
      End If
      ' Both sides of each comparison are wrapped in UPPER, so table and owner match regardless of
      ' case. Both values pass through SqlText first.
      Return db.ExecuteScalar(
        $"SELECT spatialcolumn FROM mapinfo.mapinfo_mapcatalog WHERE UPPER(tablename) = UPPER('{SqlText(tableName)}') AND UPPER(ownername) = UPPER('{SqlText(schema)}')").
        ConvertToString
    Catch
      Return ""
    End Try
  End Function

  Public Shared Function GetViewDefinition(table As Table) As String
    Try
      ' PostgreSQL and SQL Server share the information_schema.views query, while Oracle reads
      ' ALL_VIEWS.text. Other types get an empty string, and any failure is caught into the same
      ' empty result.
      Select Case table.DatabasePath.DatabaseType
        Case IGis.TableType.Postgres, IGis.TableType.SQLServer
          Return GetDb(table.DatabasePath, DbTimeout).ExecuteScalar($"SELECT view_definition FROM information_schema.views WHERE UPPER(table_name) = UPPER('{SqlText(table.DbName)}') AND UPPER(table_schema) = UPPER('{SqlText(table.Schema)}')").ConvertToString
        Case IGis.TableType.Oracle
          Return GetDb(table.DatabasePath, DbTimeout).ExecuteScalar($"SELECT text from ALL_VIEWS WHERE UPPER(view_name) = UPPER('{SqlText(table.DbName)}') AND UPPER(owner) = UPPER('{SqlText(table.Schema)}')").ConvertToString
        Case Else
          Return ""
      End Select
    Catch
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Doubles each single quote so a name can sit inside a quoted SQL literal; for example, tab'le
  ''' becomes tab''le.
  ''' </summary>
  Private Shared Function SqlText(value As String) As String
    If value Is Nothing Then
      Return Nothing
    End If
    Return value.Replace("'", "''")
  End Function

  Public Shared Function GetTables(dbPath As DatabasePath) As IEnumerable(Of ITable)
    Return GetDb(dbPath).GetTables("")
  End Function

  Public Shared Function GetTableSize(table As Table) As String
    Return GetDb(table.DatabasePath).GetTableSize(table.DbName, table.Schema)
  End Function

  Public Shared Function GetTableTypeDescription(table As Table) As String
    Return GetDb(table.DatabasePath).GetTableTypeDescription(table.DbName, table.Schema)
  End Function

  Public Shared Function GetDb(dbPath As DatabasePath, Optional timeout As Integer? = Nothing) As IDatabase
    Return GetDb(dbPath.ToDbSettings, dbPath.DatabaseType, timeout)
  End Function

  Private Shared Function GetDb(tblParams As IGisData.ITable.TableParams, Optional timeout As Integer? = Nothing) As IDatabase
    Return GetDb(tblParams.DbmsConnSettings, tblParams.TableType, timeout)
  End Function

  ''' <summary>
  ''' DirectCast requires the settings object to be the matching settings class or one derived from
  ''' it, otherwise it throws InvalidCastException. A timeout is applied only when one was passed,
  ''' and each call creates a new database object.
  ''' </summary>
  Private Shared Function GetDb(idbsettings As IDbSettings, tabletype As IGis.TableType, timeout As Integer?) As IDatabase
    Select Case tabletype
      Case IGis.TableType.SQLServer
        Dim db As New SqlDatabase(DirectCast(idbsettings, SqlSettings))
        If timeout.HasValue Then
          db.Timeout = timeout.Value
        End If
        Return db
      Case IGis.TableType.Oracle
        Dim db As New OraDatabase(DirectCast(idbsettings, OraSettings))
        If timeout.HasValue Then
          db.Timeout = timeout.Value
        End If
        Return db
      Case IGis.TableType.Postgres
        Dim db As New PgDatabase(DirectCast(idbsettings, PgSettings))
        If timeout.HasValue Then
          db.Timeout = timeout.Value
        End If
        Return db
      Case Else
        Return Nothing
    End Select
  End Function

#Region "IDisposable Support"
  ''' <summary>
  ''' Set after the first Dispose call. No cleanup runs because the class holds nothing to release.
  ''' </summary>
  Private _disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not _disposedValue Then
      If disposing Then
      End If
    End If
    _disposedValue = True
  End Sub

  ' Dieser Code wird von Visual Basic hinzugefügt, um das Objekt richtig zu implementieren. Ändern Sie diesen
  ' Code nicht. Fügen Sie oben in Dispose(disposing As Boolean)-Bereinigungscode ein.
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

  ''' <summary>
  ''' As an iterator, this contacts the database only when enumeration starts, and again on each new
  ''' enumeration. A table is yielded only if all four tests pass: its schema against
  ''' ExcludeSchemaNames, and its name against the exact-name, prefix and substring lists.
  ''' </summary>
  Public Shared Iterator Function GetFilteredTables(dbPath As DatabasePath) As IEnumerable(Of ITable)
    For Each tbl As ITable In GetDb(dbPath).GetTables("")
      If Not tbl.Schema.IsIn(ExcludeSchemaNames) AndAlso Not tbl.Name.IsIn(ExcludeDboTables) AndAlso
         Not tbl.Name.StartsWithIC(ExcludeDboTablesBeginnings) AndAlso Not tbl.Name.ContainsIC(ExcludeDboTablesPartials) Then
        Yield tbl
      End If
    Next
  End Function

  ''' <summary>
  ''' Also deferred, so nothing is queried until the result is enumerated. The columns come in the
  ''' order the database object returns them.
  ''' </summary>
  Public Shared Iterator Function GetColumns(table As Table) As IEnumerable(Of IColumn)
    For Each column As IColumn In GetDb(table.DatabasePath).GetColumns(table.DbName, table.Schema)
      Yield column
    Next
  End Function

End Class
