Option Explicit On
Option Strict On
Imports System.IO
Imports System.Data
Imports System.Text
Imports CynoDor.Gis.Oracle
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Data.Oracle
Imports CynoDor.Data.DAO
Imports CynoDor.Data.Access
Imports CynoDor.Data.SqlServer
Imports CynoDor.Data.SQLite
Imports CynoDor.Project.Contracts
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports DbTableType = CynoDor.Contracts.Data.DbTableType
Imports IDatabase = CynoDor.Contracts.Data.IDatabase
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable
Imports IColumn = CynoDor.Contracts.Gis.IGisData.ITable.IColumn
Imports IRows = CynoDor.Contracts.Gis.IGisData.ITable.IRows
Imports ISelection = CynoDor.Contracts.Gis.IGisData.ISelection
Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung
Imports CynoDor.Extensions
Imports System.Globalization.CultureInfo
Imports CynoDor.Contracts

Namespace Oracle
Partial Public Class Data : Inherits BaseDataGis
	''' <summary>
	''' Created lazily by the Selection property and then shared by every caller of this Data
	''' instance.
	''' </summary>
	Private _selInfo As SelectionInfo

	''' <summary>
	''' Wraps one table or view by logical name; the physical name, schema, schema table, key
	''' columns and mapping flags are resolved on first use and cached only for the life of this
	''' instance, because Data.Table builds a new TableInfo on every call.
	''' </summary>
	Private Class TableInfo : Inherits BaseTableInfo

		''' <summary>
		''' Lazy caches; each stays Nothing or empty until the property that uses it first runs.
		''' </summary>
		Private _colsInfo As ColumnsInfo
		Private _rowsInfo As RowsInfo
		Private _colInfo As ColumnInfo
		Private _Name As String
		Private _userTableName As String
		''' <summary>
		''' Nullable so that not yet queried differs from False; MakeMappable and RemoveMappable
		''' reset it to Nothing so the catalog is asked again.
		''' </summary>
		Private _mappable As Boolean?
		''' <summary>
		''' An empty value counts as not cached, so for a table without a catalog entry every read
		''' of MappableColumn queries again.
		''' </summary>
		Private _mappableColumn As String
		Private _temporary As Boolean?
		''' <summary>
		''' Column schema from GetSchemaTable; ColumnsInfo.Count and the positional lookup in
		''' ColumnInfo.Name both read its rows.
		''' </summary>
		Private _dtSchema As DataTable

		''' <summary>
		''' Describes one column, identified either by name (Index is then -1) or by its position in
		''' SchemaTable; most properties run a fresh query on each read instead of caching.
		''' </summary>
		Private Class ColumnInfo : Inherits BaseColumnInfo
			Private _Index As Integer
			Private _name As String
			''' <summary>
			''' Per-session view name, e.g. session '1234' gives 'tmpGetFunctionValue_1234', so
			''' sessions with different ids use different helper views.
			''' </summary>
			Private ReadOnly Property TmpPrepareTableName As String
				Get
					Return String.Format("tmpGetFunctionValue_{0}", DbDataGis.SessionId)
				End Get
			End Property
			Private ReadOnly Property DbDataGis As Data
				Get
					Return CType(MyBase.BaseDataGis, Data)
				End Get
			End Property
			Private ReadOnly Property DbTableInfo As Data.TableInfo
				Get
					Return CType(MyBase.BaseTableInfo, Data.TableInfo)
				End Get
			End Property
			Public Sub New(ByVal table As Data.TableInfo, ByVal dataGis As Data)
				MyBase.New(table, dataGis)
			End Sub
			''' <summary>
			''' Index -1 marks a column known by name only; Name then returns the given name instead
			''' of reading SchemaTable.
			''' </summary>
			Public Sub New(ByVal table As Data.TableInfo, ByVal name As String, ByVal dataGis As Data)
				MyBase.New(table, dataGis)
				_name = name
				_Index = -1
			End Sub
			''' <summary>
			''' Only the position is stored; Name looks the name up in SchemaTable row index on
			''' first read.
			''' </summary>
			Public Sub New(ByVal table As Data.TableInfo, ByVal index As Integer, ByVal dataGis As Data)
				MyBase.New(table, dataGis)
				_Index = index
			End Sub
			Public Overrides ReadOnly Property Caption As String
				Get
					Throw New NotImplementedException("ColumnInfo Caption")
				End Get
			End Property
			''' <summary>
			''' Not cached: every read asks the database for the type string and maps it through
			''' GetColDataTypeMapping, so code that tests DataTyp several times issues one query per
			''' test.
			''' </summary>
			Public Overrides ReadOnly Property DataTyp As IColumn.ColDataType
				Get
					Dim dtString As String = DbDataGis.DbObject.GetColumnDataType(Table.UserTableName, Name, Table.Schema)
					Return GetColDataTypeMapping(dtString)
				End Get
			End Property
			''' <summary>
			''' Only Decimal columns get a scale: DATA_SCALE is read from ALL_TAB_COLUMNS using the
			''' name and schema of the table TableManager.GetBaseTable returns for this table. Other
			''' types return 0, and a scale that cannot be converted to an integer gives -1.
			''' </summary>
			Public Overrides ReadOnly Property DecPlaces As Integer
				Get
					Dim decP As Integer = 0
					If DataTyp = IColumn.ColDataType.Decimal Then
						Dim tbl As ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
						Dim sqlCol As String = String.Format("SELECT DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = '{0}' AND OWNER = '{1}' AND COLUMN_NAME = '{2}'", tbl.UserTableName, tbl.Schema, Name)
						decP = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sqlCol), -1)

					End If
					Return decP
				End Get
			End Property
			''' <summary>
			''' Compares against the live column list case-insensitively, so 'name' and 'NAME' both
			''' match.
			''' </summary>
			Public Overrides ReadOnly Property Exists As Boolean
				Get
					Dim colInfoList As List(Of IColumnInfo) = DbDataGis.DbObject.GetTableInfo(Table.UserTableName, Table.Schema).ColumnInfos
					Return colInfoList.Any(Function(ByVal colInfo As IColumnInfo) colInfo.ColumnName.IsEqual(Name, True))
				End Get
			End Property
			Public Overrides ReadOnly Property Index As Integer
				Get
					Return _Index
				End Get
			End Property
			Public Overrides ReadOnly Property IsIndexed As Boolean
				Get
					Throw New NotImplementedException("ColumnInfo Index")
				End Get
			End Property
			''' <summary>
			''' Filled lazily from the ColumnName field of SchemaTable row Index when built by
			''' position. The result is always upper-cased, so TableInfo.Column(colName) reuses its
			''' cached instance only when colName is already in upper case.
			''' </summary>
			Public Overrides ReadOnly Property Name As String
				Get
					If _name Is Nothing Then
						_name = DbTableInfo.SchemaTable.Rows(Index).GetString("ColumnName", "", DataRowVersion.Default, True)
					End If
					Return _name.ToUpper()
				End Get
			End Property
			Public Overrides ReadOnly Property NameSql As String
				Get
					' Passes through Data.HandleColumnName, which defers to
					' OraDatabase.HandleColumnName.
					Return DbDataGis.HandleColumnName(Name)
				End Get
			End Property
			Public Overrides ReadOnly Property FullNameSql As String
				Get
					Return String.Format("{0}.{1}", Table.NameSql, NameSql)
				End Get
			End Property
			''' <summary>
			''' Reads DATA_LENGTH for string columns and DATA_PRECISION for every other type from
			''' ALL_TAB_COLUMNS of the base table, giving -1 when the value cannot be converted; the
			''' DataTyp check costs one more query.
			''' </summary>
			Public Overrides ReadOnly Property Width As Integer
				Get
					Dim ColumnName As String
					Select Case DataTyp
						Case IColumn.ColDataType.String
							ColumnName = "DATA_LENGTH"
						Case Else
							ColumnName = "DATA_PRECISION"
					End Select
					Dim tbl As ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
					Dim sqlCol As String = String.Format("SELECT {0} FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = '{1}' AND OWNER = '{2}' AND COLUMN_NAME = '{3}'", ColumnName, tbl.UserTableName, tbl.Schema, Name)
					Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sqlCol), -1)
				End Get
			End Property
			''' <summary>
			''' The typed aggregate wrappers parse the text of the scalar result, so the value must
			''' render as a number the current culture can parse.
			''' </summary>
			Public Overrides Function ExecuteScalarAggregateDouble(ByVal funktion As IColumn.AggregateFunction) As Double
				Return Double.Parse(ExecuteScalarAggregateObject(funktion).ToString())
			End Function
			Public Overrides Function ExecuteScalarAggregateInteger(ByVal funktion As IColumn.AggregateFunction) As Integer
				Return Integer.Parse(ExecuteScalarAggregateObject(funktion).ToString())
			End Function
			Public Overrides Function ExecuteScalarAggregateLong(ByVal funktion As IColumn.AggregateFunction) As Long
				Return Long.Parse(ExecuteScalarAggregateObject(funktion).ToString())
			End Function
			Public Overrides Function ExecuteScalarAggregateString(ByVal funktion As IColumn.AggregateFunction) As String
				Return ExecuteScalarAggregateObject(funktion).ToString
			End Function
			''' <summary>
			''' String.Format writes the enum member's name, so a member named Sum gives 'SELECT
			''' Sum(COL) FROM T'; the aggregate covers every row of the table or view.
			''' </summary>
			Private Function ExecuteScalarAggregateObject(ByVal funktion As IColumn.AggregateFunction) As Object
				Return DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT {0}({1}) FROM {2}", funktion, NameSql, Table.NameSql))
			End Function
			Private Function CreateTmpPrepareTable() As ITable
				Return CreateTmpPrepareTable(Table.UserTableName)
			End Function

			''' <summary>
			''' Creates a view named after TmpPrepareTableName that selects every row of tblName and
			''' returns the wrapper for that view.
			''' </summary>
			Private Function CreateTmpPrepareTable(ByVal tblName As String) As ITable
				Dim tmpTab As ITable = DbDataGis.Table(TmpPrepareTableName)

				Dim tab As ITable = DbDataGis.Table(tblName)
				DbDataGis.DbObject.CreateView(New ViewInfo With {.ViewName = tmpTab.UserTableName, .ViewSchema = tmpTab.Schema, .ViewSql = String.Format("SELECT * FROM {0}", tab.NameSql)})
				Return tmpTab
			End Function

			''' <summary>
			''' Evaluates fkt into this column for every row of the helper view and returns the
			''' view's logical name so the caller can read the computed values from it.
			''' </summary>
			Public Overrides Function PrepareFunctionValue(ByVal fkt As String) As String
				Dim tmpTable As ITable = CreateTmpPrepareTable()

				DbDataGis.Execute(String.Format("UPDATE {0} SET {1} = {2}", tmpTable.NameSql, NameSql, fkt))
				Return tmpTable.Name
			End Function
			Public Overrides Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo()) As String
				Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
			End Function
			''' <summary>
			''' Builds the helper view over the physical table behind fromTableName, sets this
			''' column in every row of this table to the scalar result of fkt over the view, then
			''' closes the view, which drops it when its name carries the session suffix. fkt must
			''' yield a single value for the subquery to work.
			''' </summary>
			Public Overrides Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo(), ByVal dynamic As Boolean) As String
				Dim tmpTable As ITable = CreateTmpPrepareTable(GetTableName(fromTableName))

				DbDataGis.Execute(String.Format("UPDATE {0} SET {1} = (SELECT {2} FROM {3})",
						  Table.NameSql, NameSql, fkt, tmpTable.NameSql))
				tmpTable.Close()
				Return Table.Name
			End Function
			''' <summary>
			''' Writes through to the base table but only for rows whose key occurs in this table,
			''' so when this is a view over a subset only that subset changes. PrimaryKeyName throws
			''' when the table has no key or a composite one.
			''' </summary>
			Public Overrides Sub UpdateWithFunction(ByVal fkt As String)
				Dim tbl As ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
				Dim keyColumn As ITable.IColumn = Table.Column(DbTableInfo.PrimaryKeyName)

				Dim sql As String = String.Format("UPDATE {0} SET {1} = {2} WHERE {3} IN (SELECT {4} FROM {5})",
												  tbl.NameSql, NameSql, fkt, keyColumn.NameSql, keyColumn.NameSql, Table.NameSql)
				DbDataGis.Execute(sql)
			End Sub
			''' <summary>
			''' A source equal to this table takes the keyed update; any other source goes through
			''' the scalar-subquery form.
			''' </summary>
			Public Overrides Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo())
				If fromTableName = Table.Name Then
					UpdateWithFunction(fkt)
				Else
					UpdateWithFunction(fkt, fromTableName, linkInfos, False)
				End If
			End Sub

			''' <summary>
			''' Sets the column in every row of this table to the single value fkt yields over
			''' fromTableName.
			''' </summary>
			Public Overrides Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos As ILink.LinkInfo(), ByVal dynamic As Boolean)
				Dim fromTab As ITable = DbDataGis.Table(fromTableName)

				Dim updateSel As String = String.Format("UPDATE {0} SET {1} = (SELECT {2} FROM {3})",
					Table.NameSql, NameSql, fkt, fromTab.NameSql)

				DbDataGis.Execute(updateSel)
			End Sub
			''' <summary>
			''' Turns value into a SQL literal by column type and writes it to every row: empty
			''' dates become NULL, dates and strings are quoted by Hq, Double and Decimal are
			''' rewritten with the invariant 'G' format so the decimal mark is a period, e.g. a
			''' converted 2.5 becomes '2.5'. Other types are inserted as given.
			''' </summary>
			Public Overrides Sub UpdateWithValue(ByVal value As String)
				Select Case DataTyp
					Case IColumn.ColDataType.Date
						If value.IsEmpty Then
							value = "NULL"
						Else
							value = DbDataGis.DbObject.Hq(value)
						End If
					Case IColumn.ColDataType.String
						value = DbDataGis.DbObject.Hq(value)
					Case IColumn.ColDataType.[Double]
						value = value.ConvertTo(Of Double)().ToString("G", System.Globalization.NumberFormatInfo.InvariantInfo)
					Case IColumn.ColDataType.Decimal
						value = value.ConvertTo(Of [Decimal])().ToString("G", System.Globalization.NumberFormatInfo.InvariantInfo)
				End Select
				DbDataGis.Execute(String.Format("UPDATE {0} SET {1} = {2}", Table.NameSql, NameSql, value))
			End Sub
			Public Overrides Sub UpdateWithTableColumn(ByVal fromSelTableName As String, ByVal linkInfos As ILink.LinkInfo())
				Throw New NotImplementedException("UpdateWithTableColumn ist für Oracle nicht implementiert")
			End Sub
			Public Overrides Function GetAutoValue() As String
				Try
					' The next value is the maximum plus one, e.g. 41 gives "42". If the maximum
					' cannot be converted, the 0 fallback yields "1".
					Return (DbDataGis.ExecuteScalar(GetAggregateSql(IGisData.DbExpression.Max)).ConvertToInt(0) + 1).ToString()
				Catch
					' On any failure, types whose enum value is at most Double get '1' and all
					' others an empty string.
					Select Case DataTyp
						Case Is <= IColumn.ColDataType.Double
							Return "1"
						Case Else
							Return ""
					End Select
				End Try

			End Function
			''' <summary>
			''' Returns the distinct non-null values sorted, or Nothing rather than an empty list
			''' when there are none; Sort needs the values to be comparable with each other.
			''' </summary>
			Public Overrides Function GetValueList() As ArrayList
				Dim sql As String =
					String.Format(
						"SELECT DISTINCT {0} FROM {1} WHERE NOT {2} IS NULL", NameSql, Table.NameSql, NameSql)
				Dim dt As DataTable = DbDataGis.DbObject.GetDataTable(Table.UserTableName, sql, True)
				Dim rowCount As Integer = dt.Rows.Count
				Dim list As ArrayList
				If rowCount > 0 Then
					list = New ArrayList(rowCount - 1)
					For Each dr As DataRow In dt.AsEnumerable
						list.Add(dr.Item(0))
					Next
					list.Sort()
				Else
					list = Nothing
				End If
				Return list
			End Function
			Public Overrides Function GetMaxValue() As String
				Return DbDataGis.ExecuteScalar(GetAggregateSql(IGisData.DbExpression.Max))
			End Function
			Public Overrides Function GetMinValue() As String
				Return DbDataGis.ExecuteScalar(GetAggregateSql(IGisData.DbExpression.Min))
			End Function
			''' <summary>
			''' Produces 'SELECT &lt;expression&gt; FROM T', where the expression text comes from
			''' OraDatabase.GetExpression through the TableInfo and Data wrappers.
			''' </summary>
			Private Function GetAggregateSql(ByVal aggregateFunction As IGisData.DbExpression) As String

				Return String.Format("SELECT {0} FROM {1}", Table.GetExpression(aggregateFunction, GetColumnQueryForMinMax()), Table.NameSql)
			End Function
			''' <summary>
			''' For string columns the nested TRANSLATE keeps only digits so Min and Max compare
			''' numbers: for 'A12' the inner call maps '1' to a space and drops the other digits,
			''' leaving 'A ', and the outer call removes those characters from 'A12', giving ' 12',
			''' which is trimmed and cast to 12. A value with no digit ends up NULL.
			''' </summary>
			Private Function GetColumnQueryForMinMax() As String
				Dim columnName As String
				If DataTyp = IColumn.ColDataType.String Then
					columnName = String.Format("CAST(TRIM(TRANSLATE({0},TRANSLATE({1}, '1234567890 ', ' ' ), ' ')) AS INT)", NameSql, NameSql)
				Else
					columnName = NameSql
				End If
				Return columnName
			End Function
			''' <summary>
			''' Resolves a logical name to its physical UserTableName through a new TableInfo.
			''' </summary>
			Private Function GetTableName(ByVal tblName As String) As String
				Dim tab As New Data.TableInfo(tblName, DbDataGis)
				If Not tab.IsNotNull Then Return ""
				Return tab.UserTableName
			End Function
		End Class

		''' <summary>
		''' Column list driven by SchemaTable: Count is its row count and GetList walks the
		''' positions through TableInfo.Column(i).
		''' </summary>
		Protected Class ColumnsInfo : Inherits BaseColumnsInfo
			Private _table As Data.TableInfo
			Sub New(ByVal table As Data.TableInfo)
				_table = table
			End Sub
			Public Overrides ReadOnly Property Count As Integer
				Get
					Return _table.SchemaTable.Rows.Count
				End Get
			End Property
			Public Overrides Sub Add(ByVal colName As String, ByVal dataType As IColumn.ColDataType, ByVal width As Integer, ByVal decimalplaces As Integer, ByVal showMsg As Boolean)
				Throw New NotImplementedException("ColumnInfo Add")
			End Sub
			''' <summary>
			''' Leaves out columns whose lower-cased name is in HiddenColumns and every Geometry
			''' column; each DataTyp check is a separate query.
			''' </summary>
			Public Overrides Function GetList() As List(Of String)
				Dim list As New List(Of String)
				For i As Integer = 0 To Count - 1
					Dim col As IColumn = _table.Column(i)
					If (Not HiddenColumns.Contains(col.Name.ToLower())) AndAlso col.DataTyp <> IColumn.ColDataType.Geometry Then list.Add(col.Name)
				Next
				Return list
			End Function
		End Class

		''' <summary>
		''' The row count comes from a COUNT(*) query on each read and is -1 when the result cannot
		''' be converted.
		''' </summary>
		Protected Class RowsInfo : Inherits BaseRowsInfo
			Private _Table As ITable
			Private ReadOnly Property DbDataGis As Data
			Public Sub New(ByVal table As Data.TableInfo, ByVal dataGis As Data)
				_Table = table
				_DbDataGis = dataGis
			End Sub
			Public Overrides ReadOnly Property Count As Integer
				Get
					Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0}", Table.NameSql)), -1)
				End Get
			End Property
			Public Overrides ReadOnly Property Table As ITable
				Get
					Return _Table
				End Get
			End Property
			Public Overrides Sub Add(ByVal selectNewRecord As Boolean)
				Throw New NotImplementedException("Add")
			End Sub
		End Class


		Public Overrides ReadOnly Property Columns As ITable.IColumns
			Get
				If _colsInfo Is Nothing Then
					_colsInfo = New ColumnsInfo(Me)
				End If
				Return _colsInfo
			End Get
		End Property
		''' <summary>
		''' Prefixes the catalog's COORDINATESYSTEM for this table and owner with 'CoordSys ';
		''' without a catalog row the result is just 'CoordSys '.
		''' </summary>
		Public Overrides ReadOnly Property CoordSysString As String
			Get
				Dim key As String = ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar("SELECT COORDINATESYSTEM FROM MAPINFO.MAPINFO_MAPCATALOG Where TABLENAME = '" _
												& UserTableName & "' AND OWNERNAME = '" & Schema & "'"), "")
				Return String.Format("CoordSys {0}", key)
			End Get
		End Property
		''' <summary>
		''' True when the catalog holds at least one row for this table and owner; a non-numeric
		''' count falls back to -1 and so to False.
		''' </summary>
		Public Overrides ReadOnly Property Mappable As Boolean
			Get
				If _mappable Is Nothing Then
					_mappable = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar("SELECT COUNT(*) FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '" _
													& UserTableName & "' AND OWNERNAME = '" & Schema & "'"), -1) > 0
				End If
				Return _mappable.GetValueOrDefault()
			End Get
		End Property
		Public ReadOnly Property MappableColumn As String
			Get
				If _mappableColumn.IsEmpty Then
					_mappableColumn =
						ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT SPATIALCOLUMN FROM MapInfo.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)), "")
				End If
				Return _mappableColumn
			End Get
		End Property
		Public Overrides ReadOnly Property Name As String
			Get
				Return _Name
			End Get
		End Property
		''' <summary>
		''' Base tables that are not temp tables keep their name; anything else gets the session
		''' suffix, e.g. 'RESULT' in session '1234' becomes 'RESULT_1234'. The result is always
		''' upper-cased, the form Oracle stores unquoted names in.
		''' </summary>
		Public Overrides ReadOnly Property UserTableName As String
			Get
				If _userTableName.IsEmpty Then

					If DbDataGis.TableManager.IsBaseTable(Name) AndAlso Not DbDataGis.TableManager.IsTempTable(Name) Then
						_userTableName = Name
					Else
						_userTableName = String.Format("{0}_{1}", Name, DbDataGis.SessionId)
					End If

				End If
				Return _userTableName.ToUpper()
			End Get
		End Property
		''' <summary>
		''' True when a table or view with the physical name exists in Schema.
		''' </summary>
		Public Overrides ReadOnly Property Open As Boolean
			Get
				Return DbDataGis.DbObject.TableExists(UserTableName, Schema)
			End Get
		End Property
		Public Overrides ReadOnly Property Rows As IRows
			Get
				If _rowsInfo Is Nothing Then _rowsInfo = New RowsInfo(Me, DbDataGis)
				Return _rowsInfo
			End Get
		End Property
		''' <summary>
		''' Decided only by the session suffix on UserTableName, compared case-insensitively, and
		''' cached after the first read.
		''' </summary>
		Public Overrides ReadOnly Property Temporary As Boolean
			Get
				If _temporary Is Nothing Then
					_temporary = UserTableName.EndsWithIC(String.Format("_{0}", DbDataGis.SessionId))
				End If
				Return _temporary.Value
			End Get
		End Property
		''' <summary>
		''' Resolution order: the schema given to the constructor, then the one TableManager knows
		''' for the name, then the connection's default schema; upper-cased on return.
		''' </summary>
		Public Overrides ReadOnly Property Schema As String
			Get
				If _schema.IsEmpty Then
					_schema = DbDataGis.TableManager.GetTableSchema(Name)
				End If
				If _schema.IsEmpty Then
					_schema = DbDataGis.DbObject.DefaultSchema()
				End If
				Return _schema.ToUpper()
			End Get
		End Property
		''' <summary>
		''' Fetched once per instance, so a column added to the table later is not seen by this
		''' instance.
		''' </summary>
		Public ReadOnly Property SchemaTable As DataTable
			Get
				If _dtSchema Is Nothing Then
					_dtSchema = DbDataGis.DbObject.GetSchemaTable(UserTableName, Schema)
				End If
				Return _dtSchema
			End Get
		End Property
		Public Overrides ReadOnly Property TableType As CynoDor.Contracts.Gis.IGis.TableType
			Get
				Return Contracts.Gis.IGis.TableType.DbTable
			End Get
		End Property

		''' <summary>
		''' The name goes through CheckName with the session id before it is stored; all physical
		''' naming starts from it.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal dataGis As Data)
			MyBase.New(dataGis)
			_Name = CheckName(name, DbDataGis.SessionId)
		End Sub
		''' <summary>
		''' An empty schema leaves Schema to look it up as if none was given.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal schema As String, ByVal dataGis As Data)
			Me.New(name, dataGis)
			_schema = schema
		End Sub

		''' <summary>
		''' Keeps only the most recently requested column; asking for another name replaces it, so
		''' an earlier result held by a caller stays a separate instance.
		''' </summary>
		Public Overrides Function Column(ByVal colName As String) As IColumn
			If _colInfo Is Nothing OrElse Not _colInfo.Name = colName Then
				_colInfo = New ColumnInfo(Me, colName, DbDataGis)
			End If
			Return _colInfo
		End Function

		''' <summary>
		''' A ColumnInfo built by name has Index -1, so a positional request after a named one
		''' builds a new instance.
		''' </summary>
		Public Overrides Function Column(ByVal index As Integer) As IColumn
			If _colInfo Is Nothing OrElse _colInfo.Index <> index Then
				_colInfo = New ColumnInfo(Me, index, DbDataGis)
			End If
			Return _colInfo
		End Function
		''' <summary>
		''' The short overloads pass -2 for both row ids, meaning no row limit, and ask for the key
		''' column; only the overload with a where clause and no row ids passes False.
		''' </summary>
		Public Overrides Function GetDataTable() As DataTable
			Return GetDataTable(-2, -2, Nothing, "", True)
		End Function
		Public Overrides Function GetDataTable(ByVal colList As List(Of String)) As DataTable
			Return GetDataTable(-2, -2, colList, "", True)
		End Function
		Public Overrides Function GetDataTable(ByVal colList As List(Of String), ByVal sqlWhere As String) As DataTable

			Return GetDataTable(-2, -2, colList, sqlWhere, False)
		End Function
		Public Overrides Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer) As DataTable
			Return GetDataTable(startRowId, endRowId, Nothing, "", True)
		End Function
		Public Overrides Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As List(Of String)) As DataTable
			Return GetDataTable(startRowId, endRowId, colList, "", True)
		End Function

		Public Overrides Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As List(Of String), ByVal sqlWhere As String) As DataTable
			Return GetDataTable(startRowId, endRowId, colList, sqlWhere, True)
		End Function

		''' <summary>
		''' Builds 'SELECT cols FROM table WHERE ...' and post-processes the result. colList entries
		''' containing a double quote are skipped and Nothing is returned if none remain; the
		''' primary key is appended when addKeyCol is set and the list lacks it. startRowId -2 reads
		''' all rows, 0 limits to endRowId rows through ROWNUM, -1 returns only the column layout,
		''' and any other value throws NotSupportedException.
		''' </summary>
		Public Overloads Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As List(Of String), ByVal sqlWhere As String, ByRef addKeyCol As Boolean) As DataTable
			Dim startIndex As Integer
			Dim cols As New List(Of String)
			Dim sqlCols As String
			Dim sqlWhereList As List(Of String)


			If colList.IsNotEmpty Then
				Dim pk As String = PrimaryKeyColumn
				Dim isKeyCol As Boolean = False
				For i As Integer = 0 To colList.Count - 1
					If Not colList(i).Contains("""") Then
						cols.Add(HandleColumnName(colList(i)))
						If colList(i).IsEqual(pk, True) Then isKeyCol = True
					End If
				Next
				If cols.Count = 0 Then Return Nothing
				If Not isKeyCol AndAlso addKeyCol AndAlso pk.IsNotEmpty Then
					cols.Add(HandleColumnName(pk))
				End If
			Else
				cols.Add("*")
			End If
			sqlCols = String.Join(",", cols)

			sqlWhereList = New List(Of String)
			If sqlWhere.IsNotEmpty(True) Then
				sqlWhereList.Add(sqlWhere)
			End If
			' -1 fetches a single row only to get the column layout; the row is cleared after
			' loading.
			If startRowId = -1 Then
				sqlWhereList.Add("ROWNUM = 1")
			ElseIf startRowId = 0 Then
				sqlWhereList.Add(String.Format("ROWNUM <= {0}", endRowId))
			ElseIf startRowId <> -2 Then
				Throw New NotSupportedException(String.Format("GetDataTable mit Startrowid = {0}", startRowId))
			End If
			If sqlWhereList.IsNotEmpty Then
				sqlWhere = String.Format(" WHERE {0} ", String.Join(" AND ", sqlWhereList.ToArray))
			End If
			Dim sql As String = String.Format("SELECT {0} FROM {1}{2}", sqlCols, NameSql, sqlWhere)

			Dim dt As DataTable, isReadOnly As Boolean
			' If loading fails with an ArgumentException as inner exception, it is retried with
			' the last argument False and the result is marked read-only; any other failure
			' propagates.
			Try
				dt = DbDataGis.DbObject.GetDataTable(Me.Name, sql, True)
			Catch ex As Exception
				If ex.InnerException?.GetType Is GetType(ArgumentException) Then
					dt = DbDataGis.DbObject.GetDataTable(Me.Name, sql, False)
					isReadOnly = True
				Else : Throw
				End If
			End Try

			' AcceptChanges after Clear leaves the empty table without pending deletions.
			If startRowId = -1 Then
				dt.Rows.Clear()
				dt.AcceptChanges()
			End If
			' Adds a 1-based row number column: three rows get 1, 2, 3, and since the seed is then
			' the row count plus one, the next row added gets 4. The column is looked up again
			' through KeyColName, which Data returns as RowId.
			Dim dcRowId As New DataColumn With {.ColumnName = DataGis.RowId, .DataType = GetType(Integer), .Caption = DataGis.RowId, .AllowDBNull = False}

			' DataTable bekommt eine Nummerierung
			dt.Columns.Add(dcRowId)
			For rwInd As Integer = 1 To dt.Rows.Count
				dt.Rows(rwInd - 1).Item(DbDataGis.KeyColName) = rwInd
			Next
			startIndex = dt.Rows.Count

			Dim dc As DataColumn = dt.Columns(DbDataGis.KeyColName)
			dc.DefaultValue = Nothing
			dc.AutoIncrement = True
			dc.AutoIncrementSeed = startIndex + 1
			dc.AutoIncrementStep = 1
			dc.ReadOnly = True
			dt.AcceptChanges()
			' Read-only tables, and those loaded through the fallback, get a default view that
			' refuses inserts, edits and deletes.
			If [ReadOnly] OrElse isReadOnly Then
				dt.DefaultView.AllowNew = False
				dt.DefaultView.AllowEdit = False
				dt.DefaultView.AllowDelete = False
			End If
			Return dt
		End Function
		''' <summary>
		''' UpdateDataTable writes to the table named by dt.TableName, so the name is swapped to the
		''' physical name for the call and restored in Finally even when the update throws.
		''' </summary>
		Public Overrides Sub SaveDataTable(ByVal dt As DataTable)
			Dim tableName As String = dt.TableName
			dt.TableName = UserTableName
			Try
				DbDataGis.DbObject.UpdateDataTable(dt, Schema)
			Finally
				'Name in DataTable zurückändern
				dt.TableName = tableName
			End Try
		End Sub
		Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean
			Return DbDataGis.Execute(command, showErrMsg)
		End Function

		Public Overrides Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String
			Return DbDataGis.ExecuteScalar(command, showErrMsg)
		End Function

		''' <summary>
		''' Only temporary objects that still exist are dropped; closing a base table does nothing.
		''' </summary>
		Public Overrides Sub Close()
			If DbDataGis.DbObject.TableExists(UserTableName, Schema) AndAlso Temporary Then Drop()
		End Sub
		''' <summary>
		''' Tables and views need different drop statements; any other object type, or a missing
		''' object, is left alone. Both paths also clear the mapping metadata.
		''' </summary>
		Public Overrides Sub Drop()
			Select Case DbDataGis.DbObject.GetTableType(UserTableName, Schema)
				Case DbTableType.Table
					DropTable()
				Case DbTableType.View
					DropView()
			End Select
		End Sub
		Private Sub DropTable()
			DbDataGis.DbObject.DropTable(UserTableName, Schema)
			RemoveMappable()
		End Sub
		Private Sub DropView()
			DbDataGis.DbObject.DropView(New ViewInfo With {.ViewName = UserTableName, .ViewSchema = Schema})
			RemoveMappable()
		End Sub
		''' <summary>
		''' Copies the table into an Access file: extracts an empty template when the file is
		''' missing, clones the Oracle column definitions minus hidden names and hidden data types,
		''' declares Decimal columns as Double, creates the table, then copies the rows with a
		''' numbered MAPINFO_ID column in front.
		''' </summary>
		Public Overrides Sub Export2Mdb(ByVal filName As String, ByVal tblName As String)
			Dim db As New AccDatabase(New AccSettings(filName))
			If Not IO.File.Exists(filName) Then Resource.ExtractResource("Access2000.mdb", filName)
			Dim accTab As String = Me.UserTableName
			Dim ti As ITableInfo = DbDataGis.DbObject.GetTableInfo(accTab, Schema)
			ti.TableName = tblName
			Dim cols As List(Of IColumnInfo) = ti.ColumnInfos.Where(Function(ByVal c As IColumnInfo) BaseDataGis.HiddenColumns.Contains(c.ColumnName.ToLower()) OrElse
							BaseDataGis.HiddenColumnsDataype.Contains(c.DataTypeFullName.ToLower())).ToList

			If cols.IsNotNull Then
				For Each col As IColumnInfo In cols
					ti.ColumnInfos.Remove(col)
				Next
			End If

			' Decimal columns become Double with size and scale 0 in the target definition.
			cols = ti.ColumnInfos.Where(Function(ByVal c As IColumnInfo) c.DataTypeFullName = GetType(Decimal).FullName).ToList
			If cols.IsNotNull Then
				For Each col As IColumnInfo In cols
					col.DataTypeFullName = GetType(Double).FullName
					col.ColumnSize = 0
					col.ColumnDecimalPlaces = 0
				Next
			End If

			db.CreateTable(ti)
			Dim dt As DataTable = db.GetDataTable(tblName)
			Dim dtSrc As DataTable = GetDataTable(ti.ColumnInfos.ConvertAll(Function(ByVal c As IColumnInfo) c.ColumnName))
			dtSrc = RemoveHiddenColumns(dtSrc, False)
			' MAPINFO_ID is moved to ordinal 0 and numbered 1 to n, e.g. three rows get 1, 2, 3.
			Dim col1 As New DataColumn With {.ColumnName = "MAPINFO_ID", .AutoIncrement = True, .AllowDBNull = False}
			dtSrc.Columns.Add(col1)
			col1.SetOrdinal(0)
			'Auto Increment Ume ID
			For ii As Integer = 0 To dtSrc.Rows.Count - 1
				dtSrc.Rows(ii)(0) = ii + 1
			Next
			dtSrc.AcceptChanges()

			' Values are copied by position: column ii of the Access table takes column ii of
			' dtSrc, so both must have the same column order. Decimal-typed targets get the value
			' converted to Double, 0.0 when conversion fails; a DBNull source leaves that field
			' unset.
			For Each dr As DataRow In dtSrc.Rows
				Dim drNew As DataRow = dt.NewRow
				For ii As Integer = 0 To dt.Columns.Count - 1
					If dt.Columns(ii).DataType.FullName = GetType(Decimal).FullName Then
						If Not dr(ii).Equals(DBNull.Value) Then
							drNew(ii) = ObjectExtensions.ConvertToDouble(dr(ii), 0.0)
						End If
					Else
						drNew(ii) = dr(ii)
					End If

				Next
				dt.Rows.Add(drNew)
			Next
			db.UpdateDataTable(dt)
		End Sub
		''' <summary>
		''' index is 0-based. For the RowId column the answer is index+1 without a query; otherwise
		''' ROWNUM is numbered in a subquery so the row at position index+1 can be picked, e.g.
		''' index 0 reads rnum 1. Any error is logged and gives Nothing.
		''' </summary>
		Public Overrides Function GetRawValue(ByVal colName As String, ByVal index As Integer) As Object
			Dim s As String = ""

			If colName.IsEqual(DataGis.RowId, True) Then

				Return (index + 1).ToString()
			Else
				Try
					Dim tCol As ITable.IColumn = Column(colName)
					s = String.Format(
							 "SELECT {0} FROM (SELECT tbl.{1}, ROWNUM as rnum FROM {2} tbl) WHERE rnum = {3}", tCol.NameSql, colName, NameSql, index + 1)
					Return DbDataGis.DbObject.ExecuteScalar(s).ToString()

				Catch ex As Exception
					Project.Contracts.Globals.Info.Protocol.Write(New Exception(String.Format("Fehler im SQL {0}", s.Highlight), ex))
					Return Nothing
				End Try
			End If
		End Function

		''' <summary>
		''' Deletes any existing file first so Export2Mdb starts from a fresh template.
		''' </summary>
		Public Overrides Sub SaveAsAccess(ByVal mdbFile As String, ByVal tabFile As String)
			File.Delete(mdbFile)
			Export2Mdb(mdbFile, tabFile)
		End Sub
		''' <summary>
		''' Removes every row through this object's SQL name; the table or view itself remains.
		''' </summary>
		Public Overrides Sub DeleteAllRows()
			DbDataGis.Execute(String.Format("DELETE FROM {0}", NameSql))
		End Sub
		''' <summary>
		''' Makes this object drawable by copying the base table's catalog row under this object's
		''' name and owner, plus its SDO geometry metadata. Names longer than 32 characters are
		''' rejected first, and existing entries are removed so repeated calls do not add duplicate
		''' rows. An empty baseTableSchema means baseTableName is resolved to the base table's
		''' physical name and schema.
		''' </summary>
		Public Overrides Function MakeMappable(ByVal baseTableName As String, ByVal baseTableSchema As String) As Boolean
			If UserTableName.Length > 32 Then
				Throw New ArgumentOutOfRangeException("baseTableName", "MakeMappable: Der Tabellenname darf nicht länger als 30 Zeichen sein! " & UserTableName)
			End If

			RemoveMappable()
			If baseTableSchema.IsEmpty Then
				Dim baseTab As ITable = DbDataGis.TableManager.GetBaseTable(baseTableName, True)
				baseTableName = baseTab.UserTableName
				baseTableSchema = baseTab.Schema
			End If

			' INSERT ... SELECT copies every catalog column of the base row and replaces only
			' TABLENAME and OWNERNAME with this object's values; with no base row nothing is
			' inserted.
			Dim sql As String = String.Format(
				"SELECT SPATIALTYPE,'{0}','{1}',SPATIALCOLUMN,DB_X_LL,DB_Y_LL,DB_X_UR,DB_Y_UR,VIEW_X_LL,VIEW_Y_LL,VIEW_X_UR,VIEW_Y_UR,COORDINATESYSTEM,SYMBOL,XCOLUMNNAME,YCOLUMNNAME,RENDITIONTYPE,RENDITIONCOLUMN,RENDITIONTABLE,NUMBER_ROWS FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{2}' AND OWNERNAME = '{3}'",
					UserTableName, Schema, baseTableName, baseTableSchema)
			Dim result As Boolean = (DbDataGis.Execute(
						String.Format(
							"INSERT INTO MAPINFO.MAPINFO_MAPCATALOG (SPATIALTYPE,TABLENAME,OWNERNAME,SPATIALCOLUMN,DB_X_LL,DB_Y_LL,DB_X_UR,DB_Y_UR,VIEW_X_LL,VIEW_Y_LL,VIEW_X_UR,VIEW_Y_UR,COORDINATESYSTEM,SYMBOL,XCOLUMNNAME,YCOLUMNNAME,RENDITIONTYPE,RENDITIONCOLUMN,RENDITIONTABLE,NUMBER_ROWS) ({0})", sql)).ConvertToInt(-1) > 0)

			' USER_SDO_GEOM_METADATA covers only the connected user's objects and has no OWNER
			' column, so the owner is written only when the schema differs from the login user.
			If Schema.IsEqual(DbDataGis.DbObject.DbSet.UserName, True) Then
				DbDataGis.Execute(String.Format("Insert into USER_SDO_GEOM_METADATA (TABLE_NAME, COLUMN_NAME, DIMINFO, SRID) (select '{0}', COLUMN_NAME, DIMINFO, SRID from ALL_SDO_GEOM_METADATA where TABLE_NAME = '{1}' AND OWNER = '{2}')", UserTableName, baseTableName, baseTableSchema))
			Else
				DbDataGis.Execute(String.Format("Insert into ALL_SDO_GEOM_METADATA (TABLE_NAME, COLUMN_NAME, DIMINFO, SRID, OWNER) (select '{0}', COLUMN_NAME, DIMINFO, SRID, '{1}' from ALL_SDO_GEOM_METADATA where TABLE_NAME = '{2}' AND OWNER = '{3}')", UserTableName, Schema, baseTableName, baseTableSchema))
			End If
			' Reset so Mappable and MappableColumn query the catalog again.
			_mappable = Nothing
			_mappableColumn = ""
			Return result
		End Function
		''' <summary>
		''' Deletes only what a count shows to be present, choosing USER_ or ALL_SDO_GEOM_METADATA
		''' the same way as MakeMappable, and returns True in every case that does not throw.
		''' </summary>
		Public Overrides Function RemoveMappable() As Boolean

			Dim sql As String
			If ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)), -1) > 0 Then
				sql = String.Format("DELETE FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)
				DbDataGis.Execute(sql)
			End If
			If ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM ALL_SDO_GEOM_METADATA WHERE TABLE_NAME = '{0}' AND OWNER = '{1}'", UserTableName, Schema)), -1) > 0 Then
				If Schema.IsEqual(DbDataGis.DbObject.DbSet.UserName, True) Then
					DbDataGis.Execute(String.Format("DELETE FROM USER_SDO_GEOM_METADATA WHERE TABLE_NAME = '{0}'", UserTableName))
				Else
					DbDataGis.Execute(String.Format("DELETE FROM ALL_SDO_GEOM_METADATA WHERE TABLE_NAME = '{0}' AND OWNER = '{1}'", UserTableName, Schema))
				End If
			End If
			_mappable = Nothing
			_mappableColumn = ""
			Return True
		End Function
		Public Overrides Function TableExists(ByVal params As ITable.TableParams) As Boolean
			Return DbDataGis.DbObject.TableExists(params.Name, params.DbmsSchema)
		End Function

		''' <summary>
		''' Key column names of BaseTable, queried once per instance.
		''' </summary>
		Private _primaryKeyColumNames As List(Of String)
		Private ReadOnly Property PrimaryKeyColumNames As List(Of String)
			Get
				If _primaryKeyColumNames Is Nothing Then
					_primaryKeyColumNames = DbDataGis.DbObject.GetPrimaryKeyColumnNames(BaseTable.Name, BaseTable.Schema)
				End If
				Return _primaryKeyColumNames
			End Get
		End Property
		Private _primaryKeyColumns As List(Of IColumn)
		''' <summary>
		''' One ColumnInfo per key column, built from PrimaryKeyColumNames in their order.
		''' </summary>
		Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of IColumn)
			Get
				If _primaryKeyColumns Is Nothing Then
					_primaryKeyColumns = PrimaryKeyColumNames.Select(Function(ByVal pk As String) New ColumnInfo(Me, pk, DbDataGis)).Cast(Of IColumn)().ToList()
				End If
				Return _primaryKeyColumns
			End Get
		End Property

		Private _primaryKeyColumn As String
		''' <summary>
		''' First key column name, or an empty string when there is none; an empty cached value is
		''' queried again on the next read.
		''' </summary>
		Public Overrides ReadOnly Property PrimaryKeyColumn As String
			Get
				If _primaryKeyColumn.IsNullOrEmpty Then
					Dim primaryKeyColName As String = PrimaryKeyColumNames.FirstOrDefault
					_primaryKeyColumn = If(primaryKeyColName.IsNotNull, primaryKeyColName, "")
				End If
				Return _primaryKeyColumn
			End Get
		End Property
		Private _primaryKeyName As String
		''' <summary>
		''' Allows exactly one key column: none throws WarningException and more than one throws
		''' NotSupportedException.
		''' </summary>
		Public ReadOnly Property PrimaryKeyName As String
			Get
				If _primaryKeyName Is Nothing Then
					If PrimaryKeyColumns.Count = 0 Then Throw New WarningException(String.Format("Die Tabelle {0} hat keinen Primärschlüssel!", Name.Highlight()), 0)
					If PrimaryKeyColumns.Count > 1 Then Throw New NotSupportedException("Zusammengesetzte Primärschlüssel werden nicht unterstützt!")
					_primaryKeyName = PrimaryKeyColumns.First.Name
				End If
				Return _primaryKeyName
			End Get
		End Property

		Private ReadOnly Property DbDataGis As Data
			Get
				Return CType(DataGis, Data)
			End Get
		End Property
		''' <summary>
		''' Returns the name unchanged, so GetDataTable puts column names into SQL as given.
		''' </summary>
		Private Function HandleColumnName(ByVal val As String) As String
			Return val
		End Function
		Public Overrides Function HandleQuotes(ByVal val As String) As String
			Return DbDataGis.HandleQuotes(val)
		End Function
		Public Overrides Function ReplaceQuotes(ByVal sql As String) As String
			' Turns every double quote into a single quote, e.g. "a" becomes 'a'.
			Return sql.Replace(""""c, "'"c)
		End Function
		Public Overrides Function GetExpression(ByVal expression As IGisData.DbExpression, ByVal ParamArray arguments As String()) As String
			Return DbDataGis.GetExpression(expression, arguments)
		End Function
	End Class

	''' <summary>
	''' Remembers which object is the current selection and its base table; row count and data are
	''' read through a new TableInfo on each access.
	''' </summary>
	Private Class SelectionInfo : Inherits BaseSelectionInfo
		Private _name As String = TblSelectionDb
		Private _selectionBaseTable As String
		Private ReadOnly Property DbDataGis As Data
		Public Overrides ReadOnly Property BaseTableName As String
			Get
				Return _selectionBaseTable
			End Get
		End Property
		Public Overrides ReadOnly Property BaseTableType As CynoDor.Contracts.Gis.IGis.TableType
			Get
				Return Contracts.Gis.IGis.TableType.DbTable
			End Get
		End Property
		Public Overrides ReadOnly Property FirstRowHasObject As Boolean
			Get
				Throw New NotImplementedException("FirstRowHasObject")
			End Get
		End Property
		Public Overrides ReadOnly Property Name As String
			Get
				Return _name
			End Get
		End Property
		Public Overrides ReadOnly Property RowCount As Integer
			Get
				Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0}", DbDataGis.Table(Name).NameSql)), -1)
			End Get
		End Property
		Public Overrides ReadOnly Property Data As DataTable
			Get
				Return DbDataGis.Table(Name).GetDataTable
			End Get
		End Property
		Public Overrides ReadOnly Property Data(ByVal colList As List(Of String)) As DataTable
			Get
				Return DbDataGis.Table(Name).GetDataTable(colList)
			End Get
		End Property

		''' <summary>
		''' Name starts as the default selection table and changes only through the three-argument
		''' Set.
		''' </summary>
		Public Sub New(ByVal dataGis As Data)
			_DbDataGis = dataGis
			_name = dataGis.DefaultSelectionTableName
		End Sub
		''' <summary>
		''' Changes only the base table; the selection keeps its current name.
		''' </summary>
		Public Overrides Sub [Set](ByVal tableType As Contracts.Gis.IGis.TableType, ByVal baseTblName As String)
			_selectionBaseTable = baseTblName
		End Sub
		Public Overrides Sub [Set](ByVal tableType As Contracts.Gis.IGis.TableType, ByVal baseTblName As String, ByVal selName As String)
			_selectionBaseTable = baseTblName
			_name = selName
		End Sub
		''' <summary>
		''' Drops the selection object only when its physical name carries the session suffix, as
		''' TableInfo.Close decides.
		''' </summary>
		Public Overrides Sub Close()
			DbDataGis.Table(Name).Close()
		End Sub
	End Class

	Public Overrides ReadOnly Property DefaultSelectionTableName As String
		Get
			Return TblSelectionDb
		End Get
	End Property
	Public Overrides ReadOnly Property KeyColName As String
		Get
			Return RowId
		End Get
	End Property
	''' <summary>
	''' Created on first access and reused afterwards.
	''' </summary>
	Public Overrides ReadOnly Property Selection As ISelection
		Get
			If _selInfo.IsNull Then _selInfo = New SelectionInfo(Me)
			Return _selInfo
		End Get
	End Property

	Public ReadOnly Property DbObject As OraDatabase
	Public ReadOnly Property SessionId As String
	''' <summary>
	''' An empty sessionId gets a generated one; the id becomes the suffix of temporary objects, so
	''' two Data instances with the same id work on the same temporary objects.
	''' </summary>
	Public Sub New(ByVal settings As OraSettings, ByVal sessionId As String)

		_DbObject = New OraDatabase(settings)
		_SessionId = If(sessionId.IsNotEmpty, sessionId, CreateSessionId())
	End Sub
	''' <summary>
	''' Takes the hash of a new GUID, removes the minus sign and passes the digits to
	''' TrimToMaxLength(4), e.g. a hash of -123456789 gives '123456789' before trimming.
	''' </summary>
	Private Function CreateSessionId() As String
		Dim id As String = System.Guid.NewGuid().GetHashCode.ToString().Replace("-", "")
		Return id.TrimToMaxLength(4)
	End Function
	Protected Overrides Function HandleTableName(ByVal schema As String, ByVal tableName As String) As String
		Return DbObject.HandleTableName(schema, tableName)
	End Function
	Protected Overrides Function HandleColumnName(ByVal colName As String) As String
		Return DbObject.HandleColumnName(colName)
	End Function
	Protected Overrides Function GetExpression(ByVal expression As IGisData.DbExpression, ByVal ParamArray arguments As String()) As String
		Return DbObject.GetExpression(expression, arguments)
	End Function
	Public Overrides Function HandleQuotes(ByVal val As String) As String
		Return DbObject.Hq(val)
	End Function
	''' <summary>
	''' Success is any non-negative affected-row count; with showErrMsg False an exception turns
	''' into False, otherwise it propagates.
	''' </summary>
	Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean

		Try
			Return DbObject.ExecuteNonQuery(FixSqlCommand(command)) > -1
		Catch ex As Exception
			If showErrMsg Then Throw Else Return False
		End Try
	End Function
	''' <summary>
	''' A NULL result becomes an empty string; with showErrMsg False an error also returns an empty
	''' string instead of propagating.
	''' </summary>
	Public Overrides Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String
		Try
			Return ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(FixSqlCommand(command)), "")
		Catch ex As Exception
			If showErrMsg Then Throw Else Return ""
		End Try
	End Function
	''' <summary>
	''' Rewrites len( to Oracle's length(, e.g. 'SELECT len(NAME)' becomes 'SELECT length(NAME)';
	''' the match is case-sensitive, so 'LEN(' passes unchanged.
	''' </summary>
	Public Function FixSqlCommand(ByVal command As String) As String
		Return command.Replace("len(", "length(")
	End Function
	''' <summary>
	''' Taken from the AutoId of the connection settings.
	''' </summary>
	Public Overrides ReadOnly Property GisId As Integer
		Get
			Return DbObject.DbSet.AutoId
		End Get
	End Property
	Public Overrides ReadOnly Property GisType As IGis.GisType
		Get
			Return IGis.GisType.Oracle
		End Get
	End Property

	''' <summary>
	''' Builds a new TableInfo on every call; nothing is cached at the Data level.
	''' </summary>
	Private Function TableOra(ByVal tblName As String, ByVal schema As String) As TableInfo
		Return New TableInfo(tblName, schema, Me)
	End Function
	Public Overrides Function Table(ByVal tblName As String) As ITable
		Return TableOra(tblName, "")
	End Function
	Public Overrides Function Table(ByVal tblName As String, ByVal schema As String) As ITable
		Return TableOra(tblName, schema)
	End Function
	''' <summary>
	''' Turns the row index into the source's primary key value through GetRawValue and builds the
	''' view from an equality filter on that key.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal index As Integer) As ITable
		Dim srcTab As ITable = Table(sourceTab)
		Dim primaryKeyCol As String = srcTab.PrimaryKeyColumn
		Dim primaryKeyVal As String = ObjectExtensions.ConvertToString(srcTab.GetRawValue(primaryKeyCol, index), "")
		Return CreateTempTable(sourceTab, resultTab, primaryKeyCol, primaryKeyVal, True)
	End Function
	''' <summary>
	''' An empty filter or RowId selects all rows, text starting with 'select' is used as the whole
	''' view query, and anything else becomes a WHERE clause on the source.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal sqlWhere As String) As ITable
		Dim srcTab As ITable = Table(sourceTab)
		Dim resTab As ITable = Table(resultTab)
		Dim baseTab As ITable = TableManager.GetBaseTable(sourceTab, True)
		Dim sql As String
		Dim simple As Boolean = False
		If sqlWhere.IsEmpty OrElse sqlWhere.IsEqual(RowId, True) Then
			sql = String.Format("SELECT * FROM {0}", srcTab.NameSql)
		ElseIf sqlWhere.StartsWithIC("select") Then
			sql = sqlWhere
			simple = True
		Else
			sql = String.Format("SELECT * FROM {0} WHERE {1}", srcTab.NameSql, sqlWhere)
		End If

		DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})

		TableManager.Add(resultTab, sourceTab)

		' A view from a full query is made mappable only when it contains the base table's spatial
		' column; the other forms select * from the source and are always made mappable.
		If Not simple OrElse DbObject.ColumnExists(resTab.UserTableName, TryCast(baseTab, Data.TableInfo).MappableColumn, resTab.Schema) Then resTab.MakeMappable(baseTab)

		Return resTab
	End Function
	''' <summary>
	''' Builds a view of the rows whose key column equals, or with isEqual False differs from,
	''' keyValue.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As String, ByVal isEqual As Boolean) As ITable
		Dim srcTab As ITable = Table(sourceTab)
		Dim resTab As ITable = Table(resultTab)
		Dim baseTab As ITable = TableManager.GetBaseTable(sourceTab, True)

		Dim IsEqualStr As String = If(isEqual, "=", "<>")
		Dim sql As String

		' When the key column is RowId, keyValue is a 1-based row number rather than a stored
		' value.
		If valKeyColName.IsEqual(KeyColName, True) Then
			' Row 1 compared with '=' between different objects is taken directly through ROWNUM =
			' 1.
			If keyValue = "1" AndAlso isEqual AndAlso srcTab.UserTableName <> resTab.UserTableName Then
				sql = String.Format("SELECT * FROM {0} WHERE ROWNUM = 1", srcTab.NameSql)
			Else
				' Otherwise the row number is turned into the base table's first key value: all
				' key values of the source are read and row keyValue-1 taken, e.g. '3' reads
				' Rows(2); string values are quoted before the comparison.
				Dim pks As List(Of String) = DbObject.GetPrimaryKeyColumnNames(baseTab.UserTableName, baseTab.Schema)
				If pks.Count = 0 Then Throw New WarningException(String.Format(Resources.Resources.ERR_0093, baseTab.UserTableName), 0)
				Dim pk As String = pks(0)
				Dim val As Object = DbObject.GetDataTable(srcTab.UserTableName, String.Format("SELECT {0} FROM {1}", srcTab.Column(pk).NameSql, srcTab.NameSql), True).Rows(CInt(keyValue) - 1).Item(0)
				If TypeOf val Is String Then val = HandleQuotes(val.ToString)
				sql = String.Format("SELECT * FROM {0} WHERE {1} {2} {3}", baseTab.NameSql, baseTab.Column(pks(0)).FullNameSql, IsEqualStr, val)
			End If
		ElseIf srcTab.UserTableName = resTab.UserTableName Then
			' Same physical object: the base table is filtered directly, with string keys quoted.
			If baseTab.Column(valKeyColName).DataTyp = IColumn.ColDataType.String Then keyValue = HandleQuotes(keyValue)
			sql = String.Format("SELECT * FROM {0} WHERE {1} {2} {3}", baseTab.NameSql, baseTab.Column(valKeyColName).FullNameSql, IsEqualStr, keyValue)
		Else
			' Different objects: the source is filtered, and string keys lose any double quotes
			' before HandleQuotes quotes them.
			If DbObject.GetColumnDataType(srcTab.UserTableName, valKeyColName, srcTab.Schema) = GetType(String).FullName Then
				keyValue = keyValue.Replace("""", "")
				keyValue = HandleQuotes(keyValue)
			End If
			sql = String.Format("SELECT * FROM {0} WHERE {1} {2} {3}", srcTab.NameSql, srcTab.Column(valKeyColName).FullNameSql, IsEqualStr, keyValue)
		End If

		' The view is registered against the base table's physical name and given its mapping
		' metadata.
		If sql.IsNotEmpty Then
			DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})
			TableManager.Add(resultTab, baseTab.UserTableName)
			Table(resTab.UserTableName).MakeMappable(baseTab)
			Return resTab
		Else
			Return Nothing
		End If

	End Function

	''' <summary>
	''' A null or empty column list yields Nothing and creates nothing; column names go into the SQL
	''' as given.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String)) As ITable
		If colList IsNot Nothing AndAlso colList.Any Then
			Dim srcTab As ITable = Table(sourceTab)
			Dim resTab As ITable = Table(resultTab)

			Dim baseTab As ITable = TableManager.GetBaseTable(sourceTab, False)

			Dim sql As String = String.Format("SELECT {0} FROM {1}", String.Join(",", colList), srcTab.NameSql)
			DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})
			TableManager.Add(resultTab, sourceTab)
			Table(resTab.UserTableName).MakeMappable(baseTab)

			Return resTab
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Works like the column-list form, with an optional WHERE filter appended.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String), ByVal where As String) As ITable
		If colList IsNot Nothing AndAlso colList.Any Then
			Dim baseSourceTab As ITable = Table(sourceTab)
			Dim resultTable As ITable = Table(resultTab)
			Dim baseTable As ITable = TableManager.GetBaseTable(sourceTab, False)
			Dim whereSql As String = ""
			If where.IsNotEmpty Then
				whereSql = String.Format(" WHERE {0}", where)
			End If
			Dim sql As String = String.Format("SELECT {0} FROM {1} {2}", String.Join(",", colList), baseSourceTab.NameSql, whereSql)
			DbObject.CreateView(New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql})
			TableManager.Add(resultTab, sourceTab)
			Table(resultTable.UserTableName).MakeMappable(baseTable)

			Return resultTable
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Shortcuts to the full link form: first without ordering, then without an extra filter.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As LinkInfo()) As ITable
		Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
	End Function
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As LinkInfo(), orderBy As String) As ITable
		Return CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
	End Function
	''' <summary>
	''' Builds a view over linked tables. A single link selects rows of its NachTab related to the
	''' source by EqualValue key matching or by spatial relations, or returns the source itself for
	''' StrengGleich; several links must all be EqualValue and are chained into inner joins. The
	''' view is registered against the target table and given its mapping metadata.
	''' </summary>
	Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As LinkInfo(), ByVal where As String, orderBy As String) As ITable
		' Missing links or a missing source raise NullReferenceException with resource messages
		' before any SQL is built.
		If linkInfos Is Nothing OrElse linkInfos.Length = 0 Then Throw New NullReferenceException(Resources.Resources.ERR_0065)
		If sourceTab Is Nothing OrElse sourceTab = "" Then Throw New NullReferenceException(Resources.Resources.ERR_0066)
		Dim sql As String = Nothing
		Dim maxRows As String = ""
		Dim orderByTxt As String = ""
		Dim fromTableInfo As LinkInfo = linkInfos(0)
		Dim baseSelTab As ITable = TableManager.GetBaseTable(sourceTab, False)

		' The ORDER BY is appended to the end of the single-link queries.
		If orderBy.IsNotEmpty(True) Then
			orderByTxt = String.Format(" ORDER BY {0}", orderBy)
			' The ROWNUM cap goes only into the EqualValue query.
			maxRows = " AND ROWNUM <= 1000000 "
		End If
		' andWhere starts with AND so it can follow the spatial join condition.
		Dim andWhere As String = If(where.IsNotEmpty(True), String.Format(" AND {0}", where), "")

		Dim selTab As ITable = Table(sourceTab)
		Dim resTab As ITable = Table(resultTab)
		Dim toTab As ITable = Table(fromTableInfo.NachTab)

		If linkInfos.Length = 1 Then
			Dim toCol As IColumn = toTab.Column(fromTableInfo.NachTabKey)
			Dim fromCol As IColumn = selTab.Column(fromTableInfo.VonTabKey)
			Select Case fromTableInfo.Verbindung
				' Keeps rows of NachTab whose key occurs in the source's key column; GROUP BY
				' collapses duplicate source values.
				Case LinkVerbindung.EqualValue
					sql = String.Format(
						"SELECT * FROM {0} a WHERE a.{1} IN (SELECT {2} FROM {3} GROUP BY {4}) {5} {6}{7}",
						toTab.NameSql, toCol.NameSql, fromCol.NameSql, selTab.NameSql, fromCol.NameSql,
						If(where.IsNotEmpty(True), String.Format(" AND {0}", where), ""), maxRows, orderByTxt)

				' Intersecting pairs whose overlap area, computed with tolerance 0.005, exceeds
				' 0.05; a target row appears once per source row it meets.
				Case LinkVerbindung.EnthaltAnteilFlaeche    'ggf. ABS funtion
					sql = String.Format(
						"SELECT a.* FROM {0} a, {1} b WHERE ST_INTERSECTS(a.{2}, b.{3}) = 'TRUE' AND " &
						"SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{4}, b.{5}, 0.005), 0.005) > 0.05 {6}",
						toTab.NameSql, selTab.NameSql, toCol.NameSql, fromCol.NameSql,
						toCol.NameSql, fromCol.NameSql, andWhere & orderByTxt)

				' Any intersection qualifies.
				Case LinkVerbindung.EnthaltenIn
					sql = String.Format(
						"SELECT a.* FROM {0} a, {1} b WHERE ST_INTERSECTS(a.{2}, b.{3}) = 'TRUE' {4}",
						toTab.NameSql, selTab.NameSql, toCol.NameSql, fromCol.NameSql, andWhere & orderByTxt)

				' The overlap must exceed half the area of the target geometry a, e.g. a target of
				' area 10 qualifies with an overlap of 6 but not with 5.
				Case LinkVerbindung.UeberschneidetAnteilAnAll    'ggf. ABS funtion
					sql = String.Format(
						"SELECT a.* FROM {0} a, {1} b WHERE ST_INTERSECTS(a.{2}, b.{3}) = 'TRUE' AND " &
						"SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{4}, b.{5}, 0.005), 0.005) > " &
						"(SDO_GEOM.SDO_AREA(a.{6}, 0.005) * 0.5) {7}",
						toTab.NameSql, selTab.NameSql, toCol.NameSql, fromCol.NameSql,
						toCol.NameSql, fromCol.NameSql, toCol.NameSql, andWhere & orderByTxt)

				' Same test measured against half the area of the source geometry b.
				Case LinkVerbindung.UeberschneidetAnteilAnAll1    'ggf. ABS funtion
					sql = String.Format(
						"SELECT a.* FROM {0} a, {1} b WHERE ST_INTERSECTS(a.{2}, b.{3}) = 'TRUE' AND " &
						"SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{4}, b.{5}, 0.005), 0.005) > " &
						"(SDO_GEOM.SDO_AREA(b.{6}, 0.005) * 0.5) {7}",
						toTab.NameSql, selTab.NameSql, toCol.NameSql, fromCol.NameSql,
						toCol.NameSql, fromCol.NameSql, fromCol.NameSql, andWhere & orderByTxt)

				' No join: the view is the source itself, optionally filtered and ordered.
				Case LinkVerbindung.StrengGleich
					sql = String.Format("SELECT * FROM {0} {1} {2}", selTab.NameSql, If(where.IsNotEmpty(True), String.Format(" WHERE {0}", where), ""), orderByTxt)

				Case Else
					Throw New WarningException(String.Format("Der Operator {0} wird bei Verlinkungen zwischen Datenbank-Tabellen nicht unterstützt.", linkInfos(0).Verbindung.ToString.Highlight), 0) With {.Source = "CreateTempTable Oracle"}
			End Select
			' Single-link views are registered against NachTab and take its mapping metadata.
			DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})
			TableManager.Add(resultTab, toTab.UserTableName)
			Table(resTab.UserTableName).MakeMappable(toTab)

			Return resTab
		Else
			' Builds the join text from the first link outward: for links A to B then B to C, the
			' first step gives 'INNER JOIN sel ON B.k = sel.k' and the last prefixes 'SELECT
			' DISTINCT C.* FROM C INNER JOIN B ON C.k2 = B.k2', so each row of the final NachTab
			' appears once.
			Dim i As Integer = 0
			For Each pInfo As LinkInfo In linkInfos
				If pInfo.Verbindung <> LinkVerbindung.EqualValue Then Throw New NotImplementedException("CreateTempTable mit OBJECTLINK")
				i += 1
				Dim fromTab As ITable = Table(pInfo.VonTab)
				toTab = Table(pInfo.NachTab)
				If i = 1 AndAlso linkInfos.Length > 1 Then
					sql = String.Format("INNER JOIN {0} ON {1} = {2}", selTab.NameSql, toTab.Column(pInfo.NachTabKey).FullNameSql,
										selTab.Column(pInfo.VonTabKey).FullNameSql)
				Else
					If i < linkInfos.Length Then
						sql = String.Format("INNER JOIN {0} ON {1} = {2} {3}", fromTab.NameSql, toTab.Column(pInfo.NachTabKey).FullNameSql,
										fromTab.Column(pInfo.VonTabKey).FullNameSql, sql)
					Else
						sql = String.Format("SELECT DISTINCT {0}.* FROM {1} INNER JOIN {2} ON {3} = {4} {5}", toTab.NameSql, toTab.NameSql, fromTab.NameSql, toTab.Column(pInfo.NachTabKey).FullNameSql,
										fromTab.Column(pInfo.VonTabKey).FullNameSql, sql)
					End If

				End If
			Next

			DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})
			' The view is registered against the last link's NachTab and gets that table's catalog
			' entry.
			TableManager.Add(resultTab, linkInfos(linkInfos.GetUpperBound(0)).NachTab)
			Table(resTab.UserTableName).MakeMappable(toTab)
			Return resTab
		End If
	End Function
	''' <summary>
	''' Joins two sources on the AND of all column pairs, e.g. two pairs give 'A.x = B.y AND A.u =
	''' B.v'; the view is registered against the base name of sourceTab1 and is not made mappable.
	''' </summary>
	Public Overrides Function CreateTempTableLink(ByVal sourceTab1 As String, ByVal sourceTab2 As String, ByVal linkCols As IGisData.CreateTempTableLinkCols(), ByVal resultTab As String) As ITable
		Dim resTab As ITable = Table(resultTab)
		Dim baseTab2 As String = TableManager.GetBaseTableName(sourceTab1, False)

		Dim srcTab1 As ITable = Table(sourceTab1)
		Dim srcTab2 As ITable = Table(sourceTab2)
		Dim link As IEnumerable(Of String) = linkCols.Select(Function(ByVal singleLink As IGisData.CreateTempTableLinkCols) String.Format("{0} = {1}", srcTab1.Column(singleLink.LinkCol1).FullNameSql, srcTab2.Column(singleLink.LinkCol2).FullNameSql))

		Dim sql As String = String.Format("SELECT * FROM {0} JOIN {1} ON {2}", srcTab1.NameSql, srcTab2.NameSql, String.Join(" AND ", link.ToArray()))
		DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})
		TableManager.Add(resultTab, baseTab2)
		Return resTab
	End Function

	Public Overrides Function CreateTempTableFromDataTable(ByVal resultTab As String, ByVal baseTableName As String, ByVal resultTabDt As DataTable) As ITable
		Return CreateTempTableFromDataTable(resultTab, baseTableName, resultTabDt, DefaultSelectionTableName)
	End Function

	''' <summary>
	''' Writes the DataTable into the intermediate table, registers it against baseTableName, makes
	''' it the selection and then builds resultTab as a view of the base rows whose key occurs in
	''' it.
	''' </summary>
	Public Overrides Function CreateTempTableFromDataTable(ByVal resultTab As String, ByVal baseTableName As String, ByVal resultTabDt As DataTable, ByVal intermediateTab As String) As ITable
		If intermediateTab.IsEmpty Then intermediateTab = DefaultSelectionTableName
		Dim interTable As ITable = Table(intermediateTab)
		' An existing intermediate table is dropped so the new content replaces it.
		If interTable.Open Then interTable.Drop()

		DbObject.CreateTableFromDatatableWithContent(resultTabDt, interTable.UserTableName, interTable.Schema)
		TableManager.Add(intermediateTab, baseTableName)
		' From here on the selection points at the intermediate table.
		Selection.Set(IGis.TableType.DbTable, baseTableName, intermediateTab)

		Return CreateTempTableFromSelection(resultTab, intermediateTab)
	End Function

	''' <summary>
	''' Creates a permanent table from the DataTable, replacing an existing one, and registers it
	''' with TableManager as a base table.
	''' </summary>
	Public Overrides Function CreateTableFromDataTable(ByVal resultTab As String, ByVal resultTabDt As DataTable) As ITable
		Dim resultTable As ITable = Table(resultTab)
		If resultTable.Open Then resultTable.Drop()
		DbObject.CreateTableFromDatatableWithContent(resultTabDt, resultTable.UserTableName, resultTable.Schema)
		TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = resultTable.UserTableName, .Schema = resultTable.Schema, .DataGis = resultTable.DataGis})
		Return resultTable
	End Function

	Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String) As ITable
		Return CreateTempTableFromSelection(resultTab, Selection.Name)
	End Function

	''' <summary>
	''' Selects the base rows whose single primary key occurs in the selection through an inner
	''' join, so duplicate keys in the selection repeat rows. When the registered base is not open
	''' but its own base is, that table is used. An existing result is dropped first.
	''' </summary>
	Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal selectionName As String) As ITable
		Dim baseTab As ITable = TableManager.GetBaseTable(selectionName, True)
		If Not baseTab.Open AndAlso baseTab.BaseTable.Open Then baseTab = baseTab.BaseTable

		Dim selectionTab As ITable = Table(selectionName)
		Dim resultTable As ITable = Table(resultTab)
		Dim pks As List(Of IColumn) = baseTab.PrimaryKeyColumns
		If pks.Count = 1 Then
			Dim pk As IColumn = pks.First
			If resultTable.Open Then resultTable.Drop()
			Dim sql As String = String.Format(
				"SELECT a.* FROM {0} a INNER JOIN {1} b ON a.{2} = b.{3}", baseTab.NameSql,
				selectionTab.NameSql, baseTab.Column(pk.Name).NameSql, selectionTab.Column(pk.Name).NameSql)

			DbObject.CreateView(New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql})
			TableManager.Add(resultTab, baseTab.UserTableName)
			Table(resultTable.UserTableName).MakeMappable(baseTab)
			Return resultTable
		ElseIf pks.Count = 0 Then
			Throw New WarningException(String.Format(Resources.Resources.ERR_0093, baseTab.UserTableName), 0)
		ElseIf pks.Count > 1 Then
			Throw New WarningException(String.Format(Resources.Resources.ERR_0094, baseTab.UserTableName, Environment.NewLine), 0)
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Same join on the current selection, returning only the listed columns of the base table,
	''' each prefixed with a.
	''' </summary>
	Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal colList As List(Of String)) As ITable


		Dim baseTab As ITable = TableManager.GetBaseTable(Selection.Name, True)
		Dim selectionTab As ITable = Table(Selection.Name)
		Dim resultTable As ITable = Table(resultTab)
		Dim pks As List(Of IColumn) = baseTab.PrimaryKeyColumns
		If pks.Count = 1 Then
			Dim pk As IColumn = pks.First
			Dim cols As String = String.Join(", ", colList.Select(Function(ByVal c) String.Format("a.{0}", baseTab.Column(c).NameSql)).ToList())

			Dim sql As String = String.Format(
				"SELECT {0} FROM {1} a INNER JOIN {2} b ON a.{3} = b.{4}", cols, baseTab.NameSql,
				selectionTab.NameSql, baseTab.Column(pk.Name).NameSql, selectionTab.Column(pk.Name).NameSql)

			DbObject.CreateView(New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql})
			TableManager.Add(resultTab, baseTab.UserTableName)
			Table(resultTable.UserTableName).MakeMappable(baseTab)
			Return resultTable
		ElseIf pks.Count = 0 Then
			Throw New WarningException(String.Format(Resources.Resources.ERR_0093, baseTab.UserTableName), 0)
		ElseIf pks.Count > 1 Then
			Throw New WarningException(String.Format(Resources.Resources.ERR_0094, baseTab.UserTableName, Environment.NewLine), 0)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Writes the current selection data as a table, registers and maps it against the base of
	''' TblSelectionMi, then builds the result view from the current selection.
	''' </summary>
	Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal primaryKeyCol As String, ByVal tableType As IGis.TableType) As ITable
		Dim temptab As String = Table(resultTab).UserTableName
		Dim selBaseTab As ITable = TableManager.GetBaseTable(TblSelectionMi, False)
		' Selection.Data loads the whole selection into memory before it is written.
		DbObject.CreateTableFromDatatableWithContent(Selection.Data, temptab)
		TableManager.Add(resultTab, selBaseTab.UserTableName)
		Table(temptab).MakeMappable(selBaseTab)

		Return CreateTempTableFromSelection(resultTab)
	End Function
	' Aktuell wird keine temporäre Tabelle erzeugt, sondern es wird anhand des pk's aus der sourcetab ermittelt zu welchem pk die tmptab geht.
	Public Overrides Function CreateTempTableFromTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal baseTableName As String) As ITable
		' Unless source and base are the same, every key value of the source is read into memory
		' and inlined into an IN list: numeric types as text, strings quoted, any other key type
		' raising WRN_0116. Keys 1, 2, 3 give 'WHERE ID IN (1,2,3)'.
		Dim srcTab As ITable = Table(sourceTab)        ' tmp-tab1
		Dim baseTab As ITable = Table(baseTableName)
		Dim resTab As ITable = Table(resultTab) ' tmp-tab2
		Dim sql As String
		If sourceTab <> baseTableName Then
			Dim dt As DataTable = srcTab.GetDataTable
			Dim primaryKeyCol As String = baseTab.PrimaryKeyColumn
			Dim pkValues As New List(Of String)
			Select Case dt.Columns(primaryKeyCol).DataType.FullName
				Case GetType(Short).FullName, GetType(Int32).FullName, GetType(Int64).FullName, GetType(Double).FullName, GetType(Decimal).FullName
					pkValues.AddRange(dt.AsEnumerable.Select(Function(ByVal dr As DataRow) dr.GetString(primaryKeyCol, "", DataRowVersion.Default, False)))
				Case GetType(String).FullName
					pkValues.AddRange(dt.AsEnumerable.Select(Function(ByVal dr As DataRow) HandleQuotes(dr.GetString(primaryKeyCol, "", DataRowVersion.Default, False))))
				Case Else
					Throw New WarningException(String.Format(Resources.Resources.WRN_0116, TableManager.GetBaseTableName(sourceTab, False), dt.Columns(primaryKeyCol).DataType.Name), 0)
			End Select

			sql = String.Format("SELECT * FROM {0} WHERE {1} IN ({2})", baseTab.NameSql, baseTab.Column(primaryKeyCol).NameSql, String.Join(",", pkValues))
		Else
			sql = String.Format("SELECT * FROM {0}", baseTab.NameSql)
		End If

		DbObject.CreateView(New ViewInfo With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sql})
		TableManager.Add(resultTab, baseTableName)
		Table(resTab.UserTableName).MakeMappable(baseTab)
		Return resTab
	End Function

	Public Overrides Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As Object, ByVal isEqual As Boolean) As ITable
		Return CreateTempTableFromNewRecord(sourceTab, resultTab, New KeyValuePair(Of String, Object)(valKeyColName, keyValue))
	End Function

	''' <summary>
	''' Inserts one row built from keyValues into the source through an empty layout table, then
	''' finds its key: among rows whose first keyValues column matches, the highest key is taken,
	''' which holds only when new keys are larger than older ones. ORDER BY sits in a subquery
	''' because ROWNUM is assigned before ORDER BY at the same query level.
	''' </summary>
	Public Overrides Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal ParamArray keyValues() As KeyValuePair(Of String, Object)) As ITable
		Dim srcTab As ITable = Table(sourceTab)
		Dim dt As DataTable = srcTab.GetDataTable(-1, -1)
		Dim dataRow As DataRow = dt.NewRow
		For Each kv As KeyValuePair(Of String, Object) In keyValues
			dataRow(kv.Key) = kv.Value
		Next
		dt.Rows.Add(dataRow)
		srcTab.SaveDataTable(dt)

		Dim pk As IColumn = srcTab.Column(srcTab.PrimaryKeyColumn)
		Dim sqlVal As String = String.Format("SELECT {0} FROM (SELECT a.{0} FROM {1} a WHERE a.{2} = {3} ORDER BY a.{4} DESC) WHERE ROWNUM = 1",
											 pk.NameSql, srcTab.NameSql, srcTab.Column(keyValues(0).Key).NameSql, HandleQuotes(keyValues(0).Value.ToString()), pk.NameSql)
		Dim pkVal As String = ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(sqlVal), "")

		' pk.Name is not RowId, so CreateTempTable uses its stored-value branches.
		Return CreateTempTable(sourceTab, resultTab, pk.Name, pkVal, True)

	End Function
	''' <summary>
	''' An empty baseTable is looked up through TableManager; nothing is checked or created.
	''' </summary>
	Public Overrides Function CreateSelectionFromTable(ByVal tblName As String, ByVal baseTable As String) As Boolean
		If baseTable.IsEmpty Then baseTable = TableManager.GetBaseTableName(tblName, True)
		Selection.Set(IGis.TableType.DbTable, baseTable, tblName)
		Return True
	End Function
	''' <summary>
	''' Rebuilds the default selection view as the table's rows whose keyCol is in indList, e.g. {5,
	''' 7} gives 'IN (5, 7)'. Returns False without changes for an empty list and throws when the
	''' table does not exist. For string keys the entries of indList are quoted in place, so the
	''' caller's list changes.
	''' </summary>
	Public Overrides Function CreateSelectionFromTable(ByVal tblName As String, ByVal keyCol As String, ByVal indList As ArrayList) As Boolean

		If Not Table(tblName).Open Then Throw New Exception(String.Format(Resources.Resources.DLG_0120, tblName))

		If indList.IsNull OrElse indList.Count = 0 Then
			Return False
		Else
			Dim baseTab As ITable = Table(tblName)
			Dim baseTableName As String = TableManager.GetBaseTableName(tblName, True)
			If Table(tblName).Column(keyCol).DataTyp = IColumn.ColDataType.String Then
				For i As Integer = 0 To indList.Count - 1
					indList(i) = HandleQuotes(CType(indList(i), String))
				Next
			End If
			Dim ind As String = String.Join(", ", indList.ToArray())


			Dim sql As String = String.Format("SELECT * FROM {0} a WHERE a.{1} IN ({2})", baseTab.NameSql, baseTab.Column(keyCol).NameSql, ind)

			Dim selectionTab As ITable = Table(DefaultSelectionTableName)
			' The old default selection object is dropped before the view is recreated under the
			' same name.
			selectionTab.Drop()
			DbObject.CreateView(New ViewInfo With {.ViewName = selectionTab.UserTableName, .ViewSchema = selectionTab.Schema, .ViewSql = sql})

			Selection.Set(IGis.TableType.DbTable, baseTableName, DefaultSelectionTableName)
			Return True
		End If

	End Function
	''' <summary>
	''' Loads every listed table in full, with row numbers, into one DataSet.
	''' </summary>
	Public Overrides Function GetDataSet(ByVal lstTables As List(Of String)) As DataSet
		Dim ds As New DataSet
		For Each dt As DataTable In lstTables.Select(Function(s) Table(s).GetDataTable())
			ds.AddDataTable(dt)
		Next
		Return ds
	End Function
	''' <summary>
	''' Reads the value of column fkt in the first row of fromSelTableName.
	''' </summary>
	Public Overrides Function GetColumnFromTableFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String, ByVal fromSelTableName As String, ByVal fromBaseTableName As String, ByVal columnName As String, ByVal fkt As String, ByVal linkInfos As Tables.ILink.LinkInfo()) As Object
		Return Table(fromSelTableName).GetRawValue(fkt, 0)
	End Function

	Public Overrides Function GetColumnFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String, ByVal columnName As String, ByVal fkt As String) As Object
		Throw New NotImplementedException("GetColumnFunctionTempValue")
	End Function
	''' <summary>
	''' An iterator: each table is queried only when the caller moves to it, and hidden columns are
	''' removed before it is yielded.
	''' </summary>
	Public Overrides Iterator Function ExportData(ByVal lstTables As List(Of String)) As IEnumerable(Of DataTable)
		For Each tableName As String In lstTables
			Dim dt As DataTable = Table(tableName).GetDataTable
			dt = RemoveHiddenColumns(dt, False)
			Yield dt
		Next
	End Function
	''' <summary>
	''' Drops every object whose name ends with '_' plus the session id, e.g. 'SEL_1234' for session
	''' '1234', and clears its mapping entries. An error is logged and ends the loop, leaving later
	''' objects in place.
	''' </summary>
	Public Overrides Sub CloseTempTables()
		Try
			For Each tmpTab As Contracts.Data.ITable In DbObject.GetTables("").Where(Function(ByVal tbl As Contracts.Data.ITable) tbl.Name.EndsWithIC(String.Format("_{0}", SessionId))).Select(Function(ByVal tbl As Contracts.Data.ITable) tbl).ToList
				Dim tab As ITable = Table(tmpTab.Name, tmpTab.Schema)
				tab.Drop()
				tab.RemoveMappable()
			Next
		Catch ex As Exception
			Globals.Info.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
		End Try
	End Sub

End Class
End Namespace
