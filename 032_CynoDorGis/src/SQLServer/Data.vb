Imports System.Text
Imports System.Text.RegularExpressions
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Gis
Imports System.IO
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Data.SqlServer
Imports System.Collections.Generic
Imports CynoDor.Project.Contracts
Imports System.Linq
Imports CynoDor.Shared.Error

Namespace SQLServer


	''' <summary>
	''' Implements the GIS data layer for SQL Server. Temporary result tables are created as views
	''' named with the session id as a suffix, and each one is registered in TableManager under its
	''' base table. MakeMappable then copies the base table's row in the MAPINFO_MAPCATALOG table so
	''' the view can be mapped. All SQL is built as text and run through the SqlDatabase held in
	''' _DbObject.
	''' </summary>
	Public Class Data
		Inherits BaseDataGis

		''' <summary>
		''' Created on first read of Selection and reused afterwards, so every caller shares one
		''' selection state.
		''' </summary>
		Private _selInfo As IGisData.ISelection

		Private _DbObject As SqlDatabase
		''' <summary>
		''' Appended as "_" &amp; SessionId to the user name of every non-base table.
		''' CloseTempTables uses the same suffix to find the tables this session created.
		''' </summary>
		Private _SessionId As String

#Region "Properties"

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

		Public Overrides ReadOnly Property Selection() As IGisData.ISelection
			Get
				' Created lazily with a reference back to this instance, so SelectionInfo can
				' query the database through DbObject.
				If _selInfo.IsNull Then _selInfo = New SelectionInfo(Me)

				Return _selInfo
			End Get
		End Property

		Public ReadOnly Property DbObject() As SqlDatabase
			Get
				Return _DbObject
			End Get
		End Property

		Public ReadOnly Property SessionId() As String
			Get
				Return _SessionId
			End Get
		End Property

#End Region

		''' <summary>
		''' An empty sessionId is replaced by a generated one, so temporary names always carry some
		''' suffix.
		''' </summary>
		Public Sub New(settings As SqlSettings, sessionId As String)
			_DbObject = New SqlDatabase(settings)
			_SessionId = If(sessionId.IsNotEmpty, sessionId, CreateSessionId())
		End Sub

		''' <summary>
		''' The GUID's Int32 hash code becomes a decimal string and any minus sign is removed before
		''' TrimToMaxLength(4). For example, a hash of -123456789 gives "123456789" before trimming.
		''' </summary>
		Private Function CreateSessionId() As String
			Return Guid.NewGuid.GetHashCode.ToString.Replace("-", "").TrimToMaxLength(4)
		End Function

		Protected Overrides Function HandleTableName(schema As String, tableName As String) As String
			Return DbObject.HandleTableName(schema, tableName)
		End Function

		Protected Overrides Function HandleColumnName(colName As String) As String
			Return DbObject.HandleColumnName(colName)
		End Function

		Protected Overrides Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String
			Return DbObject.GetExpression(expression, arguments)
		End Function

		''' <summary>
		''' Delegates to DbObject.Hq. Every method here quotes string values this way before
		''' splicing them into SQL literals.
		''' </summary>
		Public Overrides Function HandleQuotes(val As String) As String
			Return DbObject.Hq(val)
		End Function

		''' <summary>
		''' Whitespace runs are first collapsed to single spaces, and the list is split on commas.
		''' In each part the first token goes through HandleColumnName and the second token, such as
		''' a direction, is appended. Any further tokens are dropped. For example, "name  desc, id"
		''' becomes the handled "name" followed by " desc", then ", " and the handled "id".
		''' </summary>
		Protected Overrides Function HandleOrderBy(orderBy As String) As String
			Dim colParts As String() = Regex.Replace(orderBy, "\s+", " ").Split(","c)

			Return ( _
			 From col In colParts
			 Select colparts2 = col.Trim.Split(" "c)
			 Select HandleColumnName(colparts2(0).Trim) & If(colparts2.Length > 1, $" {colparts2(1)}", "")).ToList().Join(", ")
		End Function

		''' <summary>
		''' Returns True when ExecuteNonQuery reports a count above -1. With showErrMsg True the
		''' original exception is rethrown with its stack; with False any error becomes a False
		''' result.
		''' </summary>
		Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
			Try
				Return DbObject.ExecuteNonQuery(command) > -1
			Catch ex As Exception
				If showErrMsg Then
					Throw
				Else
					Return False
				End If
			End Try
		End Function

		''' <summary>
		''' A null scalar result becomes "" through ConvertToString. With showErrMsg False, errors
		''' are also reported as "" rather than thrown.
		''' </summary>
		Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
			Try
				Return ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(command), "")
			Catch ex As Exception
				If showErrMsg Then
					Throw
				Else
					Return ""
				End If
			End Try
		End Function


#Region "Public functions"

		Public Overrides ReadOnly Property GisId() As Integer
			Get
				Return DbObject.DbSet.AutoId
			End Get
		End Property

		Public Overrides ReadOnly Property GisType() As IGis.GisType
			Get
				Return IGis.GisType.SQLServer
			End Get
		End Property

		''' <summary>
		''' Builds a new TableInfo on every call, with no cache here. Lazily cached values such as
		''' schema, primary keys and mappable state live only as long as that one instance.
		''' </summary>
		Private Function TableSql(tblName As String, schema As String) As TableInfo
			Return New TableInfo(tblName, schema, Me)
		End Function

		Public Overrides Function Table(tblName As String) As IGisData.ITable
			Return TableSql(tblName, "")
		End Function

		Public Overrides Function Table(tblName As String, schema As String) As IGisData.ITable
			Return TableSql(tblName, schema)
		End Function

#End Region

#Region "Create Temp Table"

		''' <summary>
		''' Reads the primary key value of the row at position index, then delegates to the key
		''' overload with "=". If GetRawValue fails it returns Nothing, which ConvertToString turns
		''' into "".
		''' </summary>
		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As IGisData.ITable
			Dim sourceTable As IGisData.ITable = Table(sourceTab)
			Dim keyName As String = sourceTable.PrimaryKeyColumn
			Dim keyValue As String = ObjectExtensions.ConvertToString(sourceTable.GetRawValue(keyName, index), "")

			Return CreateTempTable(sourceTab, resultTab, keyName, keyValue, True)
		End Function

		''' <summary>
		''' The sqlWhere text picks the view SQL. An empty value, or one equal to RowId, selects all
		''' rows. Text starting with "select" (any case) is used as the whole view query. Anything
		''' else is appended as a WHERE clause; for example "id &gt; 5" gives SELECT * FROM source
		''' WHERE id &gt; 5.
		''' </summary>
		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As IGisData.ITable
			Dim sourceTable As IGisData.ITable = Table(sourceTab)
			Dim resultTable As IGisData.ITable = Table(resultTab)
			Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(sourceTab, True)
			Dim sql As String
			Dim addKeyCol As Boolean = False

			If sqlWhere.IsEmpty OrElse sqlWhere.IsEqual(RowId, True) Then
				sql = $"SELECT * FROM {sourceTable.NameSql}"
			ElseIf sqlWhere.StartsWithIC("select") Then
				sql = sqlWhere
				addKeyCol = True
			Else
				sql = $"SELECT * FROM {sourceTable.NameSql} WHERE {sqlWhere}"
			End If

			' The view takes the result table's user name, which carries the session suffix.
			' TableManager then records sourceTab as its base, so later lookups resolve through
			' it.
			Dim vi As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql}
			DbObject.CreateView(vi)
			TableManager.Add(resultTab, sourceTab)

			' For plain filters the view always gets a catalog entry. For a caller-supplied SELECT
			' it gets one only if the view contains the base table's spatial column. The TryCast
			' assumes GetBaseTable returns this file's TableInfo.
			If Not addKeyCol OrElse DbObject.ColumnExists(resultTable.UserTableName, TryCast(baseTable, TableInfo).MappableColumn, resultTable.Schema) Then
				resultTable.MakeMappable(baseTable)
			End If

			Return resultTable
		End Function

		''' <summary>
		''' Erzeugt temporäre verknüpfte Tabelle
		''' </summary>
		''' <param name="sourceTab">Quell-Tabelle</param>
		''' <param name="resultTab">Ziel-Tabelle</param>
		''' <param name="valKeyColName">Schlüsselfeld</param>
		''' <param name="keyValue">Schlüsselwert</param>
		''' <param name="isEqual">True für '=', False für '<>'</param>
		Public Overrides Function CreateTempTable( _
		 sourceTab As String, resultTab As String, valKeyColName As String, keyValue As String, isEqual As Boolean) As IGisData.ITable

			' keyValue is spliced into SQL as text. Only string-typed key columns are quoted, and
			' cond turns isEqual False into "<>", which selects every other row.
			Dim sourceTable As IGisData.ITable = Table(sourceTab)
			Dim resultTable As IGisData.ITable = Table(resultTab)
			Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(sourceTab, True)
			Dim cond As String = If(isEqual, "=", "<>")
			Dim sql As String

			' A key column equal to KeyColName (RowId) means keyValue is a 1-based row position,
			' not a stored value. It must therefore be translated into the row's real primary key.
			If valKeyColName.IsEqual(KeyColName, True) Then
				'Bei temporären Tabellen mit Built-In-Spalte 'tid' : Ergebnis belassen

				If keyValue = "1" AndAlso ("" & sourceTable.UserTableName & "") <> ("" & resultTable.UserTableName & "") Then
					'1.Datensatz (bei temporären Tabellen : Folge WGID = 1)
					sql = $"SELECT TOP 1 * FROM {sourceTable.NameSql} "
				Else
					'bei Basis-Tabellen: Ergebnis belassen

					Dim pkList As List(Of String) = DbObject.GetPrimaryKeyColumnNames(baseTable.UserTableName, baseTable.Schema)

					' Translating a row position needs a primary key on the base table, so a table
					' without one is rejected with the ERR_0093 warning.
					If pkList.Count = 0 Then
						Throw New WarningException(String.Format(Resources.Resources.ERR_0093, baseTable.UserTableName), 0)
					Else
						' Only the first primary key column is used. Row CInt(keyValue) - 1 of
						' that column in the source gives the stored key; for example keyValue "3"
						' reads Rows(2). A non-numeric or out-of-range position throws here.
						Dim pkColName As String = pkList.Item(0)
						Dim keyString As Object = DbObject.GetDataTable(sourceTable.UserTableName, $"SELECT {sourceTable.Column(pkColName).NameSql} FROM {sourceTable.NameSql}", True).Rows(CInt(keyValue) - 1)(0)

						' A string key is quoted. Other types enter the SQL through their default
						' ToString in the interpolation.
						If TypeOf (keyString) Is String Then keyString = HandleQuotes(keyString.ToString)

						' The view selects from the base table rather than the source, so the
						' result holds full base rows.
						sql = $"SELECT * FROM {baseTable.NameSql} WHERE {baseTable.Column(pkList.Item(0)).FullNameSql} {cond} {keyString}"
					End If
				End If
			Else
				' When source and result share a name, the filter runs on the base table, and the
				' column type is taken from the base table's column metadata.
				If sourceTable.UserTableName = resultTable.UserTableName Then
					If baseTable.Column(valKeyColName).DataTyp = IGisData.ITable.IColumn.ColDataType.String Then
						keyValue = HandleQuotes(keyValue)
					End If

					sql = $"SELECT * FROM {baseTable.NameSql} WHERE {baseTable.Column(valKeyColName).FullNameSql} {cond} {keyValue}"
				Else
					' Otherwise the type comes from the source's column as a .NET type name. For
					' strings, double quotes are removed before quoting, so a keyValue of "abc"
					' wrapped in double quotes ends up as HandleQuotes("abc").
					Dim colDatType As String = DbObject.GetColumnDataType(sourceTable.UserTableName, valKeyColName, sourceTable.Schema)

					If colDatType = GetType(String).FullName Then
						keyValue = keyValue.Replace("""", "")
						keyValue = HandleQuotes(keyValue)
					End If

					sql = $"SELECT * FROM {sourceTable.NameSql} WHERE {sourceTable.Column(valKeyColName).FullNameSql} {cond} {keyValue}"
				End If
			End If

			If sql.IsNotEmpty Then
				Dim viewInfo As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql}

				DbObject.CreateView(viewInfo)
				' The result is registered under the base table's user name, not sourceTab, so
				' chains of temporary views keep pointing at the real table.
				TableManager.Add(resultTab, baseTable.UserTableName)
				' A fresh TableInfo is used here, so the catalog copy reads current state rather
				' than values cached in resultTable.
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Wird von GeoApplication.CreateTempTable() aufgerufen. Es wird sichergestellt, dass colList vorhanden ist.
		''' </summary>
		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String)) As IGisData.ITable
			' A null or empty column list creates nothing and returns Nothing. Otherwise the view
			' projects only the listed columns, joined by QuoteJoin with "," and square-bracket
			' delimiters.
			If colList?.Any Then
				Dim sourceTable As IGisData.ITable = Table(sourceTab)
				Dim resultTable As IGisData.ITable = Table(resultTab)
				Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(sourceTab, False)

				Dim vi As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = $"SELECT {colList.QuoteJoin(",", "[", "]")} FROM {sourceTable.NameSql}"}

				DbObject.CreateView(vi)
				TableManager.Add(resultTab, sourceTab)
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			End If

			Return Nothing
		End Function

		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As IGisData.ITable
			If colList?.Any Then
				Dim sourceTable As IGisData.ITable = Table(sourceTab)
				Dim resultTable As IGisData.ITable = Table(resultTab)
				Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(sourceTab, False)
				Dim where1 = ""

				' An empty where string leaves the view unfiltered. Otherwise it is appended as
				' given.
				If where.IsNotEmpty Then where1 = $" WHERE {where}"

				Dim vi As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = $"SELECT {colList.QuoteJoin(",", "[", "]")} FROM {sourceTable.NameSql} {where1}"}

				DbObject.CreateView(vi)
				TableManager.Add(resultTab, sourceTab)
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			End If

			Return Nothing
		End Function

		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos As ILink.LinkInfo()) As IGisData.ITable
			' A typed Nothing is passed as orderBy, so the chain reaches the five-argument
			' overload with no ordering and an empty where.
			Return CreateTempTable(sourceTab, resultTab, linkInfos, CType(Nothing, String))
		End Function

		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos As ILink.LinkInfo(), orderBy As String) As IGisData.ITable
			Return CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
		End Function

		Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos As ILink.LinkInfo(), where As String, orderBy As String) As IGisData.ITable
			Dim sql As String = Nothing
			Dim tableTopString As String = ""
			Dim orderByString As String = ""

			Dim sourceBaseTable As IGisData.ITable = TableManager.GetBaseTable(sourceTab, True)

			' Checked before any SQL is built. An empty link array or empty source name throws
			' NullReferenceException with the ERR_0065 or ERR_0066 message.
			If linkInfos Is Nothing OrElse linkInfos.Length = 0 Then
				Throw New NullReferenceException(Resources.Resources.ERR_0065)
			ElseIf sourceTab Is Nothing OrElse sourceTab = "" Then
				Throw New NullReferenceException(Resources.Resources.ERR_0066)
			End If

			Dim sourceLinkInfo As ILink.LinkInfo = linkInfos(0)

			' SQL Server rejects ORDER BY inside a view unless TOP is present. TOP(1000000) is
			' therefore added with any ordering, which also caps an ordered result at one million
			' rows.
			If orderBy.IsNotEmpty(True) Then
				orderByString = $" ORDER BY {HandleOrderBy(orderBy)}"
				tableTopString = " TOP(1000000) "
			End If

			Dim sourceTable As IGisData.ITable = Table(sourceTab)
			Dim resultTable As IGisData.ITable = Table(resultTab)
			' Result rows come from the first link's NachTab table, and the source table acts only
			' as the filter.
			Dim baseTable As IGisData.ITable = Table(sourceLinkInfo.NachTab)

			' With one link, the link's Verbindung value picks the relation. Every spatial case
			' relies on the two key columns being SQL Server geometry or geography values, since
			' it calls STIntersects and STIntersection on them.
			If linkInfos.Length = 1 Then
				Dim baseCol As IGisData.ITable.IColumn = baseTable.Column(sourceLinkInfo.NachTabKey)
				Dim sourceCol As IGisData.ITable.IColumn = sourceTable.Column(sourceLinkInfo.VonTabKey)

				Select Case sourceLinkInfo.Verbindung
				' Key semijoin: base rows whose NachTabKey value occurs in the source's VonTabKey
				' column. GROUP BY removes duplicate keys from the subquery, and an extra where is
				' ANDed on.
				Case ILink.LinkVerbindung.[Nothing]
					sql = $"SELECT{tableTopString} * FROM {baseTable.NameSql} a WHERE a.{baseCol.NameSql} IN (SELECT {sourceCol.NameSql} FROM {sourceTable.NameSql} " &
						$" GROUP BY {sourceCol.NameSql}){If(where.IsNotEmpty(True), $" AND {where}", "")} {orderByString}"

				' Spatial cross join that keeps base rows whose overlap with a source geometry has
				' an area above 0.05, in the units of the geometry. A base row matching several
				' source rows appears once per match.
				Case ILink.LinkVerbindung.KreuztNur
					sql = $"SELECT{tableTopString} a.* FROM {baseTable.NameSql} a, {sourceTable.NameSql} b WHERE a.{baseCol.NameSql}.STIntersects(b.{sourceCol.NameSql})=1 AND a.{baseCol.NameSql}.STIntersection(b.{sourceCol.NameSql}).STArea() > 0.05{If(where.IsNotEmpty(True), $" AND {where}", "")} {orderByString}"

				' Keeps base rows touching any source geometry at all, with no area threshold.
				Case ILink.LinkVerbindung.SchnittX
					sql = $"SELECT{tableTopString} a.* FROM {baseTable.NameSql} a, {sourceTable.NameSql} b WHERE a.{baseCol.NameSql}.STIntersects(b.{sourceCol.NameSql})=1{If(where.IsNotEmpty(True), $" AND {where}", "")} {orderByString}"

				' The overlap must exceed half of the base geometry's own area. For example, a
				' base area of 10 is kept at an overlap of 6 but not at exactly 5, because the
				' comparison is strict.
				Case ILink.LinkVerbindung.SchnittN
					sql = $"SELECT{tableTopString} a.* FROM {baseTable.NameSql} a, {sourceTable.NameSql} b WHERE a.{baseCol.NameSql}.STIntersects(b.{sourceCol.NameSql})=1 AND a.{baseCol.NameSql}.STIntersection(b.{sourceCol.NameSql}).STArea() > (a.{baseCol.NameSql}.STArea() * 0.5){If(where.IsNotEmpty(True), $" AND {where}", "")} {orderByString}"

				' Same as the previous case, but the half-area threshold is taken from the source
				' geometry instead of the base geometry.
				Case ILink.LinkVerbindung.SchnittS
					sql = $"SELECT{tableTopString} a.* FROM {baseTable.NameSql} a, {sourceTable.NameSql} b WHERE a.{baseCol.NameSql}.STIntersects(b.{sourceCol.NameSql})=1 AND a.{baseCol.NameSql}.STIntersection(b.{sourceCol.NameSql}).STArea() > (b.{sourceCol.NameSql}.STArea() * 0.5){If(where.IsNotEmpty(True), $" AND {where}", "")} {orderByString}"

				' Returns the source table's own rows, with only where and ordering applied.
				' Registration and the catalog copy still use the link's NachTab table.
				Case ILink.LinkVerbindung.AlleDS
					sql = $"SELECT{tableTopString} * FROM {sourceTable.NameSql}{If(where.IsNotEmpty(True), $" WHERE {where}", "")} {orderByString}"

				' Any other Verbindung value raises a warning that names the operator, with Source
				' set so the log shows where it came from.
				Case Else
					Dim we As New WarningException($"Der Operator {linkInfos(0).Verbindung.ToString.Highlight} wird bei Verlinkungen zwischen Datenbank-Tabellen nicht unterstützt.", 0)

					we.Source = "CreateTempTable SQL Server"

					Throw we
				End Select


				Dim vi As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql}
				DbObject.CreateView(vi)
				' Registering NachTab as the base means later selections and key lookups on this
				' view resolve to that table.
				TableManager.Add(resultTab, baseTable.UserTableName)
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			Else
				' With several links, all of which must use Verbindung Nothing, a chain of INNER
				' JOINs is built by prepending. The first link joins the source table, and the
				' last link wraps everything in a SELECT DISTINCT from its NachTab. For example,
				' with links A to B, B to C and C to D, the result is SELECT DISTINCT D.* FROM D
				' JOIN C JOIN B JOIN source.
				Dim idx As Integer = 0

				For Each linkInfo As ILink.LinkInfo In linkInfos
					If linkInfo.Verbindung <> ILink.LinkVerbindung.[Nothing] Then
						Throw New NotImplementedException("CreateTempTable mit OBJECTLINK")
					End If

					idx += 1

					Dim vonTable As IGisData.ITable = Table(linkInfo.VonTab)
					baseTable = Table(linkInfo.NachTab)

					If idx = 1 AndAlso linkInfos.Length > 1 Then
						' The first link uses the source table itself rather than
						' Table(linkInfo.VonTab), so the chain is anchored on the caller's
						' filtered rows.
						sql = $"INNER JOIN {sourceTable.NameSql} ON {baseTable.Column(linkInfo.NachTabKey).FullNameSql} = {sourceTable.Column(linkInfo.VonTabKey).FullNameSql}"
					ElseIf idx < linkInfos.Length Then
						sql = $"INNER JOIN {vonTable.NameSql} ON {baseTable.Column(linkInfo.NachTabKey).FullNameSql} = {vonTable.Column(linkInfo.VonTabKey).FullNameSql} {sql}"
					Else '//letzter Key
						' DISTINCT removes base rows that the joins would otherwise repeat.
						sql = $"SELECT DISTINCT {baseTable.NameSql}.* FROM {baseTable.NameSql} INNER JOIN {vonTable.NameSql} ON {baseTable.Column(linkInfo.NachTabKey).FullNameSql} = {vonTable.Column(linkInfo.VonTabKey).FullNameSql} {sql}"
					End If
				Next linkInfo

				Dim vi As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql}
				DbObject.CreateView(vi)
				' After the loop, baseTable holds the last link's NachTab, which is both the
				' registered base and the source of the catalog entry.
				TableManager.Add(resultTab, linkInfos(linkInfos.GetUpperBound(0)).NachTab)
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			End If
		End Function

		''' <summary>
		''' Joins two tables on every column pair in linkCols, combined with AND. Two pairs give
		''' t1.a = t2.x AND t1.b = t2.y. The view is registered under sourceTab1's base table, but
		''' no catalog entry is copied here.
		''' </summary>
		Public Overrides Function CreateTempTableLink( _
		 sourceTab1 As String, sourceTab2 As String, linkCols As IGisData.CreateTempTableLinkCols(), resultTab As String) As IGisData.ITable

			Dim sourceTable1 As IGisData.ITable
			Dim sourceTable2 As IGisData.ITable
			Dim resultTable As IGisData.ITable = Table(resultTab)
			Dim baseTable As String = TableManager.GetBaseTableName(sourceTab1, False)

			sourceTable1 = Table(sourceTab1)
			sourceTable2 = Table(sourceTab2)

			' The Select is lazy and runs only at ToArray. Each Column call produces its SQL text
			' right away, so the per-table column cache is not an issue.
			Dim whereClauses As IEnumerable(Of String) = linkCols.Select(Function(singlelink) $"{sourceTable1.Column(singlelink.LinkCol1).FullNameSql} = {sourceTable2.Column(singlelink.LinkCol2).FullNameSql}")

			Dim sql As String = $"SELECT * FROM {sourceTable1.NameSql} JOIN {sourceTable2.NameSql} ON {whereClauses.ToArray().Join(" AND ")}"

			Dim vi As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql}
			DbObject.CreateView(vi)

			TableManager.Add(resultTab, baseTable)

			Return resultTable
		End Function

		''' <summary>
		''' Erzeugt eine temporäre Tabelle aus dem übergebenen DataTable.
		''' </summary>
		''' <param name="resultTab">Ergebnis-Tabelle</param>
		''' <param name="resultTabDt">Inhalt der Ergebnis-Tabelle</param>
		Public Overrides Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable) As IGisData.ITable
			' Uses the default selection table as the intermediate store for the rows.
			Return CreateTempTableFromDataTable(resultTab, baseTableName, resultTabDt, DefaultSelectionTableName)
		End Function

		''' <summary>
		''' The order matters. The old intermediate table is dropped, the DataTable is written as a
		''' real table, that table is registered under baseTableName, and the selection is pointed
		''' at it. Only then does CreateTempTableFromSelection join the base table to it on the
		''' primary key.
		''' </summary>
		Public Overrides Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable, intermediateTab As String) As IGisData.ITable
			If intermediateTab.IsEmpty Then intermediateTab = DefaultSelectionTableName

			Dim intermediateTable As IGisData.ITable = Table(intermediateTab)

			If intermediateTable.Open Then intermediateTable.Drop()

			DbObject.CreateTableFromDatatableWithContent(resultTabDt, intermediateTable.UserTableName, intermediateTable.Schema)

			TableManager.Add(intermediateTab, baseTableName)
			Selection.Set(IGis.TableType.Base, baseTableName, intermediateTab)

			Return CreateTempTableFromSelection(resultTab, intermediateTab)
		End Function

		''' <summary>
		''' Creates a real table and registers it as a base table, not a temporary one.
		''' UserTableName is resolved before that registration, so a name that is not yet a base
		''' table carries the session suffix.
		''' </summary>
		Public Overrides Function CreateTableFromDataTable(resultTab As String, resultTabDt As DataTable) As IGisData.ITable
			Dim table As IGisData.ITable = Me.Table(resultTab)

			If table.Open Then table.Drop()

			DbObject.CreateTableFromDatatableWithContent(resultTabDt, table.UserTableName, table.Schema)
			TableManager.AddBaseTable(New TableManager.TableInfo With {
			  .Name = table.UserTableName,
			  .Schema = table.Schema,
			  .DataGis = table.DataGis})

			Return table
		End Function

		''' <summary>
		''' Erzeugt aus der Selection die Temporäre Tabelle 'resultTab'.
		''' </summary>
		Public Overrides Function CreateTempTableFromSelection(resultTab As String) As IGisData.ITable
			' Uses whatever table the current selection names.
			Return CreateTempTableFromSelection(resultTab, Selection.Name)
		End Function

		''' <summary>
		''' Builds a view of base rows whose single primary key appears in the selection table. If
		''' the resolved base does not exist but its own base table does, the code steps up one
		''' level.
		''' </summary>
		Public Overrides Function CreateTempTableFromSelection(resultTab As String, selectionName As String) As IGisData.ITable
			Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(selectionName, True)

			If Not baseTable.Open AndAlso baseTable.BaseTable.Open Then baseTable = baseTable.BaseTable

			Dim fromSelTable As IGisData.ITable = Table(selectionName)
			Dim resultTable As IGisData.ITable = Table(resultTab)

			' PrimaryKeyColumns reads the key of the TableInfo's BaseTable, so views inherit their
			' base table's key.
			Dim colList As List(Of IGisData.ITable.IColumn) = baseTable.PrimaryKeyColumns

			If colList.Count = 1 Then
				Dim pk As IGisData.ITable.IColumn = colList.First

				' An existing result table or view is dropped first, so the same result name can
				' be rebuilt.
				If resultTable.Open Then resultTable.Drop()

				Dim sql As String = $"SELECT a.* FROM {baseTable.NameSql} a " &
				 $"INNER JOIN {fromSelTable.NameSql} b ON a.{baseTable.Column(pk.Name).NameSql} = b.{fromSelTable.Column(pk.Name).NameSql}"

				DbObject.CreateView(New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql})
				TableManager.Add(resultTab, baseTable.UserTableName)
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			ElseIf colList.Count = 0 Then
				' Zero key columns raises ERR_0093 and several raise ERR_0094, because the join
				' needs exactly one key.
				Throw New WarningException(String.Format(Resources.Resources.ERR_0093, baseTable.UserTableName), 0)
			ElseIf colList.Count > 1 Then
				Throw New WarningException(String.Format(Resources.Resources.ERR_0094, baseTable.UserTableName, Environment.NewLine), 0)
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Same single-key join as the overload above, but the view projects only the listed base
		''' columns, each prefixed with "a.". The result is not dropped first here.
		''' </summary>
		Public Overrides Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As IGisData.ITable
			Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(Selection.Name, True)
			Dim fromSelTable As IGisData.ITable = Table(Selection.Name)
			Dim resultTable As IGisData.ITable = Table(resultTab)
			Dim primaryKeyCols As List(Of IGisData.ITable.IColumn) = baseTable.PrimaryKeyColumns

			If primaryKeyCols.Count = 1 Then
				Dim pk As IGisData.ITable.IColumn = primaryKeyCols.First
				Dim colListString As String = (From c In colList Select $"a.{baseTable.Column(c).NameSql}").ToList.Join(", ")

				Dim sql As String = $"SELECT {colListString} FROM {baseTable.NameSql} a " &
				 $"INNER JOIN {fromSelTable.NameSql} b ON a.{baseTable.Column(pk.Name).NameSql} = b.{fromSelTable.Column(pk.Name).NameSql}"

				DbObject.CreateView(New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql})
				TableManager.Add(resultTab, baseTable.UserTableName)
				Table(resultTable.UserTableName).MakeMappable(baseTable)

				Return resultTable
			ElseIf primaryKeyCols.Count = 0 Then
				Throw New WarningException(String.Format(Resources.Resources.ERR_0093, baseTable.UserTableName), 0)
			ElseIf primaryKeyCols.Count > 1 Then
				Throw New WarningException(String.Format(Resources.Resources.ERR_0094, baseTable.UserTableName, Environment.NewLine), 0)
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Writes the selection's current rows as a real table in the default schema. It registers
		''' that table under the base of TblSelectionMi and copies its catalog entry, then rebuilds
		''' resultTab from the selection.
		''' </summary>
		Public Overrides Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As IGis.TableType) As IGisData.ITable
			Dim tblName As String = Table(resultTab).UserTableName
			Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(TblSelectionMi, False)

			DbObject.CreateTableFromDatatableWithContent(Selection.Data, tblName, "")
			TableManager.Add(resultTab, baseTable.UserTableName)
			Table(tblName).MakeMappable(baseTable)

			Return CreateTempTableFromSelection(resultTab)
		End Function

		''' <summary>
		''' Wird nur in Basis-Gruppen-Tabellen benötigt, da sonst GetAllData reicht.
		''' </summary>
		''' <param name="sourceTab">Temporäre Tabelle</param>
		Public Overrides Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As IGisData.ITable
			' Without a shared name, the view filters the base table by the source's key values.
			' With sourceTab equal to baseTableName, it simply selects the whole base table.
			Dim sourceTable As IGisData.ITable = Table(sourceTab)
			Dim baseTable As IGisData.ITable = Table(baseTableName)
			Dim resultTable As IGisData.ITable = Table(resultTab)
			Dim sql As String

			If sourceTab <> baseTableName Then
				Dim sourceDt As DataTable = sourceTable.GetDataTable()
				Dim pkCol As String = baseTable.PrimaryKeyColumn
				Dim sourceValueList As New List(Of String)
				Dim pkDataType As String = sourceDt.Columns(pkCol).DataType.FullName

				' Integer keys are listed as they are and string keys are quoted. Any other key
				' type stops with the WRN_0116 warning, which names the key's .NET type. For
				' example, keys 3 and 7 give IN (3,7).
				If pkDataType = GetType(Short).FullName OrElse pkDataType = GetType(Integer).FullName OrElse pkDataType = GetType(Long).FullName Then
					sourceValueList.AddRange(sourceDt.AsEnumerable.Select(Function(dr) dr.GetString(pkCol, "", DataRowVersion.Default, False)))
				ElseIf pkDataType = GetType(String).FullName Then
					sourceValueList.AddRange(sourceDt.AsEnumerable.Select(Function(dr) Me.HandleQuotes(dr.GetString(pkCol, "", DataRowVersion.Default, False))))
				Else
					Throw New WarningException(String.Format(Resources.Resources.WRN_0116, TableManager.GetBaseTableName(sourceTab, False), sourceDt.Columns(pkCol).DataType.Name), 0)
				End If

				sql = $"SELECT * FROM {baseTable.NameSql} WHERE {baseTable.Column(pkCol).NameSql} IN ({sourceValueList.Join(",")})"
			Else
				sql = $"SELECT * FROM {baseTable.NameSql}"
			End If

			Dim viewInfo As New ViewInfo With {.ViewName = resultTable.UserTableName, .ViewSchema = resultTable.Schema, .ViewSql = sql}
			DbObject.CreateView(viewInfo)
			TableManager.Add(resultTab, baseTableName)
			Table(resultTable.UserTableName).MakeMappable(baseTable)

			Return resultTable
		End Function

		''' <param name="sourceTab">temporäre Tabelle</param>
		Public Overrides Function CreateTempTableFromNewRecord( _
		 sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As IGisData.ITable

			' Wraps the single key and value into a one-element array for the ParamArray overload.
			Return CreateTempTableFromNewRecord(sourceTab, resultTab, New KeyValuePair(Of String, Object)() {New KeyValuePair(Of String, Object)(valKeyColName, keyValue)})
		End Function

		''' <param name="sourceTab">temporäre Tabelle</param>
		Public Overrides Function CreateTempTableFromNewRecord( _
		 sourceTab As String, resultTab As String, ParamArray keyValues As KeyValuePair(Of String, Object)()) As IGisData.ITable

			' GetDataTable(-1, -1) returns the table's columns with no rows, so NewRow gets the
			' column defaults. The new row is saved through SaveDataTable. Its key is then found
			' again and handed to CreateTempTable.
			Dim sourceTable As IGisData.ITable = Table(sourceTab)

			'Die Default-Werte der Datensätze werden bei der Erstellung festgelegt
			Dim dt As DataTable = sourceTable.GetDataTable(-1, -1)
			Dim dr As DataRow = dt.NewRow

			'Neuen Wert als Attribut-Wert eintragen
			For Each kv As KeyValuePair(Of String, Object) In keyValues
				' Each key must name an existing column of the source table, or the DataRow
				' indexer throws.
				dr(kv.Key) = kv.Value
			Next kv

			dt.Rows.Add(dr)
			sourceTable.SaveDataTable(dt)

			'Spalte für neuen Wert ermitteln
			Dim pkCol As IGisData.ITable.IColumn = sourceTable.Column(sourceTable.PrimaryKeyColumn)

			'Datensatz aus der Basis-Tabelle ermitteln
			Dim sql As String = $"SELECT TOP 1 {pkCol.NameSql} FROM {sourceTable.NameSql} a WHERE a.{sourceTable.Column(keyValues(0).Key).NameSql} = {HandleQuotes(keyValues(0).Value.ToString())} ORDER BY {pkCol.NameSql} DESC"

			'Verknüpfung zwischen Datensatz aus der Basis-Tabelle und der WGID
			Dim keyString As String = ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(sql), "")

			' The primary key's name, not RowId, is passed, so CreateTempTable treats keyString as
			' a stored value.
			Return CreateTempTable(sourceTab, resultTab, pkCol.Name, keyString, True)
		End Function

#End Region

		'---------------------------------------------------------------------------------------------------
		' Selection
		'---------------------------------------------------------------------------------------------------

#Region "Selection"

		''' <param name="tblName">Temporäre Tabelle</param>
		''' <param name="baseTable">Basis-Tabelle</param>
		Public Overrides Function CreateSelectionFromTable(tblName As String, baseTable As String) As Boolean
			' Only records the selection. No SQL runs, and an empty base name is resolved through
			' TableManager.
			If baseTable.IsEmpty Then
				baseTable = TableManager.GetBaseTableName(tblName, True)
			End If

			Selection.Set(IGis.TableType.Base, baseTable, tblName)

			Return True
		End Function

		''' <summary>
		''' The table must exist, or an exception built from DLG_0120 is thrown. An empty or null
		''' index list returns False without touching the selection.
		''' </summary>
		Public Overrides Function CreateSelectionFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean
			If Not Table(tblName).Open Then Throw New Exception(String.Format(Resources.Resources.DLG_0120, tblName))

			If indList.IsNull OrElse indList.Count = 0 Then
				Return False
			End If

			Dim baseTable As IGisData.ITable = Table(tblName)
			Dim baseTableName As String = TableManager.GetBaseTableName(tblName, True)

			' For string key columns the caller's ArrayList is modified in place, and each entry
			' is replaced by its quoted form.
			If Table(tblName).Column(keyCol).DataTyp = IGisData.ITable.IColumn.ColDataType.String Then
				For i As Integer = 0 To indList.Count - 1
					indList(i) = HandleQuotes(CStr(indList(i)))
				Next i
			End If

			' Entries are joined with ", " into the IN list. For example, 4 and 9 give IN (4, 9).
			Dim vals As String = indList.ToArray().Join(", ")
			Dim sql As String = $"SELECT * FROM {baseTable.NameSql} a WHERE a.{baseTable.Column(keyCol).NameSql} IN ({vals})"

			Dim selectionTable As IGisData.ITable = Table(DefaultSelectionTableName)

			' The default selection table is dropped and recreated as a view over tblName, then
			' the selection is pointed at it under the resolved base name.
			selectionTable.Drop()
			DbObject.CreateView(New ViewInfo With {.ViewName = selectionTable.UserTableName, .ViewSchema = selectionTable.Schema, .ViewSql = sql})


			Selection.Set(IGis.TableType.Base, baseTableName, DefaultSelectionTableName)

			Return True
		End Function

#End Region

		''' <summary>
		''' Loads each named table in full, including the generated RowId column, into one DataSet.
		''' </summary>
		Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet
			Dim ds As New DataSet

			For Each dt As DataTable In lstTables.Select(Function(s) Table(s).GetDataTable())
				ds.AddDataTable(dt)
			Next

			Return ds
		End Function

		Public Overrides Function GetColumnFromTableFunctionTempValue( _
		 selTableName As String, baseTableName As String, fromSelTableName As String, fromBaseTableName As String, columnName As String, fkt As String, linkInfos As ILink.LinkInfo()) As Object

			' Reads the first row's value of the column named by fkt in fromSelTableName.
			Return Table(fromSelTableName).GetRawValue(fkt, 0)
		End Function

		Public Overrides Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String, fkt As String) As Object
			Throw New NotImplementedException("GetColumnFunctionTempValue")
		End Function

		''' <summary>
		''' An iterator, so each table is read only when the caller reaches it. Hidden columns are
		''' removed before each DataTable is yielded.
		''' </summary>
		Public Overrides Iterator Function ExportData(lstTables As List(Of String)) As IEnumerable(Of DataTable)
			For Each tblName As String In lstTables
				Dim dt As DataTable = Table(tblName).GetDataTable()

				dt = RemoveHiddenColumns(dt, False)

				Yield dt
			Next
		End Function

		''' <summary>
		''' Löscht alle temporären Tabellen der Sitzung.
		''' </summary>
		Public Overrides Sub CloseTempTables()
			Try
				' Lists every table whose name ends with "_" plus the session id, matched
				' case-insensitively. ToList takes a snapshot before any drop. Each table is
				' dropped and its catalog entry removed.
				For Each dbTable In DbObject.GetTables("").Where(Function(tbl) tbl.Name.EndsWithIC("_" & SessionId)).Select(Function(tbl) tbl).ToList()
					Dim table As IGisData.ITable = Me.Table(dbTable.Name, dbTable.Schema)

					table.Drop()
					table.RemoveMappable()
				Next
			Catch ex As Exception
				' Because the Try wraps the whole loop, the first failure is logged and the
				' remaining tables are left in place.
				Globals.Info.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
			End Try
		End Sub

#Region "TableInfo"

		''' <summary>
		''' Holds only the selection table's name and its base table's name. Row counts and data are
		''' read from the database on every access.
		''' </summary>
		Private Class SelectionInfo
			Inherits BaseSelectionInfo
      Private _name As String
      Private _selectionBaseTable As String

			Private ReadOnly _DbDataGis As Data

			Public Sub New(dataGis As Data)
				_name = TblSelectionDb
				_DbDataGis = dataGis
				_name = dataGis.DefaultSelectionTableName
			End Sub

			Public Overrides ReadOnly Property BaseTableName() As String
				Get
					Return _selectionBaseTable
				End Get
			End Property

			Public Overrides ReadOnly Property BaseTableType() As IGis.TableType
				Get
					Return IGis.TableType.Base
				End Get
			End Property

			''' <summary>
			''' The two-argument Set changes only the base table and keeps the current selection
			''' name.
			''' </summary>
			Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String)
				_selectionBaseTable = baseTblName
			End Sub

			Public Overrides ReadOnly Property FirstRowHasObject() As Boolean
				Get
					Throw New NotImplementedException("FirstRowHasObject")
				End Get
			End Property

			Public Overrides ReadOnly Property Name() As String
				Get
					Return _name
				End Get
			End Property

			''' <summary>
			''' Changes both names, so later CreateTempTableFromSelection calls read from selName.
			''' </summary>
			Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String, selName As String)
				_selectionBaseTable = baseTblName
				_name = selName
			End Sub

			Public Overrides Sub Close()
				DbDataGis.Table(Name).Close()
			End Sub

			Public Overrides ReadOnly Property RowCount() As Integer
				Get
					' Counts rows live. A result that cannot be converted gives -1.
					Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM {DbDataGis.Table(Name).NameSql}"), -1)
				End Get
			End Property

			Public Overrides ReadOnly Property Data() As DataTable
				Get
					Dim table As IGisData.ITable = DbDataGis.Table(Name)

					Return table.GetDataTable()
				End Get
			End Property

			Public Overrides ReadOnly Property Data(colList As List(Of String)) As DataTable
				Get
					Dim baseTable As IGisData.ITable = DbDataGis.Table(Name)

					Return baseTable.GetDataTable(colList)
				End Get
			End Property

			Private ReadOnly Property DbDataGis() As Data
				Get
					Return _DbDataGis
				End Get
			End Property
		End Class

		''' <summary>
		''' Wraps one table or view for a single call site, caching metadata lazily per instance.
		''' The name is first normalised by CheckName with the session id. UserTableName then
		''' decides whether the session suffix is applied.
		''' </summary>
		Private Class TableInfo
			Inherits BaseTableInfo
      Private _Name As String

			Private _colsInfo As ColumnsInfo
			Private _rowsInfo As RowsInfo
			Private _colInfo As ColumnInfo
			''' <summary>
			''' Nullable so that a cached False is distinct from "not yet queried". MakeMappable and
			''' RemoveMappable reset it to Nothing.
			''' </summary>
			Private _mappable As Boolean?
			Private _mappableColumn As String
			Private _userTableName As String
			Private _temporary As Boolean?
			Private _dtSchema As DataTable
			Private _primaryKeyColumNames As List(Of String)
			Private _primaryKeyColumns As List(Of IGisData.ITable.IColumn)
			Private _primaryKeyColumn As String
			Private _primaryKeyName As String

			Public Sub New(name As String, dataGis As Data)
				MyBase.New(dataGis)

				_Name = CheckName(name, DbDataGis.SessionId)
			End Sub

			Public Sub New(name As String, schema As String, dataGis As Data)
				Me.New(name, dataGis)

				_schema = schema
			End Sub

#Region "Properties TableInfo"

			Public Overrides ReadOnly Property Columns() As IGisData.ITable.IColumns
				Get
					If _colsInfo.IsNull Then _colsInfo = New ColumnsInfo(Me)

					Return _colsInfo
				End Get
			End Property

			Public Overrides ReadOnly Property Mappable() As Boolean
				Get
					If Not _mappable.HasValue Then
						' Counts catalog rows matching this table's name and owner, ignoring case.
						' If the catalog table is missing, the scalar is empty and converts to -1,
						' so the result is False.
						_mappable = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG')(SELECT COUNT(*) FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE UPPER([TABLENAME]) = UPPER('{UserTableName}') AND UPPER([OWNERNAME]) = UPPER('{Schema}'))"), -1) > 0
					End If

					Return _mappable.GetValueOrDefault
				End Get
			End Property

			Public ReadOnly Property MappableColumn() As String
				Get
					If _mappableColumn.IsEmpty Then
						' Looks the spatial column up by table name only. An empty answer is not
						' remembered, so every read queries again until a column name is found.
						_mappableColumn = ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar($"IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG')(SELECT [SPATIALCOLUMN] FROM [MapInfo].[MAPINFO_MAPCATALOG] WHERE [TABLENAME] = '{UserTableName}')"), "")
					End If

					Return _mappableColumn
				End Get
			End Property

			Public Overrides ReadOnly Property Name() As String
				Get
					Return _Name
				End Get
			End Property

			Public Overrides ReadOnly Property UserTableName() As String
				Get
					' Registered base tables that are not also temporary keep their plain name.
					' Everything else gets the session suffix; for example "result" with session
					' "1234" becomes "result_1234". The choice is cached per instance.
					If _userTableName.IsEmpty Then
						If DbDataGis.TableManager.IsBaseTable(Name) AndAlso Not DbDataGis.TableManager.IsTempTable(Name) Then
							_userTableName = Name
						Else
							_userTableName = $"{Name}_{DbDataGis.SessionId}"
						End If
					End If

					Return _userTableName
				End Get
			End Property

			Public Overrides ReadOnly Property Open() As Boolean
				Get
					' Not cached: each read asks the database whether the object exists now.
					Return DbDataGis.DbObject.TableExists(UserTableName, Schema)
				End Get
			End Property

			Public Overrides ReadOnly Property Rows() As IGisData.ITable.IRows
				Get
					If _rowsInfo.IsNull Then _rowsInfo = New RowsInfo(Me, DbDataGis)

					Return _rowsInfo
				End Get
			End Property

			Public Overrides ReadOnly Property Temporary() As Boolean
				Get
					If Not _temporary.HasValue Then
						' Decided only by the session suffix, compared case-insensitively, and
						' cached after the first read.
						_temporary = UserTableName.EndsWithIC($"_{DbDataGis.SessionId}")
					End If

					Return _temporary.Value
				End Get
			End Property

			Public Overrides ReadOnly Property Schema() As String
				Get
					' Lookup order: an explicit schema, then the one TableManager knows, then the
					' database default. An empty result repeats the lookups on the next read.
					If _schema.IsEmpty Then _schema = DbDataGis.TableManager.GetTableSchema(Name)

					If _schema.IsEmpty Then _schema = DbDataGis.DbObject.DefaultSchema()

					Return _schema
				End Get
			End Property

			Public ReadOnly Property SchemaTable() As DataTable
				Get
					If _dtSchema.IsNull Then
						' Cached after the first read. It drives ColumnsInfo.Count and the
						' index-based column names, so columns added later are not seen by this
						' instance.
						_dtSchema = DbDataGis.DbObject.GetSchemaTable(UserTableName, Schema)
					End If

					Return _dtSchema
				End Get
			End Property

			Public Overrides ReadOnly Property TableType() As IGis.TableType
				Get
					Return IGis.TableType.Base
				End Get
			End Property

			Private ReadOnly Property PrimaryKeyColumNames() As List(Of String)
				Get
					If _primaryKeyColumNames Is Nothing Then
						' Read from BaseTable because views have no primary key constraint.
						' Temporary views therefore report their base table's key.
						_primaryKeyColumNames = DbDataGis.DbObject.GetPrimaryKeyColumnNames(BaseTable.Name, BaseTable.Schema)
					End If

					Return _primaryKeyColumNames
				End Get
			End Property

			Public Overrides ReadOnly Property PrimaryKeyColumns() As List(Of IGisData.ITable.IColumn)
				Get
					If _primaryKeyColumns Is Nothing Then
						' Builds one name-based ColumnInfo per key column and caches the list.
						_primaryKeyColumns = PrimaryKeyColumNames.Select(Function(pk) New ColumnInfo(Me, pk, DbDataGis)).Cast(Of IGisData.ITable.IColumn).ToList
					End If

					Return _primaryKeyColumns
				End Get
			End Property

			Public Overrides ReadOnly Property PrimaryKeyColumn() As String
				Get
					' The first key column, or "" when there is none. Composite keys are reduced
					' to their first column here.
					If _primaryKeyColumn.IsNullOrEmpty Then
						Dim firstPk As String = PrimaryKeyColumNames.FirstOrDefault

						_primaryKeyColumn = If(firstPk.IsNotNull, firstPk, "")
					End If

					Return _primaryKeyColumn
				End Get
			End Property

			Public ReadOnly Property PrimaryKeyName() As String
				Get
					' Exactly one key column is required: none raises a warning and several raise
					' NotSupportedException. The value is cached only on success.
					If _primaryKeyName.IsNull Then
						If PrimaryKeyColumns.Count = 0 Then
							Throw New WarningException($"Die Tabelle {Name.Highlight} hat keinen Primärschlüssel!", 0)
						End If

						If PrimaryKeyColumns.Count > 1 Then
							Throw New NotSupportedException("Zusammengesetzte Primärschlüssel werden nicht unterstützt!")
						End If

						_primaryKeyName = PrimaryKeyColumns.First.Name
					End If

					Return _primaryKeyName
				End Get
			End Property

			Private ReadOnly Property DbDataGis() As Data
				Get
					Return CType(DataGis, Data)
				End Get
			End Property

			''' <summary>
			''' Handle for one column, identified either by name or by position in SchemaTable. Most
			''' properties query the database on each access.
			''' </summary>
			Private Class ColumnInfo
				Inherits BaseColumnInfo
       Private _name As String

				Public Sub New(table As TableInfo, dataGis As Data)
					MyBase.New(table, dataGis)
				End Sub

				Public Sub New(table As TableInfo, name As String, dataGis As Data)
					MyBase.New(table, dataGis)

					_name = name
					' -1 marks a column made by name. TableInfo.Column(index) compares indexes, so
					' a name-based cached column never matches a positional request.
					_Index = -1
				End Sub

				Public Sub New(table As TableInfo, index As Integer, dataGis As Data)
					MyBase.New(table, dataGis)

					_Index = index
				End Sub

#Region "Properties ColumnInfo"

				Public Overrides ReadOnly Property Caption() As String
					Get
						Throw New NotImplementedException("ColumnInfo Caption")
					End Get
				End Property

				Public Overrides Function ExecuteScalarAggregateDouble(funktion As IGisData.ITable.IColumn.AggregateFunction) As Double
					' The scalar is parsed from its ToString. A NULL aggregate, such as on an
					' empty table, gives "" and the Parse calls throw FormatException.
					Return Double.Parse(ExecuteScalarAggregateObject(funktion).ToString())
				End Function

				Public Overrides Function ExecuteScalarAggregateInteger(funktion As IGisData.ITable.IColumn.AggregateFunction) As Integer
					Return Integer.Parse(ExecuteScalarAggregateObject(funktion).ToString())
				End Function

				Public Overrides Function ExecuteScalarAggregateLong(funktion As IGisData.ITable.IColumn.AggregateFunction) As Long
					Return Long.Parse(ExecuteScalarAggregateObject(funktion).ToString())
				End Function

				Public Overrides Function ExecuteScalarAggregateString(funktion As IGisData.ITable.IColumn.AggregateFunction) As String
					Return ExecuteScalarAggregateObject(funktion).ToString()
				End Function

				Private Function ExecuteScalarAggregateObject(funktion As IGisData.ITable.IColumn.AggregateFunction) As Object
					' The enum value's name becomes the SQL function name in the query.
					Dim sql As String = $"SELECT {funktion}({NameSql}) FROM {Table.NameSql}"

					Return DbDataGis.DbObject.ExecuteScalar(sql)
				End Function

				Public Overrides ReadOnly Property DataTyp() As IGisData.ITable.IColumn.ColDataType
					Get
						' Queried on every access, with the .NET type name mapped through
						' GetColDataTypeMapping. Callers such as Width and UpdateWithValue each
						' trigger a round trip.
						Dim dt As String = DbDataGis.DbObject.GetColumnDataType(Table.UserTableName, Name, Table.Schema)

						Return GetColDataTypeMapping(dt)
					End Get
				End Property

				Public Overrides ReadOnly Property DecPlaces() As Integer
					Get
						Dim retVal As Integer = 0

						' Only decimals have a scale; other types give 0. The scale is read from
						' the base table's INFORMATION_SCHEMA entry, and a missing row gives -1.
						If DataTyp = IGisData.ITable.IColumn.ColDataType.Decimal Then
							Dim baseTableInfo As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
							Dim sql As String = $"SELECT NUMERIC_SCALE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '{baseTableInfo.UserTableName}' AND TABLE_SCHEMA = '{baseTableInfo.Schema}' AND Column_Name = '{Name}'"

							retVal = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sql), -1)
						End If

						Return retVal
					End Get
				End Property

				Public Overrides ReadOnly Property Exists() As Boolean
					Get
						' True when the table's column metadata contains this name, compared
						' ignoring case.
						Return DbDataGis.DbObject.GetTableInfo(Table.UserTableName, Table.Schema).ColumnInfos.Any(Function(colInfo As IColumnInfo) colInfo.ColumnName.IsEqual(Name, True))
					End Get
				End Property

				Private _Index As Integer

				Public Overrides ReadOnly Property Index() As Integer
					Get
						Return _Index
					End Get
				End Property

				Public Overrides ReadOnly Property IsIndexed() As Boolean
					Get
						Throw New NotImplementedException("ColumnInfo Index")
					End Get
				End Property

				Public Overrides ReadOnly Property Name() As String
					Get
						If _name.IsNull Then
							' A column created by position gets its name from the "ColumnName"
							' field of that SchemaTable row on first read.
							_name = DbTableInfo.SchemaTable.Rows(Index).GetString("ColumnName", "", DataRowVersion.Default, True)
						End If

						Return _name
					End Get
				End Property

				Public Overrides ReadOnly Property NameSql() As String
					Get
						' Goes through Data.HandleColumnName, and so through DbObject, not through
						' TableInfo's private bracket helper.
						Return DbDataGis.HandleColumnName(Name)
					End Get
				End Property

				Public Overrides ReadOnly Property FullNameSql() As String
					Get
						' Qualified with the table's SQL name so it can be used in joins where
						' both sides share column names.
						Return $"{Table.NameSql}.{NameSql}"
					End Get
				End Property

				Public Overrides ReadOnly Property Width() As Integer
					Get
						Dim colname As String
						' Strings report CHARACTER_MAXIMUM_LENGTH and everything else
						' NUMERIC_PRECISION, both taken from the base table. Types without a
						' precision, such as dates, return NULL, which becomes -1.
						Select Case DataTyp
						Case IGisData.ITable.IColumn.ColDataType.String
							colname = "CHARACTER_MAXIMUM_LENGTH"
						Case Else
							colname = "NUMERIC_PRECISION"
						End Select

						Dim baseTableInfo As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
						Dim sql As String = $"SELECT {colname} from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '{baseTableInfo.UserTableName}' AND TABLE_SCHEMA = '{baseTableInfo.Schema}' AND Column_Name = '{Name}'"

						Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sql), -1)
					End Get
				End Property

				Private ReadOnly Property DbDataGis() As Data
					Get
						Return CType(Me.BaseDataGis, Data)
					End Get
				End Property

				Private ReadOnly Property DbTableInfo() As TableInfo
					Get
						Return CType(BaseTableInfo, TableInfo)
					End Get
				End Property

#End Region

#Region "Functions ColumnInfo"

				Private ReadOnly Property TmpPrepareTableName() As String
					Get
						' One fixed name per session, so all prepare calls in a session share a
						' single helper view.
						Return $"tmpGetFunctionValue_{DbDataGis.SessionId}"
					End Get
				End Property

				Private Function CreateTmpPrepareTable() As IGisData.ITable
					Return CreateTmpPrepareTable(Table.UserTableName)
				End Function

				Private Function CreateTmpPrepareTable(tblName As String) As IGisData.ITable
					Dim refTable As IGisData.ITable = DbDataGis.Table(TmpPrepareTableName)
					Dim fromTable As IGisData.ITable = DbDataGis.Table(tblName)
					' The helper view selects every column of the given table, so updates through
					' it reach that table's rows.
					Dim viewInfo As New ViewInfo With {.ViewName = refTable.UserTableName, .ViewSchema = refTable.Schema, .ViewSql = $"SELECT * FROM {fromTable.NameSql}"}

					DbDataGis.DbObject.CreateView(viewInfo)

					Return refTable
				End Function

				Public Overrides Function PrepareFunctionValue(fkt As String) As String
					Dim refTable As IGisData.ITable = CreateTmpPrepareTable()
					' SQL Server lets a simple single-table view be updated, so this UPDATE writes
					' through the helper view into the underlying table. The returned value is the
					' helper's Name, without the suffix.
					Dim sql As String = $"UPDATE {refTable.NameSql} SET {NameSql} = {fkt}"

					DbDataGis.Execute(sql, True)

					Return refTable.Name
				End Function

				Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo()) As String
					Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
				End Function

				Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), dynamic As Boolean) As String
					Dim fromTable As IGisData.ITable = CreateTmpPrepareTable(GetTableName(fromTableName))
					' The function is evaluated as a scalar subquery over the helper view. It must
					' yield one value, or SQL Server raises an error. The helper is closed
					' afterwards, which drops it because its name is temporary.
					Dim update_string As String = $"UPDATE {Table.NameSql} SET {NameSql} = (SELECT {fkt} FROM {fromTable.NameSql})"

					DbDataGis.Execute(update_string, True)
					fromTable.Close()

					Return Table.Name
				End Function

				Public Overrides Sub UpdateWithFunction(fkt As String)
					Dim baseTableInfo As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
					' Requires a single primary key. The UPDATE targets the base table but is
					' limited to keys present in this table or view.
					Dim pk As IGisData.ITable.IColumn = Table.Column(DbTableInfo.PrimaryKeyName)
					Dim sql As String = $"UPDATE {baseTableInfo.NameSql} SET {NameSql} = {fkt} WHERE {pk.NameSql} IN (SELECT {pk.NameSql} FROM {Table.NameSql})"

					DbDataGis.Execute(sql, True)
				End Sub

				Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo())
					' Linking a table to itself needs no subquery, so the key-limited update is
					' used instead.
					If fromTableName = Table.Name Then
						UpdateWithFunction(fkt)

						Return
					End If

					UpdateWithFunction(fkt, fromTableName, linkInfos, False)
				End Sub

				Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), dynamic As Boolean)
					Dim fromTable As IGisData.ITable = DbDataGis.Table(fromTableName)
					' Sets every row of this table to the scalar result of fkt over fromTable.
					Dim update_string As String = $"UPDATE {Table.NameSql} SET {NameSql} = (SELECT {fkt} FROM {fromTable.NameSql})"

					DbDataGis.Execute(update_string, True)
				End Sub

				''' <summary>
				''' The value is formatted by column type before being spliced in. An empty DateTime
				''' becomes NULL and other dates and strings are quoted. Doubles and decimals are
				''' rewritten with the invariant "G" format, so 2.5 stays "2.5" with a period. Other
				''' types go in as given, and every row of the table is updated.
				''' </summary>
				Public Overrides Sub UpdateWithValue(value As String)
					Select Case DataTyp
					Case IGisData.ITable.IColumn.ColDataType.DateTime
						If value.IsEmpty Then
							value = "NULL"
						Else
							value = DbDataGis.DbObject.Hq(value)
						End If
					Case IGisData.ITable.IColumn.ColDataType.String
						value = DbDataGis.DbObject.Hq(value)
					Case IGisData.ITable.IColumn.ColDataType.Double
						value = value.ConvertTo(Of Double).ToString("G", Globalization.NumberFormatInfo.InvariantInfo)
					Case IGisData.ITable.IColumn.ColDataType.Decimal
						value = value.ConvertTo(Of Decimal).ToString("G", Globalization.NumberFormatInfo.InvariantInfo)
					End Select

					DbDataGis.Execute($"UPDATE {Table.NameSql} SET {NameSql} = {value}", True)
				End Sub

				Public Overrides Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos As ILink.LinkInfo())
					Throw New NotImplementedException("UpdateWithTableColumn ist für SQL Server noch nicht implementiert")
				End Sub

				Public Overrides Function GetAutoValue() As String
					Try
						' The next value is MAX + 1. A NULL maximum, as in an empty table,
						' converts to 0 and gives "1". If the query fails, numeric columns fall
						' back to "1" and others to "".
						Return (ObjectExtensions.ConvertToInt(DbDataGis.ExecuteScalar(GetAggregateSql(IGisData.DbExpression.max), True), 0) + 1).ToString
					Catch
						Select Case DataTyp
						Case IGisData.ITable.IColumn.ColDataType.Integer,
							IGisData.ITable.IColumn.ColDataType.Long,
							IGisData.ITable.IColumn.ColDataType.Double
							Return "1"
						Case Else
							Return ""
						End Select
					End Try
				End Function

				Public Overrides Function GetValueList() As ArrayList
					Dim table As DataTable = DbDataGis.DbObject.GetDataTable(Me.Table.UserTableName, $"SELECT DISTINCT {NameSql} FROM {Me.Table.NameSql} WHERE NOT {NameSql} IS NULL", True)
					Dim count As Integer = table.Rows.Count

					If count > 0 Then
						' Distinct non-null values, sorted in memory. A table with no such values
						' returns Nothing rather than an empty list.
						Dim list As New ArrayList(count - 1)

						For Each dr As DataRow In table.AsEnumerable
							list.Add(dr(0))
						Next

						list.Sort()

						Return list
					End If

					Return Nothing
				End Function

				Public Overrides Function GetMaxValue() As String
					Return DbDataGis.ExecuteScalar(GetAggregateSql(IGisData.DbExpression.max), True)
				End Function

				Public Overrides Function GetMinValue() As String
					Return DbDataGis.ExecuteScalar(GetAggregateSql(IGisData.DbExpression.min), True)
				End Function

				Private Function GetAggregateSql(aggregateFunction As IGisData.DbExpression) As String
					Dim colName As String = GetColumnQueryForMinMax()

					Return $"SELECT {Table.GetExpression(aggregateFunction, {colName})} FROM {Table.NameSql}"
				End Function

				Private Function GetColumnQueryForMinMax() As String
					If DataTyp = IGisData.ITable.IColumn.ColDataType.String Then
						' For string columns only the leading digits are used. PATINDEX finds the
						' first non-digit in the value plus a trailing space, and LEFT keeps what
						' precedes it. For example, "123abc" gives PATINDEX 4, then LEFT 3, then
						' 123. "abc" gives an empty string, which SQL Server converts to 0.
						Return $"CONVERT(INT, LEFT({NameSql},PATINDEX('%[^0-9]%',{NameSql}+' ')-1))"
					Else
						Return NameSql
					End If
				End Function

				Private Function GetTableName(tblName As String) As String
					' The constructor always yields an instance, so this returns its
					' UserTableName, suffixed unless it is a registered base table.
					Dim fromTable As New TableInfo(tblName, DbDataGis)

					If fromTable.IsNotNull Then
						Return fromTable.UserTableName
					Else
						Return ""
					End If
				End Function

#End Region

			End Class

			''' <summary>
			''' Column count and names come from the table's cached SchemaTable.
			''' </summary>
			Protected Class ColumnsInfo
				Inherits BaseColumnsInfo

				Private _table As TableInfo

				Public Sub New(table As TableInfo)
					_table = table
				End Sub

				Public Overrides ReadOnly Property Count() As Integer
					Get
						Return _table.SchemaTable.Rows.Count
					End Get
				End Property

				Public Overrides Sub Add(colName As String, dataType As IGisData.ITable.IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
					Throw New NotImplementedException("ColumnInfo Add")
				End Sub

				Public Overrides Function GetList() As List(Of String)
					Dim retVal As New List(Of String)

					For i As Integer = 0 To Count - 1
						Dim col As IGisData.ITable.IColumn = _table.Column(i)

						' Hidden columns are matched by lower-cased name. Columns whose type maps
						' to Undefined are left out as well.
						If Not HiddenColumns.Contains(col.Name.ToLower) AndAlso col.DataTyp <> IGisData.ITable.IColumn.ColDataType.Undefined Then
							retVal.Add(col.Name)
						End If
					Next

					Return retVal
				End Function

			End Class

			Protected Class RowsInfo
				Inherits BaseRowsInfo

				Private _Table As TableInfo
				Private ReadOnly _DbDataGis As Data

				Public Sub New(table As TableInfo, dataGis As Data)
					_Table = table
					_DbDataGis = dataGis
				End Sub

				Public Overrides ReadOnly Property Count() As Integer
					Get
						' Live COUNT(*), with -1 when the result cannot be converted.
						Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM {Table.NameSql}"), -1)
					End Get
				End Property

				Public Overrides ReadOnly Property Table() As IGisData.ITable
					Get
						Return _Table
					End Get
				End Property

				Private ReadOnly Property DbDataGis() As Data
					Get
						Return _DbDataGis
					End Get
				End Property

				Public Overrides Sub Add(selectNewRecord As Boolean)
					Throw New NotImplementedException("Add")
				End Sub

			End Class

#End Region

#Region "Functions TableInfo"

			''' <summary>
			''' Only the most recently requested column is cached. A different name, compared
			''' case-sensitively, replaces it, while objects already handed out stay valid.
			''' </summary>
			Public Overrides Function Column(colName As String) As IGisData.ITable.IColumn
				If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then
					_colInfo = New ColumnInfo(Me, colName, DbDataGis)
				End If

				Return _colInfo
			End Function

			Public Overrides Function Column(index As Integer) As IGisData.ITable.IColumn
				If _colInfo Is Nothing OrElse _colInfo.Index <> index Then
					_colInfo = New ColumnInfo(Me, index, DbDataGis)
				End If

				Return _colInfo
			End Function

			Public Overrides Function GetDataTable() As DataTable
				' -2 as the start row means "no TOP". Key columns are added to column lists by
				' default.
				Return GetDataTable(-2, -2, Nothing, "", True)
			End Function

			Public Overrides Function GetDataTable(colList As List(Of String)) As DataTable
				Return GetDataTable(-2, -2, colList, "", True)
			End Function

			Public Overrides Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
				Return GetDataTable(-2, -2, colList, sqlWhere, False)
			End Function

			Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
				Return GetDataTable(startRowId, endRowId, Nothing, "", True)
			End Function

			Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
				Return GetDataTable(startRowId, endRowId, colList, "", True)
			End Function

			Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable
				Return GetDataTable(startRowId, endRowId, colList, sqlWhere, True)
			End Function

			''' <summary>
			''' Builds and runs the SELECT, then adds the RowId column. Start -1 gives TOP 1 with
			''' the rows cleared afterwards, leaving only the schema. Start 0 gives TOP endRowId, -2
			''' gives all rows, and any other start throws NotSupportedException.
			''' </summary>
			Public Overloads Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String, ByRef addKeyCol As Boolean) As DataTable
				Dim maxRowId As Integer
				Dim hasKeyCol As Boolean
				Dim isReadOnly As Boolean
				Dim cols As New List(Of String)

				If colList.IsNotEmpty Then
					Dim pkColumn As String = PrimaryKeyColumn

					For idx As Integer = 0 To colList.Count - 1
						' Entries containing a double quote are skipped. If nothing remains,
						' Nothing is returned rather than selecting all columns.
						If Not colList(idx).Contains("""") Then
							cols.Add(HandleColumnName(colList(idx)))

							If colList(idx).IsEqual(pkColumn, True) Then hasKeyCol = True
						End If
					Next

					If cols.Count = 0 Then Return Nothing

					' The primary key is added when asked for and not already listed, so saved
					' rows can be matched back to the database.
					If Not hasKeyCol Then
						If addKeyCol AndAlso pkColumn.IsNotEmpty Then cols.Add(HandleColumnName(pkColumn))
					End If
				Else
					cols.Add("*")
				End If

				Dim colString As String = cols.Join(",")
				Dim topString As String = ""

				If startRowId = -1 Then
					topString = "TOP 1"
				ElseIf startRowId = 0 Then
					topString = $"TOP {endRowId}"
				ElseIf startRowId <> -2 Then
					Throw New NotSupportedException($"GetDataTable mit Startrowid = {startRowId}")
				End If

				If sqlWhere.IsNotEmpty(True) Then sqlWhere = $" WHERE {sqlWhere} "

				Dim sql As String = $"SELECT {topString} {colString} FROM {NameSql}{sqlWhere}"
				Dim dt As DataTable

				Try
					' If loading fails with an inner ArgumentException, the load is retried with
					' the last flag False, and the result is marked read-only.
					dt = DbDataGis.DbObject.GetDataTable(Name, sql, True)
				Catch ex As Exception
					If ex.InnerException?.GetType Is GetType(ArgumentException) Then
						dt = DbDataGis.DbObject.GetDataTable(Name, sql, False)
						isReadOnly = True
					Else
						Throw
					End If
				End Try

				SetAutoincrement(dt)

				If startRowId = -1 Then
					dt.Rows.Clear()
					dt.AcceptChanges()
				End If

				' RowId numbers the loaded rows 1..n. Seeding autoincrement at n + 1 lets new rows
				' continue the sequence; for example, 3 rows give 1, 2, 3 and the next new row
				' gets 4. AcceptChanges keeps the numbering from counting as edits.
				Dim rowIdCol As New DataColumn With {.ColumnName = DataGis.RowId, .DataType = GetType(Integer), .Caption = DataGis.RowId, .AllowDBNull = False}
				dt.Columns.Add(rowIdCol)

				For rowNo As Integer = 1 To dt.Rows.Count
					dt.Rows(rowNo - 1)(DbDataGis.KeyColName) = rowNo
				Next

				maxRowId = dt.Rows.Count

				Dim keyCol As DataColumn = dt.Columns(DbDataGis.KeyColName)
				keyCol.DefaultValue = Nothing
				keyCol.AutoIncrement = True
				keyCol.AutoIncrementSeed = maxRowId + 1
				keyCol.AutoIncrementStep = 1
				keyCol.ReadOnly = True

				dt.AcceptChanges()

				' Read-only tables, and tables that needed the fallback load, block adding,
				' editing and deleting through the default view.
				If [ReadOnly] OrElse isReadOnly Then
					dt.DefaultView.AllowNew = False
					dt.DefaultView.AllowEdit = False
					dt.DefaultView.AllowDelete = False
				End If

				Return dt
			End Function

			Private Sub SetAutoincrement(dt As DataTable)
				Try
					Dim baseTbl As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Name, True)
					' Finds a primary key column of the base table that belongs to a table with an
					' identity (IDENT_CURRENT not null) and marks it AutoIncrement. Any failure is
					' ignored and leaves the column unchanged.
					Dim pkColName As String = ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar($"SELECT column_name FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE OBJECTPROPERTY(OBJECT_ID(constraint_name), 'IsPrimaryKey') = 1 AND IDENT_CURRENT(Table_Name) is not null AND Table_Name='{baseTbl.Name}' AND TABLE_SCHEMA='{baseTbl.Schema}'"), "")

					If pkColName.IsNotEmpty AndAlso dt.Columns.Contains(pkColName.ToString) Then
						dt.Columns(pkColName.ToString).AutoIncrement = True
					End If
				Catch
				End Try
			End Sub

			Public Overrides Sub SaveDataTable(dt As DataTable)
				Dim tableName As String = dt.TableName

				' The DataTable is given the database name only for the duration of the update.
				' Finally restores the caller's name even if the update throws.
				dt.TableName = UserTableName

				Try
					DbDataGis.DbObject.UpdateDataTable(dt, Schema)
				Finally
					dt.TableName = tableName
				End Try
			End Sub

			Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
				Return DbDataGis.Execute(command, showErrMsg)
			End Function

			Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
				Return DbDataGis.ExecuteScalar(command, showErrMsg)
			End Function

			Public Overrides Sub Close()
				' Only existing tables carrying the session suffix are dropped. Base tables
				' survive Close.
				If DbDataGis.DbObject.TableExists(UserTableName, Schema) AndAlso Temporary Then
					Drop()
				End If
			End Sub

			Public Overrides Sub Drop()
				' Dispatches on the object's actual type in the database. Anything that is neither
				' a table nor a view is left alone. Both drop paths also delete the catalog entry.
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

			Public Overrides Sub Export2Mdb(filName As String, tblName As String)
				Dim accDb As New AccDatabase(New AccSettings(filName))

				' A missing target file is created from the embedded Access2000.mdb resource
				' before the table is added.
				If Not File.Exists(filName) Then
					Resource.ExtractResource("Access2000.mdb", filName)
				End If

				Dim userTblName As String = UserTableName
				Dim tblInfo As ITableInfo = DbDataGis.DbObject.GetTableInfo(userTblName, Schema)

				tblInfo.TableName = tblName

				' Hidden columns are removed by name or by data type. Decimals are declared as
				' doubles with size and scale reset.
				Dim colInfos As List(Of IColumnInfo) = tblInfo.ColumnInfos.Where(Function(c) HiddenColumns.Contains(c.ColumnName.ToLower) OrElse HiddenColumnsDataype.Contains(c.DataTypeFullName.ToLower)).ToList

				If colInfos.IsNotNull Then
					For Each colInfo As IColumnInfo In colInfos
						tblInfo.ColumnInfos.Remove(colInfo)
					Next
				End If

				colInfos = tblInfo.ColumnInfos.Where(Function(c) c.DataTypeFullName = GetType(Decimal).FullName).ToList

				If colInfos.IsNotNull Then
					For Each colInfo As IColumnInfo In colInfos
						colInfo.DataTypeFullName = GetType(Double).FullName
						colInfo.ColumnSize = 0
						colInfo.ColumnDecimalPlaces = 0
					Next
				End If

				accDb.CreateTable(tblInfo)

				Dim accTable As DataTable = accDb.GetDataTable(tblName)
				Dim sourceTable As DataTable = GetDataTable(tblInfo.ColumnInfos.Select(Function(c) c.ColumnName).ToList)

				sourceTable = RemoveHiddenColumns(sourceTable, False)

				' MAPINFO_ID is inserted at position 0 and numbered from 1. Values are then copied
				' by position, so the Access table's column order must match this DataTable's.
				Dim idCol As New DataColumn With {.ColumnName = "MAPINFO_ID", .AutoIncrement = True, .AllowDBNull = False}

				sourceTable.Columns.Add(idCol)
				idCol.SetOrdinal(0)

				For i As Integer = 0 To sourceTable.Rows.Count - 1
					sourceTable.Rows(i)(0) = i + 1
				Next

				sourceTable.AcceptChanges()

				For Each sourceRow As DataRow In sourceTable.Rows
					Dim newRow As DataRow = accTable.NewRow

					For colIdx As Integer = 0 To accTable.Columns.Count - 1
						If accTable.Columns(colIdx).DataType.FullName = GetType(Decimal).FullName Then
							' DBNull decimals are left unset. Other decimals are converted to
							' Double with 0 as the fallback.
							If Not sourceRow(colIdx).Equals(DBNull.Value) Then
								newRow(colIdx) = ObjectExtensions.ConvertToDouble(sourceRow(colIdx), 0)
							End If
						Else
							newRow(colIdx) = sourceRow(colIdx)
						End If
					Next

					accTable.Rows.Add(newRow)
				Next

				accDb.UpdateDataTable(accTable)
			End Sub

			Public Overrides Function GetRawValue(colName As String, index As Integer) As Object
				Dim sql As String = ""

				If colName.IsEqual(DataGis.RowId, True) Then
					' RowId values are 1-based row positions, so no query is needed: index 2
					' returns "3".
					Return (index + 1).ToString()
				Else
					Try
						Dim col As IGisData.ITable.IColumn = Column(colName)

						If index = 0 Then
							sql = $"SELECT TOP(1) {col.NameSql} FROM {NameSql}"

							Return DbDataGis.DbObject.ExecuteScalar(sql).ToString()
						End If

						' For a later row, TOP(index + 1) rows are loaded and the last one is
						' taken; for example index 2 loads 3 rows and reads Rows(2). Errors are
						' logged with the SQL, and the method returns Nothing.
						sql = $"SELECT TOP({index + 1}) {col.NameSql} FROM {NameSql}"

						Return DbDataGis.DbObject.GetDataTable(UserTableName, sql, True).Rows(index)(colName).ToString()
					Catch ex As Exception
						Globals.Info.Protocol.Write(New Exception($"Fehler im SQL {sql.Highlight}", ex))

						Return Nothing
					End Try
				End If
			End Function

			Public Overrides Sub SaveAsAccess(mdbFile As String, tabFile As String)
				' File.Delete does not throw for a missing file. Deleting first makes Export2Mdb
				' start from the template.
				File.Delete(mdbFile)
				Export2Mdb(mdbFile, tabFile)
			End Sub

			Public Overrides Sub DeleteAllRows()
				' With a single key, rows are deleted from the base table when their key appears
				' here, so clearing a temporary view removes the base rows it shows.
				' PrimaryKeyName throws for composite keys.
				If PrimaryKeyColumns.Count > 0 AndAlso PrimaryKeyName.IsNotEmpty Then
					DbDataGis.DbObject.ExecuteNonQuery($"DELETE FROM {BaseTable.NameSql} WHERE {PrimaryKeyName} IN (SELECT {PrimaryKeyName} FROM {NameSql})")

					Return
				End If

				DbDataGis.DbObject.ExecuteNonQuery($"DELETE FROM {NameSql}")
			End Sub

			Public Overrides Function MakeMappable(baseTableName As String, baseTableSchema As String) As Boolean
				Dim result As Boolean = Mappable

				' Catalog rows are copied only when this table has none yet. Names longer than 32
				' characters are rejected before any SQL runs.
				If Not Mappable Then
					If UserTableName.Length > 32 Then
						Throw New ArgumentOutOfRangeException("baseTableName", "MakeMappable: Der Tabellenname darf nicht länger als 30 Zeichen sein! " & UserTableName)
					End If

					' Without a schema, the base table's user name and schema are taken from
					' TableManager, so a logical name can be passed.
					If baseTableSchema.IsEmpty Then
						Dim baseTbl As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(baseTableName, True)

						baseTableName = baseTbl.UserTableName
						baseTableSchema = baseTbl.Schema
					End If

					Dim sb As New StringBuilder

					' The script copies the base table's catalog row into a temp table, renames it
					' to this table and owner, and inserts it. It then returns @@ROWCOUNT, so True
					' means at least one row was added. Without a catalog table it returns
					' nothing, which converts to False.
					sb.Append("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG') BEGIN ")
					sb.Append($"SELECT * INTO #TempTable FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE UPPER([TABLENAME]) = UPPER('{baseTableName}') AND UPPER([OWNERNAME]) = UPPER('{baseTableSchema}');")
					sb.Append($"UPDATE #TempTable SET TableName = '{UserTableName}', OwnerName = '{Schema}';")
					sb.Append("INSERT INTO [MAPINFO].[MAPINFO_MAPCATALOG] SELECT * FROM #TempTable; SELECT @@ROWCOUNT; END")

					result = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sb.ToString), -1) > 0
					_mappable = Nothing
					_mappableColumn = ""
				End If

				Return result
			End Function

			Public Overrides Function RemoveMappable() As Boolean
				' Deletes this table's catalog rows. True means at least one was removed, and the
				' cached mappable state is cleared either way.
				Dim result As Boolean = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG') BEGIN DELETE FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE UPPER([TABLENAME]) = UPPER('{UserTableName}') AND UPPER([OWNERNAME]) = UPPER('{Schema}'); SELECT @@ROWCOUNT; END"), -1) > 0

				_mappable = Nothing
				_mappableColumn = ""

				Return result
			End Function

			Public Overrides Function TableExists(params As IGisData.ITable.TableParams) As Boolean
				' Checks the given name and schema exactly as passed, with no session suffix.
				Return DbDataGis.DbObject.TableExists(params.Name, params.DbmsSchema)
			End Function

			''' <summary>
			''' Alle Spaltennamen inklusive Spaltenbeschriftung bestimmen
			''' </summary>
			Private Function HandleColumnName(val As String) As String
				' Names already in brackets, or containing " AS " in any case, pass through
				' unchanged; anything else is wrapped. For example, "Name" becomes "[Name]" while
				' "a AS b" stays as it is.
				If val.Trim.StartsWithIC("[") OrElse val.ContainsIC(" AS ") Then
					Return val
				Else
					Return $"[{val}]"
				End If
			End Function

			Public Overrides Function HandleQuotes(val As String) As String
				Return DbDataGis.HandleQuotes(val)
			End Function

			Public Overrides Function ReplaceQuotes(sql As String) As String
				' Turns every double quote into a single quote, so string literals written with
				' double quotes become SQL Server literals.
				Return sql.Replace(""""c, "'"c)
			End Function

			Public Overrides Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String
				Return DbDataGis.GetExpression(expression, arguments)
			End Function

			''' <summary>
			''' Die Information zu Koordinatensystem  und Rechtssystem müssen als Steuernsstring in CoordSysString gelesen und zurückgegeben werden.
			''' </summary>
			Public Overrides ReadOnly Property CoordSysString() As String
				Get
					' Prefixes the catalog's COORDINATESYSTEM text with "CoordSys ". A missing row
					' gives just "CoordSys " with nothing after it.
					Return $"CoordSys {ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar($"SELECT [COORDINATESYSTEM] FROM [MAPINFO].[MAPINFO_MAPCATALOG] Where UPPER([TABLENAME]) = UPPER('{UserTableName}') AND UPPER([OWNERNAME]) = UPPER('{Schema}')"), "")}"
				End Get
			End Property

#End Region

		End Class

#End Region

	End Class


End Namespace
