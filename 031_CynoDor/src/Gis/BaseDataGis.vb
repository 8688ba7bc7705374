' Defines the abstract base for GIS data back ends: a data class that runs commands and creates
' selections and temp tables, plus nested base classes for tables, columns, column lists, rows and
' selections. A table object keeps a reference to its owning data object and takes its SQL table
' names from that object's overridable HandleTableName. A column object takes its SQL name from
' the data object's HandleColumnName, and builds queries through its table's GetExpression,
' NameSql and ExecuteScalar. All instances share the TableManager and TempPath held in
' CynoDor.Gis.Globals. Optional members either do nothing or throw NotImplementedException until a
' back end overrides them. The shared RemoveHiddenColumns strips columns hidden by name, name
' ending or data type from a DataTable.
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Gis

Namespace Gis

  ''' <summary>
  ''' Marked serializable. SerializableAttribute is not inherited, so each derived back end must
  ''' carry the attribute itself, and its added fields must be serializable, before a formatter can
  ''' process an instance.
  ''' </summary>
  <Serializable>
  Public MustInherit Class BaseDataGis
    Implements IGisData

    Public Const TmpMultiJoin As String = "tmpMultiJoin"
    Public Const MaxTableNameLength As Integer = 30

    ''' <summary>
    ''' Hidden column names
    ''' </summary>
    Public Shared ReadOnly HiddenColumns As String() = {"mi_style", "sp_geometry", "geom", "geom_deckel", "rowid", "geoloc", "mapinfo_id", "geoloc.sdo_gtype", "geoloc.sdo_srid", "geoloc.sdo_point", "geoloc.sdo_point.x", "geoloc.sdo_point.y", "geoloc.sdo_point.z", "geoloc.sdo_elem_info", "geoloc.sdo_ordinates", "geometry"}
    ''' <summary>
    ''' Hidden column name endings
    ''' </summary>
    Public Shared ReadOnly HiddenColumnsEnd As String() = {".sdo_gtype", ".sdo_srid", ".sdo_point", ".sdo_point.x", ".sdo_point.y", ".sdo_point.z", ".sdo_elem_info", ".sdo_ordinates"}
    ''' <summary>
    ''' Hidden column datatypes
    ''' </summary>
    Public Shared ReadOnly HiddenColumnsDataype As String() = {"xml", "system.xml.linq.xelement", "geometry"}

    ''' <summary>
    ''' Core command runner that each back end supplies. The three-argument Execute overload near
    ''' the end of the class forwards here and drops its baseTable argument.
    ''' </summary>
    Public MustOverride Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean Implements IGisData.Execute

    ''' <summary>
    ''' Returns a single value as a string. The overload that takes a baseTable name forwards here
    ''' and ignores that name.
    ''' </summary>
    Public MustOverride Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String Implements IGisData.ExecuteScalar

    Public MustOverride ReadOnly Property GisId As Integer Implements IGisData.GisId

    Public MustOverride ReadOnly Property GisType As IGis.GisType Implements IGisData.GisType

    Public MustOverride Function CreateSelectionFromTable(ByVal tableName As String, ByVal baseTableName As String) As Boolean Implements IGisData.CreateSelectionFromTable

    Public MustOverride Function CreateSelectionFromTable(ByVal tableName As String, ByVal keyCol As String, ByVal indList As ArrayList) As Boolean Implements IGisData.CreateSelectionFromTable

    ''' <summary>
    ''' The CreateTempTable overloads differ only in how rows and columns of sourceTab are picked:
    ''' link infos, an order clause, a where clause, a row index, a key comparison or a column list.
    ''' Each returns the table object for resultTab, and all of them are left to the back end.
    ''' </summary>
    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As ILink.LinkInfo()) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As ILink.LinkInfo(), ByVal orderBy As String) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As ILink.LinkInfo(), ByVal [where] As String, ByVal orderBy As String) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal index As Integer) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal sqlWhere As String) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As String, ByVal isEqual As Boolean) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String)) As IGisData.ITable Implements IGisData.CreateTempTable

    Public MustOverride Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String), ByVal [where] As String) As IGisData.ITable Implements IGisData.CreateTempTable

    ''' <summary>
    ''' Builds resultTab from sourceTab using a key column/value comparison. Unlike the string-keyed
    ''' CreateTempTable overload, the key value is typed as Object here.
    ''' </summary>
    Public MustOverride Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As Object, ByVal isEqual As Boolean) As IGisData.ITable Implements IGisData.CreateTempTableFromNewRecord

    Public MustOverride Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ParamArray keyValues As KeyValuePair(Of String, Object)()) As IGisData.ITable Implements IGisData.CreateTempTableFromNewRecord

    Public MustOverride Function CreateTempTableFromSelection(ByVal resultTab As String) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection

    Public MustOverride Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal colList As List(Of String)) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection

    Public MustOverride Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal primaryKeyCol As String, ByVal tableType As IGis.TableType) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection

    Public MustOverride Function CreateTempTableFromTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal baseTableName As String) As IGisData.ITable Implements IGisData.CreateTempTableFromTable

    Public MustOverride Function CreateTempTableLink(ByVal sourceTab1 As String, ByVal sourceTab2 As String, ByVal linkCols As IGisData.CreateTempTableLinkCols(), ByVal resultTab As String) As IGisData.ITable Implements IGisData.CreateTempTableLink

    Public MustOverride Function ExportData(ByVal lstTables As List(Of String)) As IEnumerable(Of DataTable) Implements IGisData.ExportData

    Public MustOverride Function GetColumnFromTableFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String, ByVal fromSelTableName As String, ByVal fromBaseTableName As String, ByVal columnName As String, ByVal fkt As String, ByVal linkInfos As ILink.LinkInfo()) As Object Implements IGisData.GetColumnFromTableFunctionTempValue

    Public MustOverride Function GetColumnFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String, ByVal columnName As String, ByVal fkt As String) As Object Implements IGisData.GetColumnFunctionTempValue

    Public MustOverride Function GetDataSet(ByVal lstTables As List(Of String)) As DataSet Implements IGisData.GetDataSet

    Public MustOverride ReadOnly Property KeyColName As String Implements IGisData.KeyColName

    Public MustOverride ReadOnly Property Selection As IGisData.ISelection Implements IGisData.Selection

    Public MustOverride Function Table(ByVal name As String) As IGisData.ITable Implements IGisData.Table

    Public MustOverride Function Table(ByVal name As String, ByVal schema As String) As IGisData.ITable Implements IGisData.Table

    Public MustOverride Sub CloseTempTables() Implements IGisData.CloseTempTables

    ''' <summary>
    ''' Removes hidden columns from DataTable
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <returns>DataTable without hidden columns</returns>
    Public Shared Function RemoveHiddenColumns(ByVal dt As DataTable) As DataTable
      ' The query is materialised with ToList before the loop, so removing columns cannot change
      ' the collection being enumerated. A column matches if its name is listed in HiddenColumns,
      ' or its name ends with an entry of HiddenColumnsEnd, or its data type's full name is one of
      ' GeometryTypeFullNames. For example, "parcel.sdo_gtype" matches by its ending, and "rowid"
      ' matches by exact name.
      For Each c As DataColumn In (From c1 In dt.Columns.Cast(Of Object)() Where CType(c1, DataColumn).ColumnName.IsIn(HiddenColumns) OrElse CType(c1, DataColumn).ColumnName.EndsWithIC(HiddenColumnsEnd) OrElse CType(c1, DataColumn).DataType.ToString.IsIn(CynoDor.Contracts.Data.DataTypeNames.GeometryTypeFullNames)).ToList
        ' A DataColumn that belongs to the primary key cannot be removed from a DataTable. The key
        ' is therefore cleared first.
        If dt.PrimaryKey.Contains(c) Then
          ' The whole key is dropped, not only the hidden column. So a table keyed on "rowid" plus
          ' another column loses its key completely, and the remaining columns are not re-keyed.
          dt.PrimaryKey = Nothing
        End If
        ' Removal changes the caller's table in place, and it also drops any data held in that
        ' column.
        dt.Columns.Remove(c)
      Next
      ' Returns the same instance that was passed in, not a copy. This allows calls to be chained.
      Return dt
    End Function

    ''' <summary>
    ''' Each instance returns the single process-wide manager from Globals. Tables resolved through
    ''' it, as in BaseTableInfo.BaseTable, are therefore shared by every data back end rather than
    ''' held per instance.
    ''' </summary>
    Public ReadOnly Property TableManager As TableManager
      Get
        Return CynoDor.Gis.Globals.TableManager
      End Get
    End Property

    ''' <summary>
    ''' Read from Globals on every access, so all back ends see the same temporary directory.
    ''' </summary>
    Public ReadOnly Property TempPath As String
      Get
        Return CynoDor.Gis.Globals.TempPath
      End Get
    End Property

    ''' <summary>
    ''' Read-only auto-property initialised once to "rowid". That is also an exact entry in
    ''' HiddenColumns, so the row id column is stripped by RemoveHiddenColumns.
    ''' </summary>
    Public ReadOnly Property RowId As String = "rowid" Implements IGisData.RowId

    ''' <summary>
    ''' Overridable, so a back end can report a different default name for its selection table. The
    ''' base value is "Selection".
    ''' </summary>
    Public Overridable ReadOnly Property DefaultSelectionTableName As String = "Selection" Implements IGisData.DefaultSelectionTableName

#Region "protected"

    ''' <summary>
    ''' Protected, so only derived back ends can construct an instance.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Called by BaseTableInfo.NameSql with the table's Schema and UserTableName. Overriding it
    ''' changes how every table is named in generated SQL.
    ''' </summary>
    Protected Overridable Function HandleTableName(ByVal schema As String, ByVal tableName As String) As String
      ' Schema "gis" with table "parcels" gives "gis.parcels". With no schema, only "parcels" is
      ' returned.
      Return If(schema.IsNotEmpty, $"{schema}.{tableName}", tableName)
    End Function

    ''' <summary>
    ''' Provides handling of columnnames which are not allowed as such
    ''' </summary>
    Protected Overridable Function HandleColumnName(ByVal colName As String) As String
      ' The default returns the name unchanged. BaseColumnInfo.NameSql routes every column name
      ' through here, so a back end that must quote or rename reserved column names overrides only
      ' this method.
      Return colName
    End Function

    ''' <summary>
    ''' Handles orderBy clause
    ''' </summary>
    Protected Overridable Function HandleOrderBy(ByVal orderBy As String) As String
      Return orderBy
    End Function

    ''' <summary>
    ''' Renders a database function call from the enum name. Only the first argument is used, and
    ''' any further arguments are ignored.
    ''' </summary>
    Protected Overridable Function GetExpression(ByVal expression As IGisData.DbExpression, ParamArray arguments As String()) As String
      ' For example, DbExpression.Length with argument "area" gives "Length(area)". An empty
      ' arguments array would make arguments(0) throw IndexOutOfRangeException.
      Return $"{expression.ToString}({arguments(0)})"
    End Function

#Region "Implementations"


#Region "BaseSelectionInfo"

    ''' <summary>
    ''' Protected and nested, so only derived back ends can subclass it. It holds the active
    ''' selection exposed through the outer Selection property.
    ''' </summary>
    <Serializable>
    Protected MustInherit Class BaseSelectionInfo
      Implements IGisData.ISelection

      Protected Sub New()
      End Sub

      ''' <summary>
      ''' Copy object into the table 
      ''' </summary>
      ''' <param name="tableName">Target table</param>
      ''' <param name="selectNewRecord">If new record should be selected</param>
      Public Overridable Sub CopyObjectIntoTable(ByVal tableName As String, ByVal selectNewRecord As Boolean) Implements IGisData.ISelection.CopyObjectIntoTable
        ' The base version always throws. A back end that supports copying the selected object
        ' into another table must override it.
        Throw New NotImplementedException("CopyObjectIntoTable")
      End Sub

      Public MustOverride ReadOnly Property BaseTableName As String Implements IGisData.ISelection.BaseTableName
      Public MustOverride ReadOnly Property FirstRowHasObject As Boolean Implements IGisData.ISelection.FirstRowHasObject
      Public MustOverride ReadOnly Property Name As String Implements IGisData.ISelection.Name
      Public MustOverride ReadOnly Property RowCount As Integer Implements IGisData.ISelection.RowCount
      Public MustOverride ReadOnly Property BaseTableType As IGis.TableType Implements IGisData.ISelection.BaseTableType
      Public MustOverride ReadOnly Property Data() As DataTable Implements IGisData.ISelection.Data
      ''' <summary>
      ''' Provides DataTable from selection using specified columns
      ''' </summary>
      ''' <param name="colList">List of columns</param>
      Public MustOverride ReadOnly Property Data(ByVal colList As List(Of String)) As DataTable Implements IGisData.ISelection.Data

      ''' <summary>
      ''' Points the selection at a base table of the given type. The second overload also names the
      ''' selection table.
      ''' </summary>
      Public MustOverride Sub [Set](ByVal tableType As IGis.TableType, ByVal baseTblName As String) Implements IGisData.ISelection.[Set]

      Public MustOverride Sub [Set](ByVal tableType As IGis.TableType, ByVal baseTblName As String, ByVal selectionName As String) Implements IGisData.ISelection.[Set]

      Public MustOverride Sub Close() Implements IGisData.ISelection.Close
    End Class

#End Region


#Region "BaseTableInfo"

    ''' <summary>
    ''' Public base for table objects. Each instance is bound to one BaseDataGis, and naming
    ''' (NameSql) and base-table lookup (BaseTable) go through that object.
    ''' </summary>
    Public MustInherit Class BaseTableInfo
      Implements IGisData.ITable

      ''' <summary>
      ''' The parameter is typed BaseDataGis, not IGisData. This is what lets NameSql and BaseTable
      ''' later DirectCast DataGis back to BaseDataGis without failing.
      ''' </summary>
      Public Sub New(ByVal dataGis As BaseDataGis)
        ' Writes the hidden backing field of the read-only auto-property DataGis. It is set only
        ' here and cannot change afterwards.
        Me._DataGis = dataGis
      End Sub

      Public ReadOnly Property DataGis As IGisData Implements IGisData.ITable.DataGis
      Public ReadOnly Property GisId As Integer Implements IGisData.ITable.GisId
        Get
          ' The table has no id of its own; it reports the id of its owning data object.
          Return Me.DataGis.GisId
        End Get
      End Property

      ''' <summary>
      ''' Replaces the SessionId of current table objects with an empty string
      ''' </summary>
      ''' <param name='s'>Name to be checked</param>
      ''' <param name="sessionId"></param>
      Protected Function CheckName(ByVal s As String, ByVal sessionId As String) As String
        ' An empty name yields an empty string, whatever the sessionId is.
        If s.IsEmpty Then
          Return ""
        End If
        ' This is a quick pre-check. The regex below also needs an underscore directly before the
        ' session id, so "parcelsAB12" with session "ab12" passes this test but is returned
        ' unchanged.
        If s.EndsWithIC(sessionId) Then
          ' Regex.Escape makes any special characters in the session id match literally. The "$"
          ' anchor removes only a trailing occurrence, so "parcels_ab12" with session "AB12"
          ' becomes "parcels".
          Return System.Text.RegularExpressions.Regex.Replace(s, "_" & System.Text.RegularExpressions.Regex.Escape(sessionId) & "$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If
        Return s
      End Function

      Public MustOverride Sub Close() Implements IGisData.ITable.Close

      ''' <summary>
      ''' Returns column object at specified index
      ''' </summary>
      Public MustOverride Function Column(ByVal index As Integer) As IGisData.ITable.IColumn Implements IGisData.ITable.Column
      ''' <summary>
      ''' Returns column object corresponding to specified column name
      ''' </summary>
      Public MustOverride Function Column(ByVal colName As String) As IGisData.ITable.IColumn Implements IGisData.ITable.Column

      Public MustOverride ReadOnly Property Columns As IGisData.ITable.IColumns Implements IGisData.ITable.Columns

      Public MustOverride ReadOnly Property PrimaryKeyColumns As List(Of IGisData.ITable.IColumn) Implements IGisData.ITable.PrimaryKeyColumns

      Public MustOverride ReadOnly Property PrimaryKeyColumn As String Implements IGisData.ITable.PrimaryKeyColumn

      ''' <summary>
      ''' Cleans up column string to have maximal one occurence of a column and no not existing columns
      ''' </summary>
      ''' <param name="columnList"></param>
      Public Function GetCleanedColumnList(ByVal columnList As String) As String Implements IGisData.ITable.GetCleanedColumnList
        ' Tracks zero-based indices already accepted, so each column appears at most once in the
        ' result.
        Dim idList As New List(Of Integer)
        Dim columnListClean As String = ""
        ' The input is a comma-separated list of one-based column numbers. The output is a
        ' semicolon-separated list of column names.
        For Each id In columnList.Split(","c)
          If id.Trim.IsEmpty Then Continue For
          ' Int32.Parse accepts surrounding spaces but throws FormatException on any non-numeric
          ' entry. The subtraction converts to the zero-based index that Column expects.
          Dim nId = Int32.Parse(id) - 1
          ' Only indices of existing columns are recorded. A repeated number that pointed to a
          ' missing column is therefore looked up again, and skipped again.
          If idList.Contains(nId) Then Continue For
          If Column(nId).Exists Then
            idList.Add(nId)
            ' Example: the input "2, 1,2,9" on a table with columns a, b, c builds ";b;a". The
            ' second 2 is a duplicate, and 9 does not exist.
            columnListClean &= ";" & Column(nId).Name
          End If
        Next
        ' Strips the leading separator added by the first append. Input with no valid columns
        ' returns an empty string.
        If columnListClean.Length > 0 Then columnListClean = columnListClean.Remove(0, 1)
        Return columnListClean
      End Function

      ''' <summary>
      ''' The base Commit overloads do nothing. A back end without pending changes can inherit them,
      ''' and one that must write changes overrides them.
      ''' </summary>
      Public Overridable Sub Commit() Implements IGisData.ITable.Commit
      End Sub

      Public Overridable Sub Commit(ByVal path As String) Implements IGisData.ITable.Commit
      End Sub

      Public Overridable Sub Commit(ByVal path As String, ByVal type As String) Implements IGisData.ITable.Commit
      End Sub

      Public Overridable Sub Commit(ByVal interactive As Boolean, ByVal commitAutomatic As IGisData.ITable.CommitAutomatic, ByVal convertObjects As IGisData.ITable.ConvertObjects) Implements IGisData.ITable.Commit
      End Sub

      ''' <summary>
      ''' Provides the CRS of a table
      ''' </summary>
      Public Overridable ReadOnly Property CoordSysEpsgCode As Integer Implements IGisData.ITable.CoordSysEpsgCode
        Get
          ' No coordinate system code is known at this level, so reading this property throws
          ' unless it is overridden.
          Throw New NotImplementedException("CoordSysEpsgCode")
        End Get
      End Property

      Public MustOverride ReadOnly Property CoordSysString As String Implements IGisData.ITable.CoordSysString
      Public MustOverride Sub DeleteAllRows() Implements IGisData.ITable.DeleteAllRows

      ''' <summary>
      ''' This is not part of IGisData.ITable, so callers can reach it only through a BaseTableInfo
      ''' reference.
      ''' </summary>
      Public MustOverride Sub Drop()

      Public MustOverride Sub Export2Mdb(ByVal fileName As String, ByVal tblName As String) Implements IGisData.ITable.Export2Mdb

      ''' <summary>
      ''' ExportCsv, ToXml and ToDataTable throw unless a back end overrides them. Their messages
      ''' name the member that was called.
      ''' </summary>
      Public Overridable Sub ExportCsv(ByVal csvFileName As String) Implements IGisData.ITable.ExportCsv
        Throw New NotImplementedException("TableInfo.ExportCSV(csvFileName)")
      End Sub

      Public Overridable Function ToXml(ByVal columnNames As System.Collections.Generic.List(Of String)) As System.Xml.Linq.XElement Implements IGisData.ITable.ToXml
        Throw New NotImplementedException("TableInfo.ToXml(columnNames)")
      End Function

      Public Overridable Function ToDataTable(ByVal columnNames As List(Of String)) As DataTable Implements IGisData.ITable.ToDataTable
        Throw New NotImplementedException("TableInfo.ToDataTable(columnNames)")
      End Function

      ''' <summary>
      ''' FileName and FilePath default to Nothing, so a back end without file-based tables inherits
      ''' no path.
      ''' </summary>
      Public Overridable ReadOnly Property FileName As String = Nothing Implements IGisData.ITable.FileName

      Public Overridable ReadOnly Property FilePath As String = Nothing Implements IGisData.ITable.FilePath

      ''' <summary>
      ''' Provides value without formatting
      ''' </summary>
      ''' <param name="colName">Colname of value to be retrieved</param>
      ''' <param name="index">Index of row</param>
      Public MustOverride Function GetRawValue(ByVal colName As String, ByVal index As Integer) As Object Implements IGisData.ITable.GetRawValue
      ''' <summary>
      ''' The array overloads convert to a List and delegate to the abstract List overloads. Only
      ''' the List versions need implementing.
      ''' </summary>
      Public Function GetDataTable(ByVal colList As String()) As DataTable Implements IGisData.ITable.GetDataTable
        Return Me.GetDataTable(colList.ToList())
      End Function

      Public Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As String()) As DataTable Implements IGisData.ITable.GetDataTable
        ' The row range is passed through unchanged. Whether the bounds are inclusive depends on
        ' the overriding implementation.
        Return Me.GetDataTable(startRowId, endRowId, colList.ToList())
      End Function

      Public MustOverride Function GetDataTable() As DataTable Implements IGisData.ITable.GetDataTable
      ''' <summary>
      ''' Returns a datatable with the results
      ''' </summary>
      Public MustOverride Function GetDataTable(ByVal colList As List(Of String)) As DataTable Implements IGisData.ITable.GetDataTable
      Public MustOverride Function GetDataTable(ByVal colList As List(Of String), ByVal sqlWhere As String) As DataTable Implements IGisData.ITable.GetDataTable
      Public MustOverride Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer) As DataTable Implements IGisData.ITable.GetDataTable
      Public MustOverride Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As List(Of String)) As DataTable Implements IGisData.ITable.GetDataTable
      ''' <summary>
      ''' Returns a datatable with the results
      ''' </summary>
      Public MustOverride Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As List(Of String), ByVal sqlWhere As String) As DataTable Implements IGisData.ITable.GetDataTable

      ''' <summary>
      ''' Provides max. columns with different values
      ''' </summary>
      ''' <remarks>
      ''' Values should confirm to the database specifc limits, too
      ''' </remarks>
      Public Overridable Function GetMaxSortGroupColumns(ByVal sourceCols As List(Of String)) As List(Of String) Implements IGisData.ITable.GetMaxSortGroupColumns

        ' Picks a leading subset of sourceCols suitable for sort or group clauses. It limits the
        ' count and the summed column width.
        Dim newCols As New List(Of String)
        Dim currLength As Integer = 0

        ' Geometry columns cannot be sorted or grouped on. They are skipped without ending the
        ' loop.
        Dim excludedDataTypes As IGisData.ITable.IColumn.ColDataType() = {IGisData.ITable.IColumn.ColDataType.geometry}

        ' At most the first five requested columns are considered. Any later ones are never
        ' returned.
        For Each sCol In sourceCols.Take(5)

          ' Looked up by name. The result is used without a null check, so every name in
          ' sourceCols is expected to resolve to a column.
          Dim newCol As IGisData.ITable.IColumn = Me.Column(sCol)

          If excludedDataTypes.Contains(newCol.DataTyp) Then Continue For

          Dim colLen As Integer = newCol.Width
          ' Width limit example: widths 100, 100 and 60 give 100, then 200, then 260, which is
          ' over 254. The loop stops with two columns. It uses Exit For, so a later narrower
          ' column is not tried either.
          If currLength + colLen > 254 Then Exit For

          newCols.Add(sCol)
          currLength += colLen

        Next

        Return newCols

      End Function

      ''' <summary>
      ''' Indicates if table has been changed. Returns false for InMemoryGis
      ''' </summary>
      Public Overridable ReadOnly Property HasChanged As Boolean = False Implements IGisData.ITable.HasChanged
      ''' <summary>
      ''' Indicates if rows in table have been deleted. Returns false for InMemoryGis
      ''' </summary>
      Public Overridable ReadOnly Property HasDeletedRows As Boolean = False Implements IGisData.ITable.HasDeletedRows
      ''' <summary>
      ''' Whether the table carries map objects. MakeMappable and RemoveMappable switch this state
      ''' in back ends that support them.
      ''' </summary>
      Public MustOverride ReadOnly Property Mappable As Boolean Implements IGisData.ITable.Mappable

      Public MustOverride ReadOnly Property Name As String Implements IGisData.ITable.Name
      ''' <summary>
      ''' Returns full table name (incl. schema name) - if the associated gis data implementation supports databases
      ''' </summary>
      Public Overridable ReadOnly Property NameSql As String Implements IGisData.ITable.NameSql
        Get
          ' The cast always succeeds because DataGis is only ever set from a BaseDataGis in the
          ' constructor. The owning back end's HandleTableName decides the schema-qualified form.
          Return DirectCast(Me.DataGis, BaseDataGis).HandleTableName(Me.Schema, Me.UserTableName)
        End Get
      End Property

      Public MustOverride ReadOnly Property Open As Boolean Implements IGisData.ITable.Open
      ''' <summary>
      ''' Checks for a table described by params, using the same TableParams type that OpenTable
      ''' consumes.
      ''' </summary>
      Public MustOverride Function TableExists(ByVal params As IGisData.ITable.TableParams) As Boolean Implements IGisData.ITable.TableExists
      Public MustOverride ReadOnly Property Rows As IGisData.ITable.IRows Implements IGisData.ITable.Rows
      ''' <summary>
      ''' Saves Datatable in table
      ''' </summary>
      ''' <param name="dt"></param>
      Public MustOverride Sub SaveDataTable(ByVal dt As DataTable) Implements IGisData.ITable.SaveDataTable
      ''' <summary>
      ''' Saves table as an Access database
      ''' </summary>
      ''' <param name="mdbFile">Name of database</param>
      ''' <param name="tabFile">Name of table</param>
      Public MustOverride Sub SaveAsAccess(ByVal mdbFile As String, ByVal tabFile As String) Implements IGisData.ITable.SaveAsAccess
      ''' <summary>
      ''' Whether the table is temporary. OpenTable maps its isTemporary flag to
      ''' TableParams.AddToTempTabListe.
      ''' </summary>
      Public MustOverride ReadOnly Property Temporary As Boolean Implements IGisData.ITable.Temporary
      Public MustOverride ReadOnly Property UserTableName As String Implements IGisData.ITable.UserTableName

      ''' <summary>
      ''' The table-level Execute and ExecuteScalar are what column helpers such as MaxDataLength
      ''' and GetDataWithLength use to run their SQL.
      ''' </summary>
      Public MustOverride Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean Implements IGisData.ITable.Execute
      Public MustOverride Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String Implements IGisData.ITable.ExecuteScalar


      ''' <summary>
      ''' Used to convert table to mappable
      ''' </summary>
      ''' <param name="baseTableName">Tablename of base table</param>
      ''' <param name="baseTableSchema">Schema of the base table</param>
      Public Overridable Function MakeMappable(ByVal baseTableName As String, ByVal baseTableSchema As String) As Boolean Implements IGisData.ITable.MakeMappable
        ' The name-based MakeMappable throws unless overridden. The ITable overload below funnels
        ' into it.
        Throw New NotImplementedException("MakeMappable")
      End Function
      ''' <summary>
      ''' Used to convert table to mappable
      ''' </summary>
      ''' <param name="baseTable">Base table object</param>
      Public Overridable Function MakeMappable(ByVal baseTable As IGisData.ITable) As Boolean Implements IGisData.ITable.MakeMappable
        ' Takes the name and schema from baseTable, so a back end only has to implement the
        ' name-based overload.
        Return Me.MakeMappable(baseTable.UserTableName, baseTable.Schema)
      End Function
      ''' <summary>
      ''' Converts mappable table into normal table
      ''' </summary>
      Public Overridable Function RemoveMappable() As Boolean Implements IGisData.ITable.RemoveMappable
        Throw New NotImplementedException("RemoveMappable")
      End Function
      ''' <summary>
      ''' Opens a table
      ''' </summary>
      ''' <param name="params">Parameters for table</param>
      Public Overridable Function OpenTable(ByVal params As IGisData.ITable.TableParams) As Boolean Implements IGisData.ITable.OpenTable
        ' Every OpenTable path ends here, so this single override enables all three overloads.
        Throw New NotImplementedException("OpenTable")
      End Function
      ''' <summary>
      ''' Opens a table
      ''' </summary>
      Public Function OpenTable(ByVal tblPath As String, ByVal autoAddMap As Boolean, ByVal isTemporary As Boolean) As Boolean Implements IGisData.ITable.OpenTable
        ' Defaults hide to False and passes on to the four-argument overload.
        Return Me.OpenTable(tblPath, autoAddMap, isTemporary, False)
      End Function
      ''' <summary>
      ''' Opens a table
      ''' </summary>
      Public Function OpenTable(ByVal tblPath As String, ByVal autoAddMap As Boolean, ByVal isTemporary As Boolean, ByVal hide As Boolean) As Boolean Implements IGisData.ITable.OpenTable
        ' Builds a fresh TableParams for each call. Only the fields set below are filled in, and
        ' ReadOnly is always False on this path.
        Dim params As New IGisData.ITable.TableParams
        With params
          .Path = tblPath
          .AddMap = autoAddMap
          ' isTemporary maps to AddToTempTabListe.
          .AddToTempTabListe = isTemporary
          .Hide = hide
          .ReadOnly = False
        End With
        Return Me.OpenTable(params)
      End Function

      ''' <summary>
      ''' Defaults to False. A back end overrides it for tables that must not be written.
      ''' </summary>
      Public Overridable ReadOnly Property [ReadOnly] As Boolean = False Implements IGisData.ITable.[ReadOnly]

      ''' <summary>
      ''' Refreshes the table (closing an opening)
      ''' </summary>
      Public Overridable Sub Refresh() Implements IGisData.ITable.Refresh
      End Sub

      ''' <summary>
      ''' Discards all changes and closes the table
      ''' </summary>
      Public Overridable Sub Rollback() Implements IGisData.ITable.Rollback
      End Sub

      ''' <summary>
      ''' Saves table as DBMS table
      ''' </summary>
      ''' <param name="baseTableName">Tablename of base table</param>
      ''' <param name="destinationTableName">Tablename of the target table</param>
      ''' <param name="dbmsId">Database Id of destination system</param>
      ''' <param name="message">Success message</param>
      Public Overridable Function SaveAsDbmsTable(ByVal baseTableName As String, ByVal destinationTableName As String, ByVal dbmsId As Integer, ByRef message As String) As Boolean Implements IGisData.ITable.SaveAsDbmsTable
        ' Both SaveAsDbmsTable overloads throw unless overridden. The message argument is ByRef so
        ' an implementation can return text to the caller.
        Throw New NotImplementedException("SaveAsDbmsTable")
      End Function

      ''' <summary>
      ''' Saves table as DBMS table
      ''' </summary>
      ''' <param name="tableParams">Table parameter object</param>
      ''' <param name="message">Success message</param>
      Public Overridable Function SaveAsDbmsTable(ByVal tableParams As IGisData.ITable.TableParams, ByRef message As String) As Boolean Implements IGisData.ITable.SaveAsDbmsTable
        Throw New NotImplementedException("SaveAsDbmsTable")
      End Function

      Public Overridable Function SetTable(ByVal setting As IGisData.TableSet, ByVal setOn As Boolean) As Boolean Implements IGisData.ITable.SetTable
        ' The base class supports no table settings, so any SetTable call throws.
        Throw New NotImplementedException("SetTable")
      End Function

      ''' <summary>
      ''' Composite schema for temporary tables
      ''' </summary>
      Public Overridable ReadOnly Property Schema As String = String.Empty Implements IGisData.ITable.Schema

      Public Overridable ReadOnly Property BaseTable As IGisData.ITable Implements IGisData.ITable.BaseTable
        Get
          ' Looks the base table up in the shared TableManager by this table's Name, not by
          ' UserTableName or NameSql.
          Return DirectCast(Me.DataGis, BaseDataGis).TableManager.GetBaseTableInternal(Me.Name)
        End Get
      End Property

      Public MustOverride ReadOnly Property TableType As IGis.TableType Implements IGisData.ITable.TableType

      ''' <summary>
      ''' Executes a update query
      ''' </summary>
      Public Overridable Function RunUpdateCommand(cmd As String, commit As Boolean) As Boolean Implements IGisData.ITable.RunUpdateCommand
        ' RunUpdateCommand and UpdateTableObjectWithFirstSelTabObject throw unless a back end
        ' overrides them.
        Throw New NotImplementedException()
      End Function

      Public Overridable Sub UpdateTableObjectWithFirstSelTabObject(ByVal selectionTableName As String) Implements IGisData.ITable.UpdateTableObjectWithFirstSelTabObject
        Throw New NotImplementedException()
      End Sub


      ''' <summary>
      ''' HandleQuotes and ReplaceQuotes are left to each back end, because the way quotes are
      ''' escaped depends on the SQL dialect.
      ''' </summary>
      Public MustOverride Function HandleQuotes(val As String) As String Implements IGisData.ITable.HandleQuotes

      Public MustOverride Function ReplaceQuotes(sql As String) As String Implements IGisData.ITable.ReplaceQuotes


      ''' <summary>
      ''' The table-level GetExpression is abstract. Column queries such as MaxDataLength go through
      ''' it, not through BaseDataGis.GetExpression.
      ''' </summary>
      Public MustOverride Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments As String()) As String Implements IGisData.ITable.GetExpression


#Region "BaseColumnInfo"
      ''' <summary>
      ''' Public base for column objects. Each holds both its table and the owning data object, so
      ''' it can name itself in SQL and run queries through the table.
      ''' </summary>
      Public MustInherit Class BaseColumnInfo
        Implements IGisData.ITable.IColumn

        Protected ReadOnly BaseDataGis As BaseDataGis
        Protected ReadOnly BaseTableInfo As BaseDataGis.BaseTableInfo

        ''' <summary>
        ''' Both references are stored once here and are read-only afterwards. Table returns the
        ''' stored table object.
        ''' </summary>
        Public Sub New(ByVal table As BaseDataGis.BaseTableInfo, ByVal dataGis As BaseDataGis)
          Me.BaseDataGis = dataGis
          Me.BaseTableInfo = table
        End Sub


        ''' <summary>
        ''' Provides columnname
        ''' </summary>
        Public MustOverride ReadOnly Property Name As String Implements IGisData.ITable.IColumn.Name
        Public Overridable ReadOnly Property NameSql As String Implements IGisData.ITable.IColumn.NameSql
          Get
            ' Delegates to the owning back end's HandleColumnName, so any column-name handling
            ' lives in one place per back end.
            Return Me.BaseDataGis.HandleColumnName(Me.Name)
          End Get
        End Property
        Public Overridable ReadOnly Property FullNameSql As String Implements IGisData.ITable.IColumn.FullNameSql
          Get
            ' Example: a table NameSql of "gis.parcels" with column "area" gives
            ' "gis.parcels.area".
            Return $"{Me.Table.NameSql}.{Me.NameSql}"
          End Get
        End Property
        Public ReadOnly Property Table As IGisData.ITable Implements IGisData.ITable.IColumn.Table
          Get
            Return Me.BaseTableInfo
          End Get
        End Property
        Public MustOverride ReadOnly Property Index As Integer Implements IGisData.ITable.IColumn.Index
        Public MustOverride ReadOnly Property Exists As Boolean Implements IGisData.ITable.IColumn.Exists
        Public MustOverride ReadOnly Property Width As Integer Implements IGisData.ITable.IColumn.Width

        ''' <summary>
        ''' Returns the maximal length for existing values in the column
        ''' </summary>
        Public Overridable ReadOnly Property MaxDataLength As Integer Implements IGisData.ITable.IColumn.MaxDataLength
          Get
            ' Nests two expressions. With the default rendering this is "SELECT Max(Length(col))
            ' FROM table", but the table's override decides the actual function names.
            Dim sqlStr As String =
              $"SELECT {Me.Table.GetExpression(IGisData.DbExpression.Max, Me.Table.GetExpression(IGisData.DbExpression.Length, Me.NameSql))} FROM {Me.Table.NameSql}"
            ' The scalar string is converted with ConvertToInt, passing 0.
            Return Me.Table.ExecuteScalar(sqlStr).ConvertToInt(0)
          End Get
        End Property

        ''' <summary>
        ''' Provides the column value for the first record with the indicated length in the column
        ''' </summary>
        Public Overridable Function GetDataWithLength(ByVal len As Integer) As String Implements IGisData.ITable.IColumn.GetDataWithLength
          ' There is no ORDER BY. When several rows share the length, which row's value comes back
          ' depends on the database.
          Dim sqlStr As String =
            $"SELECT {Me.NameSql} FROM {Me.Table.NameSql} WHERE {Me.Table.GetExpression(IGisData.DbExpression.Length, Me.NameSql)} = {len.ToString()}"
          ' Returns the scalar result as given by the table's ExecuteScalar, without conversion.
          Return Me.Table.ExecuteScalar(sqlStr)
        End Function

        ''' <summary>
        ''' Maps a .NET type's full name, such as "System.Int64", to a ColDataType. System.Int64
        ''' maps to int.
        ''' </summary>
        Protected Function GetColDataTypeMapping(ByVal dataType As String) As IGisData.ITable.IColumn.ColDataType
          Select Case dataType
            ' The Short, Integer, Long and Byte types all collapse to int. Width and sign
            ' differences are lost.
            Case GetType(Short).FullName, GetType(Integer).FullName, GetType(Long).FullName, GetType(Byte).FullName
              Return IGisData.ITable.IColumn.ColDataType.int
            Case GetType(String).FullName
              Return IGisData.ITable.IColumn.ColDataType.char
            Case GetType(Double).FullName
              Return IGisData.ITable.IColumn.ColDataType.float
            Case GetType(Decimal).FullName
              Return IGisData.ITable.IColumn.ColDataType.dec
            Case GetType(DateTime).FullName
              Return IGisData.ITable.IColumn.ColDataType.datetime
            Case GetType(Boolean).FullName
              Return IGisData.ITable.IColumn.ColDataType.bool
            ' Guid columns are treated as character data.
            Case GetType(System.Guid).FullName
              Return IGisData.ITable.IColumn.ColDataType.char
            Case Else
              ' Only the geometry lookup lower-cases the name. The cases above compare the exact
              ' full names.
              If CynoDor.Contracts.Data.DataTypeNames.GeometryTypeFullNames.Contains(dataType.ToLower) Then
                Return IGisData.ITable.IColumn.ColDataType.geometry
              Else
                ' Any other type throws, including System.Single and System.Byte(). So a column
                ' with such a type cannot be mapped to a ColDataType.
                Throw New NotImplementedException($"{dataType.Highlight} nicht implementiert!")
              End If
          End Select
        End Function

        Public MustOverride ReadOnly Property Caption As String Implements IGisData.ITable.IColumn.Caption

        Public MustOverride ReadOnly Property DataTyp As IGisData.ITable.IColumn.ColDataType Implements IGisData.ITable.IColumn.DataTyp

        Public MustOverride ReadOnly Property DecPlaces As Integer Implements IGisData.ITable.IColumn.DecPlaces

        Public MustOverride Function ExecuteScalarAggregateDouble(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Double Implements IGisData.ITable.IColumn.ExecuteScalarAggregateDouble

        Public MustOverride Function ExecuteScalarAggregateInteger(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Integer Implements IGisData.ITable.IColumn.ExecuteScalarAggregateInteger

        Public MustOverride Function ExecuteScalarAggregateLong(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Long Implements IGisData.ITable.IColumn.ExecuteScalarAggregateLong

        Public MustOverride Function ExecuteScalarAggregateString(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As String Implements IGisData.ITable.IColumn.ExecuteScalarAggregateString

        Public MustOverride Function GetAutoValue() As String Implements IGisData.ITable.IColumn.GetAutoValue

        Public MustOverride Function GetValueList() As System.Collections.ArrayList Implements IGisData.ITable.IColumn.GetValueList

        Public MustOverride Function GetMaxValue() As String Implements IGisData.ITable.IColumn.GetMaxValue

        Public MustOverride Function GetMinValue() As String Implements IGisData.ITable.IColumn.GetMinValue

        Public MustOverride ReadOnly Property IsIndexed As Boolean Implements IGisData.ITable.IColumn.IsIndexed

        Public MustOverride Function PrepareFunctionValue(ByVal fkt As String) As String Implements IGisData.ITable.IColumn.PrepareFunctionValue
        Public MustOverride Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo()) As String Implements IGisData.ITable.IColumn.PrepareFunctionValue

        Public MustOverride Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo(), ByVal [dynamic] As Boolean) As String Implements IGisData.ITable.IColumn.PrepareFunctionValue

        Public MustOverride Sub UpdateWithFunction(ByVal fkt As String) Implements IGisData.ITable.IColumn.UpdateWithFunction
        Public MustOverride Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo()) Implements IGisData.ITable.IColumn.UpdateWithFunction
        Public MustOverride Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo(), ByVal [dynamic] As Boolean) Implements IGisData.ITable.IColumn.UpdateWithFunction

        ''' <summary>
        ''' Updates all rows in column with the value of a specified column of a specified referenced table
        ''' </summary>
        Public MustOverride Sub UpdateWithTableColumn(ByVal fromSelTableName As String, ByVal linkInfos As ILink.LinkInfo()) Implements IGisData.ITable.IColumn.UpdateWithTableColumn

        ''' <summary>
        ''' Updates table cell with indicated value
        ''' </summary>
        Public MustOverride Sub UpdateWithValue(ByVal value As String) Implements IGisData.ITable.IColumn.UpdateWithValue

      End Class
#End Region

#Region "BaseColumnsProxy"
      ''' <summary>
      ''' Protected nested base for a table's column collection. It adds columns with type, width
      ''' and decimal places.
      ''' </summary>
      Protected MustInherit Class BaseColumnsInfo
        Implements IGisData.ITable.IColumns

        Protected Sub New()
        End Sub

        Public MustOverride Sub Add(ByVal colName As String, ByVal dataType As IGisData.ITable.IColumn.ColDataType, ByVal width As Integer, ByVal decimalplaces As Integer, ByVal showMsg As Boolean) Implements IGisData.ITable.IColumns.Add
        Public MustOverride ReadOnly Property Count As Integer Implements IGisData.ITable.IColumns.Count
        Public MustOverride Function GetList() As List(Of String) Implements IGisData.ITable.IColumns.GetList
      End Class
#End Region

#Region "BaseRowsInfo"
      ''' <summary>
      ''' Public nested base for a table's row collection. It exposes the count and appends new
      ''' rows.
      ''' </summary>
      Public MustInherit Class BaseRowsInfo
        Implements IGisData.ITable.IRows

        Protected Sub New()
        End Sub

        Public MustOverride ReadOnly Property Table As IGisData.ITable Implements IGisData.ITable.IRows.Table
        Public MustOverride ReadOnly Property Count As Integer Implements IGisData.ITable.IRows.Count

        ''' <summary>
        ''' Appends a row. The flag says whether the new row becomes selected.
        ''' </summary>
        Public MustOverride Sub Add(ByVal selectNewRecord As Boolean) Implements IGisData.ITable.IRows.Add
      End Class
#End Region

    End Class
#End Region

#End Region


    ''' <summary>
    ''' The baseTable argument is not passed on. Unless this is overridden, the result is the same
    ''' as calling the two-argument Execute.
    ''' </summary>
    Public Overridable Function Execute(ByVal command As String, ByVal baseTable As String, Optional ByVal showErrMsg As Boolean = True) As Boolean Implements IGisData.Execute
      Return Me.Execute(command, showErrMsg)
    End Function

    ''' <summary>
    ''' Same pattern as Execute: baseTable is dropped and the call goes to the abstract
    ''' ExecuteScalar.
    ''' </summary>
    Public Overridable Function ExecuteScalar(ByVal command As String, ByVal baseTable As String, Optional ByVal showErrMsg As Boolean = True) As String Implements IGisData.ExecuteScalar
      Return Me.ExecuteScalar(command, showErrMsg)
    End Function

    ''' <summary>
    ''' Both CreateSelectionMiFromTable overloads throw unless a back end overrides them.
    ''' </summary>
    Public Overridable Function CreateSelectionMiFromTable(ByVal tableName As String, ByVal baseTableName As String) As Boolean Implements IGisData.CreateSelectionMiFromTable
      Throw New NotImplementedException
    End Function

    Public Overridable Function CreateSelectionMiFromTable(ByVal tableName As String, ByVal keyCol As String, ByVal indList As ArrayList) As Boolean Implements IGisData.CreateSelectionMiFromTable
      Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' CreateTempTableFromDataTable and CreateTableFromDataTable throw in the base class, so
    ''' creating a table from a DataTable works only on back ends that override them.
    ''' </summary>
    Public Overridable Function CreateTempTableFromDataTable(ByVal resultTab As String, ByVal baseTableName As String, ByVal resultTabDt As DataTable) As IGisData.ITable Implements IGisData.CreateTempTableFromDataTable
      Throw New NotImplementedException("CreateTempTableFromDataTable")
    End Function

    ''' <summary>
    ''' Creates a table from a Datatable
    ''' </summary>
    ''' <param name="resultTab">Name of the new table</param>
    ''' <param name="resultTabDt">Datatable as source for table creation</param>
    Public Overridable Function CreateTableFromDataTable(ByVal resultTab As String, ByVal resultTabDt As DataTable) As IGisData.ITable Implements IGisData.CreateTableFromDataTable
      Throw New NotImplementedException()
    End Function


    ''' <summary>
    ''' Does nothing by default, so copying the selection has no effect on back ends that do not
    ''' override it.
    ''' </summary>
    Public Overridable Sub CopySelection() Implements IGisData.CopySelection
    End Sub

#End Region

  End Class

End Namespace
