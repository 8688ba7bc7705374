Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Gis
' (VB imports no interface: its nested types the file uses are imported by alias)
Imports CreateTempTableLinkCols = CynoDor.Contracts.Gis.IGisData.CreateTempTableLinkCols
Imports DbExpression = CynoDor.Contracts.Gis.IGisData.DbExpression
Imports ISelection = CynoDor.Contracts.Gis.IGisData.ISelection
Imports ColDataType = CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType
Imports IColumns = CynoDor.Contracts.Gis.IGisData.ITable.IColumns
Imports IRows = CynoDor.Contracts.Gis.IGisData.ITable.IRows
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable
Imports IColumn = CynoDor.Contracts.Gis.IGisData.ITable.IColumn

Imports CynoDor.Data.Access
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.[Shared].[Error]

Namespace PostGis

''' <summary>
'''     Klasse zum Verwalten einer PostGis-Datenquelle
''' </summary>
Public Class Data
    Inherits BaseDataGis

    ''' <summary>
    ''' Stores the PostgreSQL connection wrapper and the session id. A caller-supplied id is kept as
    ''' given; an empty one is replaced by a generated id. The id is appended as "_" plus id to the
    ''' names of temporary tables and views, and CloseTempTables later drops every table whose name
    ''' ends with that suffix, so two instances with the same id share and clean up each other's
    ''' temporaries.
    ''' </summary>
    Public Sub New(settings As PgSettings, sessionId As String)

        _DbObject = New PgDatabase(settings)
        _SessionId = If(sessionId.IsNotEmpty(), sessionId, CreateSessionId())

    End Sub

    Private Function CreateSessionId() As String
        ' Takes the hash code of a fresh GUID as a decimal string, removes the minus sign and
        ' shortens the result with TrimToMaxLength to at most four characters. For example, a hash
        ' of -123456789 becomes "123456789" before it is shortened. Distinct GUIDs can still give
        ' the same short id.
        Return Guid.NewGuid.GetHashCode().ToString.Replace("-", "").TrimToMaxLength(4)
    End Function

    ''' <summary>
    ''' Name of the selection table used when no other is given: SelectionInfo starts with it, and
    ''' CreateTempTableFromDataTable and CreateSelectionFromTable write their intermediate results
    ''' under it.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultSelectionTableName As String
        Get
            Return TblSelectionDb
        End Get
    End Property

    ''' <summary>
    ''' The key column is the synthetic RowId that TableInfo.GetDataTable appends and numbers from
    ''' 1. CreateTempTable compares its key column argument against this name to decide whether
    ''' keyValue is a row position rather than a database value.
    ''' </summary>
    Public Overrides ReadOnly Property KeyColName() As String
        Get
            Return RowId
        End Get
    End Property


#Region "Properties"

    Private _selInfo As ISelection
    ''' <summary>
    ''' Created lazily, once per Data instance, so every caller shares the same selection name and
    ''' base table that Selection.Set updates.
    ''' </summary>
    Public Overrides ReadOnly Property Selection() As ISelection
        Get

            If _selInfo.IsNull Then
                _selInfo = New SelectionInfo(Me)
            End If

            Return _selInfo

        End Get
    End Property


    Private _DbObject As PgDatabase
    Public ReadOnly Property DbObject() As PgDatabase
        Get
            Return Me._DbObject
        End Get
    End Property

    Private _SessionId As String
    Public ReadOnly Property SessionId As String
        Get
            Return _SessionId
        End Get
    End Property

#End Region

#Region "Handle Queries"

    ''' <summary>
    ''' Table name, column name, expression and quote handling all forward to PgDatabase, so SQL
    ''' built here and in the nested classes follows one set of naming and quoting rules.
    ''' </summary>
    Protected Overrides Function HandleTableName(schema As String, tableName As String) As String
        Return DbObject.HandleTableName(schema, tableName)
    End Function

    ''' <summary>
    '''     Ändert den Spaltennamen so, dass er als Bezeichner in PostGis verwendet werden kann
    ''' </summary>
    Protected Overrides Function HandleColumnName(colName As String) As String
        Return DbObject.HandleColumnName(colName)
    End Function

    Protected Overrides Function GetExpression(expression As DbExpression, ParamArray arguments() As String) As String
        Return DbObject.GetExpression(expression, arguments)
    End Function

    Public Overrides Function HandleQuotes(val As String) As String
        Return DbObject.Hq(val)
    End Function

    ''' <summary>
    '''     Ordnet die Sortierspalten in eine order by-Abfrage
    ''' </summary>
    ''' <param name="orderBy">Sortierspalten als String</param>
    Protected Overrides Function HandleOrderBy(orderBy As String) As String
        ' Collapses runs of whitespace, splits on commas, then splits each entry on a space and
        ' keeps at most the column and the next word. For example, "name  DESC,  id" becomes the
        ' entries "name DESC" and "id", which are rendered as the handled name of name plus "
        ' DESC", then the handled name of id, joined with ", ". A third word such as NULLS in "a
        ' DESC NULLS LAST" is dropped.
        Dim orderList = Regex.Replace(orderBy, "\s+", " ").Split(","c)
        Return (From colparts In orderList.Select(Function(col) col.Trim().Split(" "c))
                Select HandleColumnName(colparts(0).Trim()) & If(colparts.Length > 1, $" {colparts(1)}", "")).ToList().Join(", ")
    End Function
#End Region

#Region "Execute"

    ''' <summary>
    ''' The command first passes through FixSqlCommand. Any affected-row count of zero or more
    ''' counts as success. With showErrMsg False, an exception becomes a False result; otherwise it
    ''' is rethrown unchanged.
    ''' </summary>
    Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
        Try
            Return DbObject.ExecuteNonQuery(FixSqlCommand(command)) > -1
        Catch ex As Exception
            If showErrMsg Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' A null or DBNull scalar is turned into "" by ConvertToString. With showErrMsg False, errors
    ''' also give "", so callers cannot tell an empty result from a failure.
    ''' </summary>
    Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
        Try
            Return ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(FixSqlCommand(command)), "")
        Catch ex As Exception
            If showErrMsg Then
                Throw
            Else
                Return ""
            End If
        End Try
    End Function

    ''' <summary>
    ''' Plain, case-sensitive text replacement of every occurrence of "len(" with "length(". An
    ''' upper-case "LEN(" is left as it is, and the text is also replaced inside identifiers or
    ''' string literals that contain it.
    ''' </summary>
    Public Function FixSqlCommand(command As String) As String
        Return command.Replace("len(", "length(")
    End Function

    ''' <summary>
    ''' Taken directly from the connection's DbSet.AutoId value.
    ''' </summary>
    Public Overrides ReadOnly Property GisId As Integer
        Get
            Return DbObject.DbSet.AutoId
        End Get
    End Property

#End Region

#Region "Table"

    Public Overrides ReadOnly Property GisType() As IGis.GisType
        Get
            Return IGis.GisType.PostGis
        End Get
    End Property

    ''' <summary>
    ''' Every call builds a new TableInfo, so its lazy caches (schema, primary key, mappable state,
    ''' column) start empty each time and are not shared between callers.
    ''' </summary>
    Private Function TablePg(tblName As String, schema As String) As TableInfo
        Return New TableInfo(tblName, schema, Me)
    End Function

    Public Overrides Function Table(tblName As String) As ITable
        Return TablePg(tblName, "")
    End Function

    Public Overrides Function Table(tblName As String, schema As String) As ITable
        Return TablePg(tblName, schema)
    End Function

#End Region

#Region "Temp Tables"

    ''' <summary>
    ''' Looks up the primary key value of the row at the 0-based position index, then delegates to
    ''' the key/value overload with equality. GetRawValue numbers rows by sorting on the key column,
    ''' so index refers to that sort order. For example, index 2 selects the third-smallest key.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As ITable
        Dim srcTable = Table(sourceTab)
        Dim primKeyCol = srcTable.PrimaryKeyColumn
        Dim primKey = ObjectExtensions.ConvertToString(srcTable.GetRawValue(primKeyCol, index), "")
        Return CreateTempTable(sourceTab, resultTab, primKeyCol, primKey, True)
    End Function

    ''' <summary>
    ''' There are three forms of sqlWhere. An empty value, or one equal to RowId, selects the whole
    ''' source. Text starting with "select" (case-insensitive) is used as the complete view query.
    ''' Anything else is appended after WHERE. The result is always a view, registered in
    ''' TableManager with sourceTab as its base.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As ITable

        Dim srcTable = Table(sourceTab)
        Dim dstTable = Table(resultTab)
        Dim baseTable = TableManager.GetBaseTable(sourceTab, True)

        Dim sql As String
        Dim bWithQuery = False
        If sqlWhere.IsEmpty() OrElse sqlWhere.IsEqual(RowId) Then
            sql = $"SELECT * FROM {srcTable.NameSql}"
        ElseIf sqlWhere.StartsWithIC("select") Then
            sql = sqlWhere
            bWithQuery = True
        Else
            sql = $"SELECT * FROM {srcTable.NameSql} WHERE {sqlWhere}"
        End If

        Dim view As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = sql}
        DbObject.CreateView(view)
        TableManager.Add(resultTab, sourceTab)

        ' Views built from plain source selects always copy the base table's map catalog entry. A
        ' caller-written query is only made mappable when the new view actually contains the base
        ' table's spatial column.
        If Not bWithQuery OrElse DbObject.ColumnExists(dstTable.UserTableName, TryCast(baseTable, TableInfo).MappableColumn, dstTable.Schema) Then
            dstTable.MakeMappable(baseTable)
        End If

        Return dstTable

    End Function

    ''' <summary>
    '''     Erzeugt die Temp-Tabelle resultTab von der Art-Tabelle sourceTab, die datensaetze mit dem Wert keyValue des
    '''     Schluessels valKeyColName enthaelt
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As String, isEqual As Boolean) As ITable

        ' Builds a view of the rows whose key column equals (or, when isEqual is False, differs
        ' from) keyValue. When the key column is the synthetic RowId, keyValue is a 1-based row
        ' position that is first translated into the real primary key value. Otherwise, keyValue
        ' is used directly as a column value.
        Dim resTable As ITable
        Dim srcTable = Table(sourceTab)
        Dim dstTable = Table(resultTab)
        Dim tabGis = TableManager.GetBaseTable(sourceTab, True)

        ' isEqual only switches the comparison operator; the same value literal is used either
        ' way.
        Dim equality As String = If(isEqual, "=", "<>")
        Dim sqlSel As String

        If valKeyColName.IsEqual(KeyColName) Then
            If keyValue = "1" AndAlso srcTable.UserTableName <> dstTable.UserTableName Then
                sqlSel = $"SELECT * FROM {srcTable.NameSql} WHERE ROWNUM = 1"
            Else
                ' The primary key is taken from the base table, because views and temporary tables
                ' do not carry one. A table without a primary key cannot be addressed by row
                ' position and raises ERR_0093.
                Dim pkCols = DbObject.GetPrimaryKeyColumnNames(tabGis.UserTableName, tabGis.Schema)
                If pkCols.Count = 0 Then
                    Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0093, tabGis.UserTableName), 0)
                End If
                Dim pk = pkCols(0)
                ' Reads every primary key value of the source and takes row keyValue - 1, so
                ' keyValue "3" selects the third row in the order the database returns. String
                ' keys are quoted before being placed in the SQL text.
                Dim value = DbObject.GetDataTable(srcTable.UserTableName, $"SELECT {srcTable.Column(pk).NameSql} FROM {srcTable.NameSql}", True).Rows(CInt(keyValue) - 1)(0)
                If TypeOf value Is String Then
                    value = HandleQuotes(value.ToString)
                End If
                sqlSel = $"SELECT * FROM {tabGis.NameSql} WHERE {tabGis.Column(pkCols(0)).FullNameSql} {equality} {value}"
            End If
        Else
            If srcTable.UserTableName = dstTable.UserTableName Then
                ' When source and result resolve to the same user table, the filter runs against
                ' the base table. Its column type decides whether keyValue needs quotes.
                If tabGis.Column(valKeyColName).DataTyp = ColDataType.String Then
                    keyValue = HandleQuotes(keyValue)
                End If
                sqlSel = $"SELECT * FROM {tabGis.NameSql} WHERE {tabGis.Column(valKeyColName).FullNameSql} {equality} {keyValue}"
            Else
                ' Otherwise the type is read from the database as a .NET type name. For strings,
                ' any double quotes are removed first and the value is then quoted with
                ' HandleQuotes, so a value passed in as "abc" (with double quotes) becomes the
                ' literal for abc.
                Dim datatyp = DbObject.GetColumnDataType(srcTable.UserTableName, valKeyColName, srcTable.Schema)
                If datatyp = (GetType(String).FullName) Then
                    keyValue = keyValue.Replace("""", "")
                    keyValue = HandleQuotes(keyValue)
                End If
                sqlSel = $"SELECT * FROM {dstTable.NameSql} WHERE {dstTable.Column(valKeyColName).FullNameSql} {equality} {keyValue}"
            End If
        End If

        If sqlSel.IsNotEmpty() Then
            ' AutoColumns with the source table's name and schema is passed to CreateView. The
            ' view is registered under the base table's user name, so mapping and primary key
            ' lookups resolve to that table.
            Dim view As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = sqlSel, .AutoColumns = True, .AutoColumnsTableName = srcTable.UserTableName, .AutoColumnsSchema = srcTable.Schema}
            DbObject.CreateView(view)
            TableManager.Add(resultTab, tabGis.UserTableName)
            ' A fresh TableInfo is requested here, so the mappable check works from an empty cache
            ' rather than from dstTable's cached state.
            Table(dstTable.UserTableName).MakeMappable(tabGis)
            resTable = dstTable
        Else
            resTable = Nothing
        End If

        Return resTable

    End Function

    ''' <summary>
    ''' A null or empty column list creates nothing and returns Nothing. Otherwise, QuoteJoin wraps
    ''' each name in double quotes and joins them with commas, so names are used exactly as given
    ''' and HandleColumnName is not applied.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String)) As ITable
        Dim rs As ITable
        If colList?.Any Then
            Dim srcTable = Table(sourceTab)
            Dim dstTable = Table(resultTab)
            Dim tabGis = TableManager.GetBaseTable(sourceTab, False)

            Dim view As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = $"SELECT {colList.QuoteJoin(",", """", """")} FROM {srcTable.NameSql}"}
            DbObject.CreateView(view)
            TableManager.Add(resultTab, sourceTab)
            Table(dstTable.UserTableName).MakeMappable(tabGis)
            rs = dstTable
        Else
            rs = Nothing
        End If
        Return rs
    End Function

    ''' <summary>
    ''' Same as the column-list overload, with an optional filter. An empty where leaves out the
    ''' WHERE clause entirely; otherwise the text is appended after WHERE without any change.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As ITable
        Dim rs As ITable
        If colList?.Any Then
            Dim srcTable = Table(sourceTab)
            Dim dstTable = Table(resultTab)
            Dim tabGis = TableManager.GetBaseTable(sourceTab, False)
            Dim strWhere = ""
            If where.IsNotEmpty Then strWhere = $" WHERE {where}"
            Dim view As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = $"SELECT {colList.QuoteJoin(",", """", """")} FROM {srcTable.NameSql} {strWhere}"}
            DbObject.CreateView(view)
            TableManager.Add(resultTab, sourceTab)

            Table(dstTable.UserTableName).MakeMappable(tabGis)

            rs = dstTable
        Else
            rs = Nothing
        End If
        Return rs
    End Function

    ''' <summary>
    ''' Chains to the full overload with no filter and no ordering.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo) As ITable
        Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
    End Function

    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, orderBy As String) As ITable
        Return CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
    End Function

    ''' <summary>
    ''' Builds a view of the target table's rows that are related to sourceTab through linkInfos. A
    ''' single link may be a key relation or a spatial relation. Several links must all be key
    ''' relations, which are chained into one INNER JOIN query. An empty link array or an empty
    ''' source name raises NullReferenceException with a resource message before any SQL is built.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, where As String, orderBy As String) As ITable
        Dim resTable As ITable
        Dim sqlSel As String = Nothing
        Dim limit = ""
        Dim sqlOrderBy = ""

        Dim tabGis = TableManager.GetBaseTable(sourceTab, False)

        If linkInfos Is Nothing OrElse linkInfos.Length = 0 Then
            Throw New NullReferenceException(CynoDor.Resources.Resources.ERR_0065)
        End If

        If sourceTab Is Nothing OrElse sourceTab = "" Then
            Throw New NullReferenceException(CynoDor.Resources.Resources.ERR_0066)
        End If

        Dim firstLinkInfo = linkInfos(0)

        ' Ordering is rendered through HandleOrderBy. Only the Tabellarisch branch adds the LIMIT
        ' next to ORDER BY; the spatial branches use ORDER BY alone.
        If orderBy.IsNotEmpty(True) Then
            sqlOrderBy = $" ORDER BY {HandleOrderBy(orderBy)}"
            limit = " Limit 1000000"
        End If

        Dim srcTable = Table(sourceTab)
        Dim dstTable = Table(resultTab)
        Dim nachTab = Table(firstLinkInfo.NachTab)

        ' With one link, the link's Verbindung chooses the SQL. Tabellarisch keeps target rows
        ' whose key occurs among the distinct key values of the source. The spatial cases join
        ' target a with source b on ST_Intersects and do not use DISTINCT, so a target row that
        ' meets two source rows appears twice.
        If linkInfos.Length = 1 Then
            Dim nachTabSpalte As IColumn = nachTab.Column(firstLinkInfo.NachTabKey)
            Dim vonTabSpalte As IColumn = srcTable.Column(firstLinkInfo.VonTabKey)
            Select Case firstLinkInfo.Verbindung
                Case ILink.LinkVerbindung.Tabellarisch
                    sqlSel =
                        $"SELECT * FROM {nachTab.NameSql} a WHERE a.{nachTabSpalte.NameSql} IN (SELECT {vonTabSpalte.NameSql} FROM {srcTable.NameSql} GROUP BY {vonTabSpalte.NameSql}) {If(where.IsNotEmpty(True), $" AND {where}", "")} {sqlOrderBy}{limit}"
                ' Besides intersecting, the shared area must exceed 0.05, measured in the units of
                ' the geometries' coordinate system, so touching boundaries and slivers are
                ' excluded.
                Case ILink.LinkVerbindung.Überlappen
                    '...zwei geometrien überlappen sich
                    sqlSel =
                        $"SELECT a.* FROM {nachTab.NameSql} a, {srcTable.NameSql} b WHERE ST_INTERSECTS(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql}) = 'TRUE' AND ST_Area(ST_Intersection(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql})) > 0.05 {If(where.IsNotEmpty(True), $" AND {where}", "")} {sqlOrderBy}"
                Case ILink.LinkVerbindung.Überlappen_oder_zu_Teil
                    '...zwei geometrien überlappen sich
                    sqlSel =
                        $"SELECT a.* FROM {nachTab.NameSql} a, {srcTable.NameSql} b WHERE ST_INTERSECTS(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql}) = 'TRUE' {If(where.IsNotEmpty(True), $" AND {where}", "")} {sqlOrderBy}"
                ' The shared area must be more than half of the target geometry's area. For
                ' example, with a target area of 10 and an intersection of 3, the test is 3 > 5,
                ' so the row is dropped.
                Case ILink.LinkVerbindung.Teilobjekt_von
                    'Die Fläche von nachTabSpalte muss einen teil von vonTabSpalte überlappen
                    sqlSel =
                        $"SELECT a.* FROM {nachTab.NameSql} a, {srcTable.NameSql} b WHERE ST_INTERSECTS(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql}) = 'TRUE' AND ST_Area(ST_Intersection(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql})) > (ST_Area(a.{nachTabSpalte.NameSql}) * 0.5) {If(where.IsNotEmpty(True), $" AND {where}", "")} {sqlOrderBy}"
                ' The shared area must be more than half of the source geometry's area. For
                ' example, with a source area of 4 and an intersection of 3, the test is 3 > 2, so
                ' the target row is kept.
                Case ILink.LinkVerbindung.Sammelt_Teilobjekt
                    'vonTabSpalte muss eine fläche haben, in der nachInfo eine fläche überlappt
                    sqlSel =
                        $"SELECT a.* FROM {nachTab.NameSql} a, {srcTable.NameSql} b WHERE ST_INTERSECTS(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql}) = 'TRUE' AND ST_Area(ST_Intersection(a.{nachTabSpalte.NameSql}, b.{vonTabSpalte.NameSql})) > (ST_Area(b.{vonTabSpalte.NameSql}) * 0.5) {If(where.IsNotEmpty(True), $" AND {where}", "")} {sqlOrderBy}"
                ' ObjectLink does not join at all: the view selects the source table itself, with
                ' the optional filter and ordering.
                Case ILink.LinkVerbindung.ObjectLink
                    sqlSel =
                        $"SELECT * FROM {srcTable.NameSql} {If(where.IsNotEmpty(True), $" WHERE {where}", "")} {sqlOrderBy}"
                Case Else
                    Throw (New WarningException($"Der Operator {linkInfos(0).Verbindung.ToString.Highlight()} wird bei Verlinkungen zwischen Datenbank-Tabellen nicht unterstützt.", 0) _
                    With {.Source = "CreateTempTable PostGis"})
            End Select

            ' The view is registered with the link target as its base, and it takes over the
            ' target's map catalog entry.
            Dim view2 As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = sqlSel}
            DbObject.CreateView(view2)
            TableManager.Add(resultTab, nachTab.UserTableName)
            Table(dstTable.UserTableName).MakeMappable(nachTab)
            resTable = dstTable
        Else
            ' The SQL is built from the first link outward, and each step wraps the text gathered
            ' so far. For example, for links src→B, B→C and C→D, the first step gives "INNER JOIN
            ' src ON B.k = src.k". The second gives "INNER JOIN B ON C.k = B.k" followed by the
            ' first step's text. The last gives "SELECT DISTINCT D.* FROM D INNER JOIN C ON D.k =
            ' C.k" followed by the rest. In this path, where and orderBy are not applied.
            Dim intLink As Integer = 0
            For Each linkInfo In linkInfos
                If linkInfo.Verbindung <> ILink.LinkVerbindung.Tabellarisch Then
                    Throw New NotImplementedException("CreateTempTable mit OBJECTLINK")
                End If
                intLink += 1

                Dim pTableA = Table(linkInfo.VonTab)
                nachTab = Table(linkInfo.NachTab)

                'Join
                If intLink = 1 AndAlso linkInfos.Length > 1 Then
                    'FROM layer1.PG_TABLE_KAB_KABEL INNER JOIN layer1.PG_TABLE_PTS_POINTS ON table2 = table1
                    sqlSel = $"INNER JOIN {srcTable.NameSql} ON {nachTab.Column(linkInfo.NachTabKey).FullNameSql} = {srcTable.Column(linkInfo.VonTabKey).FullNameSql}"
                ElseIf intLink < linkInfos.Length Then
                    'FROM layer1.PG_TABLE_KAB_KABEL INNER JOIN layer1.PG_TABLE_PTS_POINTS ON table2 = table1
                    sqlSel = $"INNER JOIN {pTableA.NameSql} ON {nachTab.Column(linkInfo.NachTabKey).FullNameSql} = {pTableA.Column(linkInfo.VonTabKey).FullNameSql} {sqlSel}"
                Else
                    'SELECT A.* FROM layer1.PG_TABLE_PTS_POINTS AS A INNER JOIN layer1.PG_TABLE_KAB_KABEL ON layer1.PG_TABLE_KAB_KABEL.kabnr = '47'
                    sqlSel =
                        $"SELECT DISTINCT {nachTab.NameSql}.* FROM {nachTab.NameSql} INNER JOIN {pTableA.NameSql} ON {nachTab.Column(linkInfo.NachTabKey).FullNameSql} = {pTableA.Column(linkInfo.VonTabKey).FullNameSql} {sqlSel}"
                End If
            Next

            Dim view As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = sqlSel}
            DbObject.CreateView(view)
            ' The base table of the chained view is the target of the last link, which is also the
            ' table whose catalog entry is copied.
            TableManager.Add(resultTab, linkInfos(linkInfos.GetUpperBound(0)).NachTab)
            Table(dstTable.UserTableName).MakeMappable(nachTab)
            resTable = dstTable
        End If

        Return resTable

    End Function

    ''' <summary>
    ''' Joins the two sources on every pair of link columns, combined with AND. For example, the
    ''' pairs (a,x) and (b,y) give "t1.a = t2.x AND t1.b = t2.y". The view is registered under
    ''' sourceTab1's base table name and is not made mappable.
    ''' </summary>
    Public Overrides Function CreateTempTableLink(sourceTab1 As String, sourceTab2 As String, linkCols() As CreateTempTableLinkCols, resultTab As String) As ITable

        Dim dstTable = Table(resultTab)

        Dim baseTableName = TableManager.GetBaseTableName(sourceTab1, False)

        Dim srcTable1 = Table(sourceTab1)
        Dim srcTable2 = Table(sourceTab2)

        Dim singleLinkClauses = From singleLink In linkCols Select $"{srcTable1.Column(singleLink.LinkCol1).FullNameSql} = {srcTable2.Column(singleLink.LinkCol2).FullNameSql}"

        Dim sqlSel = $"SELECT * FROM {srcTable1.NameSql} JOIN {srcTable2.NameSql} ON {singleLinkClauses.ToArray.Join(" AND ")}"

        Dim view As New ViewInfo() With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = sqlSel}
        DbObject.CreateView(view)
        TableManager.Add(resultTab, baseTableName)

        Return dstTable

    End Function

    ''' <summary>
    ''' Uses the default selection table as the intermediate table.
    ''' </summary>
    Public Overrides Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable) As ITable
        Return CreateTempTableFromDataTable(resultTab, baseTableName, resultTabDt, DefaultSelectionTableName)
    End Function

    ''' <summary>
    ''' Order matters. Any existing intermediate table is dropped, then recreated as a real table
    ''' from the DataTable's rows. It is registered under baseTableName and becomes the current
    ''' selection. Finally, the result view joins the base table with it on the primary key. An
    ''' empty intermediate name falls back to the default selection table.
    ''' </summary>
    Public Overrides Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable, intermediateTab As String) As ITable
        If intermediateTab.IsEmpty() Then
            intermediateTab = DefaultSelectionTableName
        End If
        Dim resTabTemp = Table(intermediateTab)
        If resTabTemp.Open Then DbObject.DropTable(resTabTemp.UserTableName, resTabTemp.Schema)
        DbObject.CreateTableFromDatatableWithContent(resultTabDt, resTabTemp.UserTableName, resTabTemp.Schema)
        TableManager.Add(intermediateTab, baseTableName)
        Selection.Set(IGis.TableType.BasisTable, baseTableName, intermediateTab)
        Return CreateTempTableFromSelection(resultTab, intermediateTab)
    End Function

    ''' <summary>
    ''' Creates a real table rather than a view. Any existing table with that name is dropped first,
    ''' and the new table is registered as a base table, so it keeps its name without a session
    ''' suffix for later lookups.
    ''' </summary>
    Public Overrides Function CreateTableFromDataTable(resultTab As String, resultTabDt As DataTable) As ITable
        Dim restable = Table(resultTab)
        If restable.Open Then restable.Drop()
        DbObject.CreateTableFromDatatableWithContent(resultTabDt, restable.UserTableName, restable.Schema)
        TableManager.AddBaseTable(New TableManager.TableInfo() With {.Name = restable.UserTableName, .Schema = restable.Schema, .DataGis = restable.DataGis})
        Return restable
    End Function

    ''' <summary>
    ''' Uses the current selection's table name.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String) As ITable
        Return CreateTempTableFromSelection(resultTab, Selection.Name)
    End Function

    ''' <summary>
    ''' Builds a view of the base table's rows whose primary key occurs in the selection table.
    ''' Exactly one key column is required: none raises ERR_0093, and more than one raises ERR_0094.
    ''' Both sides are compared after casting to text, so an integer 7 in the base table matches a
    ''' text '7' in the selection. An existing result table is dropped before the view is created.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String, selectionName As String) As ITable

        Dim rs As ITable
        Dim baseTable = TableManager.GetBaseTable(selectionName, True)
        If Not baseTable.Open AndAlso baseTable.BaseTable.Open Then baseTable = baseTable.BaseTable
        'The selectionName could be a mappable of the basetable (f.ex. GB_X5)
        'Therefore the BaseTable is needed to get the primary key
        Dim selTable = Table(selectionName)

        Dim resTab = Table(resultTab)

        Dim primaryKeyCols = baseTable.PrimaryKeyColumns
        If primaryKeyCols.Count = 1 Then
            Dim primaryKeyCol = primaryKeyCols.First()
            If resTab.Open Then resTab.Drop()
            Dim sqlSel = $"SELECT a.* FROM {baseTable.NameSql} a INNER JOIN {selTable.NameSql} b ON a.{baseTable.Column(primaryKeyCol.Name).NameSql}::text = b.{selTable.Column(primaryKeyCol.Name).NameSql}::text"
            Dim view As New ViewInfo() With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sqlSel, .AutoColumnsTableName = baseTable.UserTableName, .AutoColumnsSchema = baseTable.Schema}
            DbObject.CreateView(view)
            TableManager.Add(resultTab, baseTable.UserTableName)
            Table(resTab.UserTableName).MakeMappable(baseTable)
            rs = resTab
        ElseIf primaryKeyCols.Count = 0 Then
            Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0093, baseTable.UserTableName), 0)
        Else
            Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0094, baseTable.UserTableName, Environment.NewLine), 0)
        End If

        Return rs

    End Function

    Public Overrides Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As ITable

        ' Works like the selection join above, but only the listed columns are selected, each
        ' prefixed with the base table alias. The keys are compared without the text cast, and an
        ' existing result table is not dropped first. The primary key is added only if it is in
        ' colList.
        Dim srcTable = TableManager.GetBaseTable(Selection.Name, True)
        Dim rs As ITable
        Dim selTable = Table(Selection.Name)
        Dim resTab = Table(resultTab)

        Dim primaryKeyCols = srcTable.PrimaryKeyColumns
        If primaryKeyCols.Count = 1 Then
            Dim primaryKeyCol = primaryKeyCols.First()
            Dim columns = String.Join(", ", (From c In colList Select $"a.{srcTable.Column(c).NameSql}"))
            Dim sqlSel = $"SELECT {columns} FROM {srcTable.NameSql} a INNER JOIN {selTable.NameSql} b ON a.{srcTable.Column(primaryKeyCol.Name).NameSql} = b.{selTable.Column(primaryKeyCol.Name).NameSql}"
            Dim view As New ViewInfo() With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sqlSel}
            DbObject.CreateView(view)
            TableManager.Add(resultTab, srcTable.UserTableName)
            Table(resTab.UserTableName).MakeMappable(srcTable)
            rs = resTab
        ElseIf primaryKeyCols.Count = 0 Then
            Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0093, srcTable.UserTableName), 0)
        Else
            Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0094, srcTable.UserTableName, Environment.NewLine), 0)
        End If

        Return rs

    End Function

    ''' <summary>
    ''' Materialises the current selection's DataTable as a real table under the result's session
    ''' name. It registers that table under the base of TblSelectionMi and copies its catalog entry.
    ''' The final view is then built by joining the current Selection.Name against its base table.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As IGis.TableType) As ITable
        Dim tempResultTableName As String = Table(resultTab).UserTableName
        Dim baseTable = TableManager.GetBaseTable(TblSelectionMi, False) '=MI_TABLENAMENOTFOUND' --> means that selection was done inside DB only
        DbObject.CreateTableFromDatatableWithContent(Selection.Data, tempResultTableName)
        TableManager.Add(resultTab, baseTable.UserTableName)
        Table(tempResultTableName).MakeMappable(baseTable)
        Return CreateTempTableFromSelection(resultTab)
    End Function

    ''' <summary>
    ''' When sourceTab differs from baseTableName, all source rows are read and their base primary
    ''' key values are collected into an IN list. Numeric keys are written as they are, for example
    ''' "IN (3,8)", and string keys are quoted. Any other key type raises WRN_0116. When the names
    ''' are equal, the whole base table is selected.
    ''' </summary>
    Public Overrides Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As ITable

        Dim srcTable = Table(sourceTab)
        Dim baseTable = Table(baseTableName)

        Dim resTab = Table(resultTab)

        Dim sqlSel As String
        If sourceTab <> baseTableName Then
            Dim pkTypName = srcTable.GetDataTable()
            Dim pkCol = baseTable.PrimaryKeyColumn
            Dim saIdList As New List(Of String)

            With pkTypName
                Select Case .Columns(pkCol).DataType.FullName
                    Case GetType(Short).FullName, GetType(Integer).FullName, GetType(Long).FullName, GetType(Double).FullName, GetType(Decimal).FullName
                        saIdList.AddRange(.AsEnumerable().Select(Function(dr) dr.GetString(pkCol)))
                    Case GetType(String).FullName
                        saIdList.AddRange(.AsEnumerable().Select(Function(dr) HandleQuotes(dr.GetString(pkCol))))
                    Case Else
                        Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0116, TableManager.GetBaseTableName(sourceTab, False), .Columns(pkCol).DataType.Name), 0)
                End Select
            End With

            sqlSel = $"SELECT * FROM {baseTable.NameSql} WHERE {baseTable.Column(pkCol).NameSql} IN ({saIdList.Join(",")})"
        Else
            sqlSel = $"SELECT * FROM {baseTable.NameSql}"
        End If

        Dim view As New ViewInfo() With {.ViewName = resTab.UserTableName, .ViewSchema = resTab.Schema, .ViewSql = sqlSel}
        DbObject.CreateView(view)
        TableManager.Add(resultTab, baseTableName)
        Table(resTab.UserTableName).MakeMappable(baseTable)

        Return resTab

    End Function

    ''' <summary>
    ''' Wraps the single column/value pair into the array overload. isEqual is not passed on,
    ''' because the array overload always selects by equality.
    ''' </summary>
    Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As ITable

        Return CreateTempTableFromNewRecord(sourceTab, resultTab, New KeyValuePair(Of String, Object)() {New KeyValuePair(Of String, Object)(valKeyColName, keyValue)})

    End Function

    Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, ParamArray keyValues As KeyValuePair(Of String, Object)()) As ITable

        Dim srcTable = Table(sourceTab)
        ' Arguments -1/-1 read one row and then clear it, giving an empty table with the source's
        ' column schema, into which the new row is added.
        Dim resultDataTable As DataTable = srcTable.GetDataTable(-1, -1)
        Dim dr As DataRow = resultDataTable.NewRow

        ' Each pair sets one column of the new row by name. A name that is not a column of the
        ' source makes the DataRow indexer throw before anything is saved.
        For Each keyValue As KeyValuePair(Of String, Object) In keyValues
            dr(keyValue.Key) = keyValue.Value
        Next
        resultDataTable.Rows.Add(dr)
        srcTable.SaveDataTable(resultDataTable)

        Dim keyCol = srcTable.Column(srcTable.PrimaryKeyColumn)

        ' After saving, the new record's key is found by filtering on the first pair only and
        ' taking the highest key value. The assigned key is therefore located by that first column
        ' and value, and then used for an equality temp table.
        Dim sqlSelectNewRecordId = $"SELECT TOP 1 {keyCol.NameSql} FROM {srcTable.NameSql} a WHERE a.{srcTable.Column(keyValues(0).Key).NameSql} = {HandleQuotes(keyValues(0).Value.ToString())} ORDER BY {keyCol.NameSql} DESC"
        Dim newAutoId = ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(sqlSelectNewRecordId), "")

        Return CreateTempTable(sourceTab, resultTab, keyCol.Name, newAutoId, True)

    End Function

    ''' <summary>
    ''' Only points the shared selection at tblName; no SQL runs. When baseTable is empty, it is
    ''' resolved through TableManager.
    ''' </summary>
    Public Overrides Function CreateSelectionFromTable(tblName As String, baseTable As String) As Boolean
        'Wenn eine Tabelle Datenbank-Tabelle überrgeben wird, welche selbst eine BaseTable ist, so muss als baseTable auch diese übergeben werden
        If baseTable.IsEmpty Then
            baseTable = TableManager.GetBaseTableName(tblName, True)
        End If
        Selection.Set(IGis.TableType.BasisTable, baseTable, tblName)
        Return True
    End Function

    ''' <summary>
    ''' The table must exist, otherwise an exception with DLG_0120 is raised. A null or empty index
    ''' list returns False without changing the selection. Otherwise the default selection view is
    ''' dropped and recreated as the rows whose keyCol value is in the list, and the selection is
    ''' pointed at it.
    ''' </summary>
    Public Overrides Function CreateSelectionFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean

        If Not Table(tblName).Open Then Throw New Exception(String.Format(CynoDor.Resources.Resources.DLG_0120, tblName))

        If indList.IsNull OrElse indList.Count = 0 Then Return False

        Dim tab = Table(tblName)
        Dim baseTableName = TableManager.GetBaseTableName(tblName, True)
        Dim localKeyCol = Table(tblName).Column(keyCol)
        If localKeyCol.DataTyp = ColDataType.String Then
            ' String keys are quoted in place, so the caller's ArrayList holds quoted values after
            ' the call.
            For i = 0 To indList.Count - 1
                indList(i) = HandleQuotes(CStr(indList(i)))
            Next
        End If

        Dim sVal = indList.ToArray.Join(", ")
        Dim sqlByIndex = $"SELECT * FROM {tab.NameSql} a WHERE a.{tab.Column(keyCol).NameSql} IN ({sVal})"
        Dim ds = Table(DefaultSelectionTableName)
        ds.Drop()
        Dim view As New ViewInfo() With {.ViewName = ds.UserTableName, .ViewSchema = ds.Schema, .ViewSql = sqlByIndex}
        DbObject.CreateView(view)
        Selection.Set(IGis.TableType.BasisTable, baseTableName, DefaultSelectionTableName)

        Return True
    End Function

    ''' <summary>
    ''' Each table is read in full through GetDataTable, so every DataTable carries the appended
    ''' RowId column.
    ''' </summary>
    Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet
        Dim ds As New DataSet
        For Each dt In (From s In lstTables Select Table(s).GetDataTable)
            ds.AddDataTable(dt)
        Next
        Return ds
    End Function

    ''' <summary>
    '''     Ermittelt den Wert der DB-Funktion fkt. Die Temp-Tabellen "myzugriff_tempN"
    '''     müssen noch geschlossen werden!
    ''' </summary>
    Public Overrides Function GetColumnFromTableFunctionTempValue(selTableName As String, baseTableName As String, fromSelTableName As String, fromBaseTableName As String, columnName As String, fkt As String, linkInfos() As ILink.LinkInfo) As Object
        ' Reads the value of the column named by fkt in the first row of fromSelTableName, as
        ' ordered by GetRawValue.
        Return Table(fromSelTableName).GetRawValue(fkt, 0)
    End Function

    Public Overrides Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String, fkt As String) As Object
        Throw New NotImplementedException("GetColumnFunctionTempValue")
    End Function

    ''' <summary>
    ''' Iterator: each table is queried only when the caller reaches it during enumeration, and
    ''' hidden columns are removed before it is yielded.
    ''' </summary>
    Public Overrides Iterator Function ExportData(lstTables As List(Of String)) As IEnumerable(Of DataTable)
        For Each tblName In lstTables
            Dim dt = Table(tblName).GetDataTable()
            Yield RemoveHiddenColumns(dt, False)
        Next
    End Function

    Public Overrides Sub CloseTempTables()
        Try
            ' Suffix matching is case-insensitive. For example, with session "1234", "orte_1234"
            ' is dropped but "orte_12345" is not. Each match is dropped and its catalog entry
            ' removed. The first exception stops the loop and is only written to the protocol.
            For Each dbTable In (From tbl In DbObject.GetTables("") Where tbl.Name.EndsWithIC("_" & SessionId) Select tbl).ToList()
                Dim tab = Table(dbTable.Name, dbTable.Schema)
                tab.Drop()
                tab.RemoveMappable()
            Next
        Catch ex As Exception
            CynoDor.Project.Contracts.Globals.Info.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Keeps the selection's table name and base table in memory. Set changes only these fields,
    ''' while RowCount, Data and Close query or drop the table that Name currently refers to.
    ''' </summary>
    Private Class SelectionInfo
        Inherits BaseSelectionInfo

        Private ReadOnly _DbDataGis As Data

        Private _selectionBaseTable As String

        ''' <summary>
        ''' The constructor assignment runs after the field initializer below, so the owning Data's
        ''' DefaultSelectionTableName decides the starting name.
        ''' </summary>
        Sub New(dataGis As Data)
            MyBase.New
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
                Return IGis.TableType.BasisTable
            End Get
        End Property

        Private _name As String = TblSelectionDb
        Public Overrides ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Overrides ReadOnly Property RowCount() As Integer
            Get
                ' Counts the rows of the current selection table on every access. It returns -1
                ' when the result cannot be converted to an integer.
                Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM {DbDataGis.Table(Name).NameSql}"), -1)
            End Get
        End Property

        ''' <summary>
        ''' The two-argument form changes only the base table and keeps the current selection name;
        ''' the three-argument form replaces both.
        ''' </summary>
        Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String)
            _selectionBaseTable = baseTblName
        End Sub

        Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String, selName As String)
            _selectionBaseTable = baseTblName
            _name = selName
        End Sub

        Public Overrides Sub Close()
            ' Delegates to TableInfo.Close, which drops the table only if its name carries this
            ' session's suffix.
            DbDataGis.Table(Name).Close()
        End Sub

        Public Overrides ReadOnly Property FirstRowHasObject As Boolean
            Get
                Throw New NotImplementedException("FirstRowHasObject")
            End Get
        End Property

        Public Overrides ReadOnly Property Data As DataTable
            Get
                Return DbDataGis.Table(Name).GetDataTable()
            End Get
        End Property

        Public Overrides ReadOnly Property Data(colList As List(Of String)) As DataTable
            Get
                Return DbDataGis.Table(Name).GetDataTable(colList)
            End Get
        End Property

        Private ReadOnly Property DbDataGis As Data
            Get
                Return _DbDataGis
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Wraps one PostgreSQL table or view. Name is the logical name, and UserTableName is the
    ''' database name, which gets the session suffix unless the table is a registered base table.
    ''' Schema, primary key, mappable state and one ColumnInfo are cached lazily per instance.
    ''' </summary>
    Private Class TableInfo
        Inherits BaseTableInfo

        Private _colsInfo As ColumnsInfo

        Private _name As String
        Private _primaryKeyColumNames As List(Of String)
        Private _primaryKeyColumn As String
        Private _primaryKeyName As String
        Private _primaryKeyColumns As List(Of IColumn)
        ''' <summary>
        ''' Tri-state cache: Nothing means not yet queried. MakeMappable and RemoveMappable reset it
        ''' so the next read queries the catalog again.
        ''' </summary>
        Private _mappable As Boolean? = Nothing
        Private _rowsInfo As RowsInfo
        Private _temporary As Boolean? = Nothing
        Private _schema As String
        Private _dtSchema As DataTable
        Private _userTableName As String

        Private _mappableColumn As String

        Public Overrides ReadOnly Property Columns() As IColumns
            Get
                If _colsInfo.IsNull Then
                    _colsInfo = New TableInfo.ColumnsInfo(Me)
                End If
                Return _colsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSysString() As String
            Get
                ' Prefixes the catalog's COORDINATESYSTEM text with "CoordSys ". A table without a
                ' catalog entry yields "CoordSys " followed by nothing.
                Return $"CoordSys {ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar($"SELECT COORDINATESYSTEM FROM MAPINFO.MAPINFO_MAPCATALOG Where UPPER(TABLENAME) = UPPER('{UserTableName}') AND UPPER(OWNERNAME) = UPPER('{Schema}')"), "")}"
            End Get
        End Property

        Public Overrides ReadOnly Property Mappable As Boolean
            Get
                If Not _mappable.HasValue Then
                    ' The catalog is matched case-insensitively on table name and owner. A result
                    ' that cannot be converted gives -1, which counts as not mappable.
                    _mappable = (ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM MAPINFO.MAPINFO_MAPCATALOG WHERE UPPER(TABLENAME) = UPPER('{UserTableName}') AND UPPER(OWNERNAME) = UPPER('{Schema}')"), -1) > 0)
                End If
                Return _mappable.GetValueOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Spatial column name from the map catalog. Because an empty result is not cached, tables
        ''' without an entry query the catalog again on every access.
        ''' </summary>
        ReadOnly Property MappableColumn As String
            Get
                If _mappableColumn.IsEmpty Then
                    _mappableColumn =
                        ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar(
                            $"SELECT SPATIALCOLUMN FROM MapInfo.MAPINFO_MAPCATALOG WHERE UPPER(TABLENAME) = UPPER('{UserTableName}') AND UPPER(OWNERNAME) = UPPER('{Schema}')"), "")
                End If
                Return _mappableColumn
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Overrides ReadOnly Property UserTableName As String
            Get
                If _userTableName.IsEmpty Then
                    ' Registered base tables that are not temporary keep their name; everything
                    ' else gets the session suffix. For example, "Result" with session "1234"
                    ' becomes "Result_1234". The first result is cached for the life of this
                    ' instance.
                    _userTableName =
                        If(DbDataGis.TableManager.IsBaseTable(Name) AndAlso Not DbDataGis.TableManager.IsTempTable(Name),
                           Name,
                           $"{Name}_{DbDataGis.SessionId}")
                End If
                Return _userTableName
            End Get
        End Property

        Public Overrides ReadOnly Property Open() As Boolean
            Get
                ' "Open" means the table or view exists in the database; nothing is opened or
                ' held.
                Return DbDataGis.DbObject.TableExists(UserTableName, Schema)
            End Get
        End Property

        Public Overrides ReadOnly Property Rows() As IRows
            Get
                If _rowsInfo.IsNull Then
                    _rowsInfo = New TableInfo.RowsInfo(Me, DbDataGis)
                End If
                Return _rowsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property Temporary() As Boolean
            Get
                If Not _temporary.HasValue Then
                    ' A table counts as temporary when its database name ends with the session
                    ' suffix, compared case-insensitively, and the result is cached.
                    _temporary = UserTableName.EndsWithIC($"_{DbDataGis.SessionId}")
                End If
                Return _temporary.Value
            End Get
        End Property

        Public Overrides ReadOnly Property Schema As String
            Get
                ' Resolution order: the schema given to the constructor, then TableManager's
                ' schema, then the database default. An empty result at one step falls through to
                ' the next.
                If _schema.IsEmpty Then
                    _schema = DbDataGis.TableManager.GetTableSchema(Name)
                End If
                If _schema.IsEmpty Then
                    _schema = DbDataGis.DbObject.DefaultSchema()
                End If
                Return _schema
            End Get
        End Property

        ReadOnly Property SchemaTable() As DataTable
            Get
                ' Cached schema DataTable with one row per column. ColumnsInfo.Count and by-index
                ' ColumnInfo.Name read from it.
                If _dtSchema.IsNull Then
                    _dtSchema = DbDataGis.DbObject.GetSchemaTable(UserTableName, Schema)
                End If
                Return _dtSchema
            End Get
        End Property

        Public Overrides ReadOnly Property TableType() As IGis.TableType
            Get
                Return IGis.TableType.BasisTable
            End Get
        End Property

#Region "Constructor"

        Sub New(name As String, dataGis As Data)
            MyBase.New(dataGis)
            ' The name is passed through CheckName together with the session id before it is
            ' stored.
            _name = CheckName(name, DbDataGis.SessionId)
        End Sub

        Sub New(name As String, schema As String, dataGis As Data)
            Me.New(name, dataGis)
            _schema = schema
        End Sub

#End Region

#Region "Column"

        Private _colInfo As ColumnInfo

        ''' <summary>
        ''' Caches only the most recently requested column. The same name, compared
        ''' case-sensitively, returns the same instance; any other name replaces the cache.
        ''' </summary>
        Public Overrides Function Column(colName As String) As IColumn

            If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then
                _colInfo = New ColumnInfo(Me, colName, DbDataGis)
            End If

            Return _colInfo

        End Function

        Public Overrides Function Column(index As Integer) As IColumn

            ' ColumnInfos created by name carry Index -1, so an index lookup after a name lookup
            ' always creates a new instance.
            If _colInfo Is Nothing OrElse _colInfo.Index <> index Then
                _colInfo = New ColumnInfo(Me, index, DbDataGis)
            End If

            Return _colInfo

        End Function

#End Region

#Region "Data Tables"

        Public Overrides Function GetDataTable() As DataTable
            ' Passing -2 as start row means no row limit. All overloads add the key column except
            ' the column-list-plus-filter one.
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
        ''' Builds and runs the SELECT, then appends a RowId column numbered from 1. In a column
        ''' list, entries containing a double quote are skipped; if none remain, the method returns
        ''' Nothing. The primary key is added when addKeyCol is set and the key is not already
        ''' listed. startRowId -2 means no limit, -1 means schema only, and 0 means LIMIT endRowId;
        ''' any other value raises NotSupportedException.
        ''' </summary>
        Public Overloads Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String, ByRef addKeyCol As Boolean) As DataTable

            Dim seed As Integer
            Dim resultColList As New List(Of String)
            Dim pkIncluded = False

            If colList.IsNotEmpty() Then
                Dim rowid = PrimaryKeyColumn
                For i = 0 To colList.Count - 1
                    If Not colList(i).Contains("""") Then
                        resultColList.Add(HandleColumnName(colList(i)))
                        If colList(i).IsEqual(rowid) Then pkIncluded = True
                    End If
                Next
                If resultColList.Count = 0 Then Return Nothing
                If Not pkIncluded Then
                    If addKeyCol AndAlso rowid.IsNotEmpty Then resultColList.Add(HandleColumnName(rowid))
                End If
            Else
                resultColList.Add("*")
            End If

            Dim columns = resultColList.Join(",")
            Dim sqlWhereList As New List(Of String)
            Dim limit = ""

            If sqlWhere.IsNotEmpty(True) Then sqlWhereList.Add(sqlWhere)
            ' For example, (0, 50) adds " LIMIT 50". With -1 a single row is fetched only to
            ' obtain the column types, and it is cleared further down.
            If startRowId = -1 Then
                limit = " LIMIT 1"
            ElseIf startRowId = 0 Then
                limit = $" LIMIT {endRowId}"
            ElseIf startRowId <> -2 Then
                Throw New NotSupportedException($"GetDataTable mit Startrowid = {startRowId}")
            End If
            If sqlWhereList.IsNotEmpty() Then
                ' The leading and trailing spaces let the clause sit between the table name and
                ' the limit. When no filter is given, sqlWhere keeps the value the caller passed.
                sqlWhere = $" WHERE {sqlWhereList.ToArray().Join(" AND ")} "
            End If

            Dim sql = $"SELECT {columns} FROM {NameSql}{sqlWhere}{limit}"

            Dim dt As DataTable
            Dim isReadOnly As Boolean

            Try
                ' Columns are made writable only when the table has a single primary key. With a
                ' composite key, PrimaryKeyName throws inside the Try, and because that exception
                ' has no inner ArgumentException it is rethrown.
                dt = DbDataGis.DbObject.GetDataTable(Name, sql, True)
                If PrimaryKeyColumns.Count > 0 AndAlso PrimaryKeyName.IsNotEmpty Then
                    For Each c In dt.Columns.Cast(Of DataColumn)()
                        c.ReadOnly = False
                    Next
                End If
            Catch ex As Exception
                ' An ArgumentException wrapped by the first read leads to a second read with False
                ' as the third argument, and the result is marked read-only for the view flags
                ' below.
                If ex.InnerException?.GetType() Is GetType(ArgumentException) Then
                    dt = DbDataGis.DbObject.GetDataTable(Name, sql, False)
                    isReadOnly = True
                Else
                    Throw
                End If
            End Try

            If startRowId = -1 Then
                dt.Rows.Clear()
                dt.AcceptChanges()
            End If

            ' RowId values follow the order of the returned rows, from 1 to n. The auto-increment
            ' seed is n + 1, so rows added later continue the numbering. For example, with 3 rows
            ' the ids are 1, 2 and 3, and the next new row gets 4.
            Dim dc = New DataColumn With {.ColumnName = DataGis.RowId, .DataType = GetType(Integer), .Caption = DataGis.RowId, .AllowDBNull = False}
            dt.Columns.Add(dc)
            For i = 1 To dt.Rows.Count
                dt.Rows(i - 1)(DbDataGis.KeyColName) = i
            Next
            seed = dt.Rows.Count

            With dt.Columns(DbDataGis.KeyColName)
                .DefaultValue = Nothing
                .AutoIncrement = True
                .AutoIncrementSeed = seed + 1
                .AutoIncrementStep = 1
                .ReadOnly = True
            End With

            ' Accepting changes here keeps the numbering and the cleared schema-only rows from
            ' showing up as pending changes when the table is later saved.
            dt.AcceptChanges()

            ' Read-only tables, or tables read through the fallback path, block adding, editing
            ' and deleting through the default view.
            If [ReadOnly] OrElse isReadOnly Then
                dt.DefaultView.AllowNew = False
                dt.DefaultView.AllowEdit = False
                dt.DefaultView.AllowDelete = False
            End If

            Return dt

        End Function

        Public Overrides Sub SaveDataTable(dt As DataTable)

            ' UpdateDataTable works from the DataTable's name, so the table is renamed to the
            ' database name for the update. The caller's name is restored in Finally, even when
            ' the update fails.
            Dim tabName = dt.TableName
            dt.TableName = UserTableName

            Try
                ' The DataTable's primary key becomes the column matching PrimaryKeyColumn. With
                ' no key, the array is empty.
                dt.PrimaryKey = (From c As DataColumn In dt.Columns
                                Where c.ColumnName = PrimaryKeyColumn
                                Select c).ToArray
                DbDataGis.DbObject.UpdateDataTable(dt, Schema)
            Finally
                dt.TableName = tabName
            End Try

        End Sub

        ''' <summary>
        ''' Table-level execution goes through the owning Data, so the same len( rewrite and error
        ''' handling apply.
        ''' </summary>
        Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
            Return DbDataGis.Execute(command, showErrMsg)
        End Function

        Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
            Return DbDataGis.ExecuteScalar(command, showErrMsg)
        End Function

#End Region

#Region "Close/Drop/Export to Access"

        ''' <summary>
        ''' Only existing temporary tables are dropped; base tables are never removed by Close.
        ''' </summary>
        Public Overrides Sub Close()
            If DbDataGis.DbObject.TableExists(UserTableName, Schema) AndAlso Temporary Then
                Drop()
            End If
        End Sub

        ''' <summary>
        ''' Views and tables need different DROP statements. Any other object type is left
        ''' untouched, and its catalog entry is kept as well.
        ''' </summary>
        Public Overrides Sub Drop()

            Select Case DbDataGis.DbObject.GetTableType(UserTableName, Schema)
                Case DbTableType.Table
                    DropTable()
                Case DbTableType.View
                    DropView()
            End Select

        End Sub

        ''' <summary>
        ''' Both drop paths also delete the map catalog entry, so the catalog never refers to a
        ''' dropped object.
        ''' </summary>
        Private Sub DropTable()
            DbDataGis.DbObject.DropTable(UserTableName, Schema)
            RemoveMappable()
        End Sub

        Private Sub DropView()
            DbDataGis.DbObject.DropView(New ViewInfo() With {.ViewName = UserTableName, .ViewSchema = Schema})
            RemoveMappable()
        End Sub

        ''' <summary>
        ''' A missing .mdb file is first created from the embedded Access template. The PostgreSQL
        ''' column layout is copied under the new name without hidden columns and hidden types, and
        ''' decimal columns are redeclared as Double with size and scale reset. The Access table is
        ''' then created and filled row by row.
        ''' </summary>
        Public Overrides Sub Export2Mdb(filName As String, tblName As String)

            Dim accDb = New AccDatabase(New AccSettings(filName))
            If Not File.Exists(filName) Then Resource.ExtractResource("Access2000.mdb", filName)
            Dim srcTabName = UserTableName
            Dim tabInfo = DbDataGis.DbObject.GetTableInfo(srcTabName, Schema)
            tabInfo.TableName = tblName 'mit tblName passiert evtl. ein namens-simplifizierung

            'Remove columns
            Dim removeColinfos = (From c In tabInfo.ColumnInfos
                                  Where HiddenColumns.Contains(c.ColumnName.ToLower) OrElse HiddenColumnsDataype.Contains(c.DataTypeFullName.ToLower)).ToList()

            ' A non-null list is returned even when nothing matches, so the loops simply run zero
            ' times in that case.
            If removeColinfos.IsNotNull Then
                For Each colinfo In removeColinfos
                    tabInfo.ColumnInfos.Remove(colinfo)
                Next
            End If

            'Replace type decimal
            Dim decimalTypeColinfos = (From c In tabInfo.ColumnInfos
                                       Where c.DataTypeFullName = GetType(Decimal).FullName).ToList()

            If decimalTypeColinfos.IsNotNull Then
                For Each colinfo In decimalTypeColinfos
                    colinfo.DataTypeFullName = GetType(Double).FullName
                    colinfo.ColumnSize = 0
                    colinfo.ColumnDecimalPlaces = 0
                Next
            End If

            'Create the target table in access
            accDb.CreateTable(tabInfo)

            'Get the data
            Dim dt = accDb.GetDataTable(tblName)
            Dim dtsrc As DataTable

            ' Source data is read for exactly the columns that remain in the Access layout, plus
            ' the key and RowId columns that GetDataTable may append.
            dtsrc = GetDataTable((From c In tabInfo.ColumnInfos Select c.ColumnName).ToList)

            dtsrc = RemoveHiddenColumns(dtsrc, False)

            ' MAPINFO_ID is inserted as the first column and numbered 1..n, so source columns
            ' shift one position to the right.
            Dim dcseq = New System.Data.DataColumn With {.ColumnName = "MAPINFO_ID", .AutoIncrement = True, .AllowDBNull = False}
            dtsrc.Columns.Add(dcseq)
            dcseq.SetOrdinal(0)

            For i = 0 To dtsrc.Rows.Count - 1
                dtsrc.Rows(i)(0) = i + 1
            Next

            dtsrc.AcceptChanges()

            For Each drsrc As DataRow In dtsrc.Rows

                Dim dr = dt.NewRow

                ' Values are copied by column position: column i of the Access table receives
                ' column i of the prepared source. Decimal targets get a Double conversion, and
                ' DBNull is left unset.
                For i = 0 To dt.Columns.Count - 1
                    If dt.Columns(i).DataType.FullName = GetType(Decimal).FullName Then
                        If Not drsrc(i).Equals(DBNull.Value) Then dr(i) = ObjectExtensions.ConvertToDouble(drsrc(i), 0)
                    Else
                        dr(i) = drsrc(i)
                    End If
                Next

                dt.Rows.Add(dr)

            Next

            accDb.UpdateDataTable(dt)

        End Sub

#End Region

#Region "Memory Table"

        ''' <summary>
        ''' RowId values are answered without a query as index + 1. Other columns are numbered with
        ''' row_number ordered by that same column, with nulls last, and row index + 1 is returned.
        ''' Index 0 is therefore the smallest value. SQL errors are written to the protocol and give
        ''' Nothing.
        ''' </summary>
        Public Overrides Function GetRawValue(colName As String, index As Integer) As Object
            Dim sql As String = ""
            If colName.IsEqual(DataGis.RowId) Then
                Return (index + 1).ToString()
            Else
                Try
                    Dim col = Column(colName)
                    sql = $"SELECT {col.NameSql} FROM (SELECT tbl.{col.NameSql}, {GetRownum(col.NameSql)} as rnum FROM {NameSql} tbl) as sub  WHERE rnum = {index + 1}"
                    Return DbDataGis.DbObject.ExecuteScalar(sql).ToString()
                Catch ex As Exception
                    CynoDor.Project.Contracts.Globals.Info.Protocol.Write(New Exception($"Fehler im SQL {sql.Highlight}", ex))
                End Try
            End If
            Return Nothing
        End Function

        Private Function GetRownum(colName As String) As String
            Return $"row_number() over (order by {colName} nulls last)"
        End Function

#End Region

#Region "Create Mappable"

        ''' <summary>
        ''' The target file is deleted first, so Export2Mdb always starts from a fresh copy of the
        ''' template.
        ''' </summary>
        Public Overrides Sub SaveAsAccess(mdbFile As String, tabFile As String)

            File.Delete(mdbFile)

            Export2Mdb(mdbFile, tabFile)

        End Sub

#End Region

        Public Overrides Sub DeleteAllRows()
            DbDataGis.Execute($"DELETE FROM {NameSql}")
        End Sub

        ''' <summary>
        ''' Replaces this table's map catalog entry with a copy of the base table's row, using this
        ''' table's name and schema as TABLENAME and OWNERNAME. The base row is matched by exact,
        ''' case-sensitive name and owner, unlike the UPPER comparisons elsewhere. Database names
        ''' longer than 32 characters are rejected before anything changes.
        ''' </summary>
        Public Overrides Function MakeMappable(baseTableName As String, baseTableSchema As String) As Boolean

            If UserTableName.Length > 32 Then
                Throw New ArgumentOutOfRangeException(NameOf(baseTableName), "MakeMappable: Der Tabellenname darf nicht länger als 30 Zeichen sein! " & UserTableName)
            End If
            RemoveMappable()

            ' Without a schema, baseTableName is treated as a logical name and resolved through
            ' TableManager to the database name and schema.
            If baseTableSchema.IsEmpty() Then
                Dim baseTabGis = DbDataGis.TableManager.GetBaseTable(baseTableName, True)
                baseTableName = baseTabGis.UserTableName
                baseTableSchema = baseTabGis.Schema
            End If

            Dim cols = $"SELECT SPATIALTYPE,'{UserTableName}','{Schema}',SPATIALCOLUMN,DB_X_LL,DB_Y_LL,DB_X_UR,DB_Y_UR,VIEW_X_LL,VIEW_Y_LL,VIEW_X_UR,VIEW_Y_UR,COORDINATESYSTEM,SYMBOL,XCOLUMNNAME,YCOLUMNNAME,RENDITIONTYPE,RENDITIONCOLUMN,RENDITIONTABLE,NUMBER_ROWS FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{baseTableName}' AND OWNERNAME = '{baseTableSchema}'"
            Dim ret = DbDataGis.Execute($"INSERT INTO MAPINFO.MAPINFO_MAPCATALOG (SPATIALTYPE,TABLENAME,OWNERNAME,SPATIALCOLUMN,DB_X_LL,DB_Y_LL,DB_X_UR,DB_Y_UR,VIEW_X_LL,VIEW_Y_LL,VIEW_X_UR,VIEW_Y_UR,COORDINATESYSTEM,SYMBOL,XCOLUMNNAME,YCOLUMNNAME,RENDITIONTYPE,RENDITIONCOLUMN,RENDITIONTABLE,NUMBER_ROWS) ({cols})")

            ' Both caches are reset so Mappable and MappableColumn read the new entry.
            _mappable = Nothing
            _mappableColumn = ""

            Return ret

        End Function

        Public Overrides Function RemoveMappable() As Boolean

            ' Matching is case-insensitive, and deletion runs only when an entry exists. The
            ' method always returns True and resets the caches either way.
            If ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM MAPINFO.MAPINFO_MAPCATALOG WHERE UPPER(TABLENAME) = '{UserTableName.ToUpper}' AND UPPER(OWNERNAME) = '{Schema.ToUpper}'"), -1) > 0 Then
                DbDataGis.Execute($"DELETE FROM MAPINFO.MAPINFO_MAPCATALOG WHERE UPPER(TABLENAME) = '{UserTableName.ToUpper}' AND UPPER(OWNERNAME) = '{Schema.ToUpper}'")
            End If

            _mappable = Nothing
            _mappableColumn = ""

            Return True

        End Function

        Public Overrides Function TableExists([params] As ITable.TableParams) As Boolean
            Return DbDataGis.DbObject.TableExists([params].Name, [params].DbmsSchema)
        End Function

        Private ReadOnly Property PrimaryKeyColumNames As List(Of String)
            Get
                If _primaryKeyColumNames Is Nothing Then
                    ' Key columns are read from BaseTable rather than from this table, so a view
                    ' registered on a base table reports that table's primary key.
                    _primaryKeyColumNames = DbDataGis.DbObject.GetPrimaryKeyColumnNames(BaseTable.Name, BaseTable.Schema)
                End If
                Return _primaryKeyColumNames
            End Get
        End Property

        Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of IColumn)
            Get
                If _primaryKeyColumns Is Nothing Then
                    _primaryKeyColumns = (From pk In PrimaryKeyColumNames
                                          Select New ColumnInfo(Me, pk, DbDataGis)).Cast(Of IColumn).ToList()
                End If
                Return _primaryKeyColumns
            End Get
        End Property

        Public Overrides ReadOnly Property PrimaryKeyColumn As String
            Get
                ' Holds the first key column name, or "" when there is none. The empty result is
                ' not cached, but the underlying name list is, so repeat calls do not query again.
                If _primaryKeyColumn.IsNullOrEmpty() Then
                    Dim pk = PrimaryKeyColumNames.FirstOrDefault()
                    _primaryKeyColumn = If(pk.IsNotNull, pk, "")
                End If
                Return _primaryKeyColumn
            End Get
        End Property

        ReadOnly Property PrimaryKeyName As String
            Get
                ' Requires exactly one key column: none raises a WarningException, and a composite
                ' key raises NotSupportedException.
                If _primaryKeyName.IsNull Then
                    If PrimaryKeyColumns.Count = 0 Then
                        Throw New WarningException($"Die Tabelle {Name.Highlight} hat keinen Primärschlüssel!", 0)
                    ElseIf PrimaryKeyColumns.Count > 1 Then
                        Throw New NotSupportedException("Zusammengesetzte Primärschlüssel werden nicht unterstützt!")
                    Else
                        _primaryKeyName = PrimaryKeyColumns.First.Name
                    End If
                End If
                Return _primaryKeyName
            End Get
        End Property

        Private ReadOnly Property DbDataGis As Data
            Get
                Return CType(DataGis, Data)
            End Get
        End Property

        Private Function HandleColumnName(val As String) As String
            Return DbDataGis.DbObject.HandleColumnName(val)
        End Function

        Public Overrides Function HandleQuotes(val As String) As String
            Return DbDataGis.HandleQuotes(val)
        End Function

        ''' <summary>
        ''' No quote rewriting is applied for PostgreSQL; the SQL is returned as given.
        ''' </summary>
        Public Overrides Function ReplaceQuotes(sql As String) As String
            Return sql
        End Function

        Public Overrides Function GetExpression(expression As DbExpression, ParamArray arguments() As String) As String
            Return DbDataGis.GetExpression(expression, arguments)
        End Function

        Protected Class ColumnsInfo
            Inherits BaseColumnsInfo

            Private ReadOnly _table As TableInfo

            Sub New(table As TableInfo)
                _table = table
            End Sub

            Public Overrides ReadOnly Property Count() As Integer
                Get
                    ' One row of the schema table per column.
                    Return _table.SchemaTable.Rows.Count
                End Get
            End Property

            Public Overrides Sub Add(colName As String, dataType As ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
                Throw New NotImplementedException("ColumnInfo Add")
            End Sub

            Public Overrides Function GetList() As List(Of String)
                Dim lstCols As New List(Of String)
                ' Skips hidden column names (compared in lower case) and binary columns. Each
                ' Column(i) call replaces the table's cached ColumnInfo.
                For i As Integer = 0 To Count - 1
                    Dim colInfo As IColumn = _table.Column(i)
                    If Not HiddenColumns.Contains(colInfo.Name.ToLower()) AndAlso colInfo.DataTyp <> ColDataType.BinaryObject Then
                        lstCols.Add(colInfo.Name)
                    End If
                Next
                Return lstCols
            End Function

        End Class

        Private Class ColumnInfo
            Inherits BaseTableInfo.BaseColumnInfo

            Private ReadOnly Property TmpPrepareTableName As String
                Get
                    ' Session-suffixed name of the helper view used by PrepareFunctionValue, so
                    ' concurrent sessions do not collide.
                    Return $"tmpGetFunctionValue_{DbDataGis.SessionId}"
                End Get
            End Property

            Public Overrides ReadOnly Property Caption As String
                Get
                    Throw New NotImplementedException("ColumnInfo Caption")
                End Get
            End Property

            Public Overrides ReadOnly Property DataTyp As ColDataType
                Get
                    ' Queried from the database on every access; nothing is cached, and other
                    ' properties such as Width and DecPlaces call it again.
                    Dim typstring = DbDataGis.DbObject.GetColumnDataType(Table.UserTableName, Name, Table.Schema)
                    Return GetColDataTypeMapping(typstring)
                End Get
            End Property

            Public Overrides ReadOnly Property DecPlaces As Integer
                Get
                    Dim decimalPlaces = 0
                    ' Non-decimal columns report 0. Decimal columns read numeric_scale for the
                    ' base table's column, and a NULL result gives -1.
                    If DataTyp <> ColDataType.Decimal Then Return decimalPlaces

                    Dim origTab = DbDataGis.TableManager.GetBaseTable(Table.Name, True)

                    Dim sql = $"SELECT numeric_scale FROM information_schema.columns WHERE upper(table_schema) = '{origTab.Schema.ToUpper}' AND upper(table_name) = '{origTab.UserTableName.ToUpper}' and upper(column_name) = '{Name.ToUpper}';"
                    decimalPlaces = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sql), -1)

                    Return decimalPlaces
                End Get
            End Property

            Public Overrides ReadOnly Property Exists As Boolean
                Get
                    Return DbDataGis.DbObject.GetTableInfo(Table.UserTableName, Table.Schema).ColumnInfos.Any(Function(colInfo) colInfo.ColumnName.IsEqual(Name))
                End Get
            End Property

            Private _Index As Integer
            Public Overrides ReadOnly Property Index() As Integer
                Get
                    Return _Index
                End Get
            End Property

            Public Overrides ReadOnly Property IsIndexed As Boolean
                Get
                    Throw New NotImplementedException("ColumnInfo Index")
                End Get
            End Property

            Private _name As String
            Public Overrides ReadOnly Property Name() As String
                Get

                    ' Columns created by index get their name lazily from the schema table row at
                    ' that index. A missing ColumnName value throws.
                    If _name.IsNull Then _name = DbTableInfo.SchemaTable.Rows(Index).GetString("ColumnName", throwError:=True)

                    Return _name

                End Get
            End Property

            Public Overrides ReadOnly Property NameSql As String
                Get
                    Return DbDataGis.HandleColumnName(Name)
                End Get
            End Property

            Public Overrides ReadOnly Property FullNameSql As String
                Get
                    ' Table-qualified name for join conditions, where the same column name can
                    ' occur in both tables.
                    Return $"{Table.NameSql}.{NameSql}"
                End Get
            End Property

            Private ReadOnly Property DbDataGis As Data
                Get
                    Return CType(Me.BaseDataGis, Data)
                End Get
            End Property

            Private ReadOnly Property DbTableInfo As TableInfo
                Get
                    Return CType(Me.BaseTableInfo, TableInfo)
                End Get
            End Property

            Public Overrides ReadOnly Property Width As Integer
                Get

                    Dim columnInfoToGet As String
                    ' String columns report character_maximum_length; all other types report
                    ' numeric_precision. Both are read for the base table, and NULL gives -1.
                    Select Case DataTyp
                        Case ColDataType.String
                            columnInfoToGet = "character_maximum_length"
                        Case Else
                            columnInfoToGet = "numeric_precision"
                    End Select

                    Dim origTab = DbDataGis.TableManager.GetBaseTable(Table.Name, True)

                    Dim sql = $"SELECT {columnInfoToGet} FROM information_schema.columns WHERE upper(table_schema) = '{origTab.Schema.ToUpper}' AND upper(table_name) = '{origTab.UserTableName.ToUpper}' and upper(column_name) = '{Name.ToUpper}';"
                    Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sql), -1)

                End Get
            End Property

            ''' <summary>
            ''' Without a name or index, Index stays 0 and Name is resolved from the first schema
            ''' row.
            ''' </summary>
            Public Sub New(table As TableInfo, dataGis As Data)
                MyBase.New(table, dataGis)
            End Sub

            Public Sub New(table As TableInfo, name As String, dataGis As Data)
                MyBase.New(table, dataGis)
                _name = name
                ' Index -1 marks a ColumnInfo created by name, so Column(index) never matches it.
                _Index = -1
            End Sub

            Public Sub New(table As TableInfo, index As Integer, dataGis As Data)
                MyBase.New(table, dataGis)
                _Index = index
            End Sub

            Public Overrides Function ExecuteScalarAggregateDouble(funktion As IColumn.AggregateFunction) As Double
                ' The typed variants parse the text of the raw aggregate result using the current
                ' culture.
                Return Double.Parse(ExecuteScalarAggregateObject(funktion).ToString())
            End Function

            Public Overrides Function ExecuteScalarAggregateInteger(funktion As IColumn.AggregateFunction) As Integer
                Return Integer.Parse(ExecuteScalarAggregateObject(funktion).ToString())
            End Function

            Public Overrides Function ExecuteScalarAggregateLong(funktion As IColumn.AggregateFunction) As Long
                Return Long.Parse(ExecuteScalarAggregateObject(funktion).ToString())
            End Function

            Public Overrides Function ExecuteScalarAggregateString(funktion As IColumn.AggregateFunction) As String
                Return ExecuteScalarAggregateObject(funktion).ToString()
            End Function

            Private Function ExecuteScalarAggregateObject(funktion As IColumn.AggregateFunction) As Object
                ' The enum member's name is written as the SQL function name, applied to this
                ' column over the whole table.
                Dim sql = $"SELECT {funktion}({NameSql}) FROM {Table.NameSql}"
                Return DbDataGis.DbObject.ExecuteScalar(sql)
            End Function

            Private Function CreateTmpPrepareTable() As ITable
                Return CreateTmpPrepareTable(Table.UserTableName)
            End Function

            ''' <summary>
            ''' Creates a session-suffixed view selecting all rows of tblName and returns its
            ''' TableInfo.
            ''' </summary>
            Private Function CreateTmpPrepareTable(tblName As String) As ITable
                Dim dstTable = DbDataGis.Table(TmpPrepareTableName)
                Dim srcTable = DbDataGis.Table(tblName)
                Dim view As New ViewInfo With {.ViewName = dstTable.UserTableName, .ViewSchema = dstTable.Schema, .ViewSql = $"SELECT * FROM {srcTable.NameSql}"}
                DbDataGis.DbObject.CreateView(view)
                Return dstTable
            End Function

            Public Overrides Function PrepareFunctionValue(fkt As String) As String
                Dim table As ITable = CreateTmpPrepareTable()
                ' PostgreSQL passes an UPDATE on a simple single-table view through to the
                ' underlying table, so this writes fkt into the source table's column for every
                ' row. The helper view's logical name is returned.
                DbDataGis.Execute($"UPDATE {table.NameSql} SET {NameSql} = {fkt}")
                Return table.Name
            End Function

            Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo) As String
                Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
            End Function

            Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo, dynamic As Boolean) As String

                ' Updates this column in every row with the scalar result of fkt over
                ' fromTableName, through a temporary view. The subquery must return at most one
                ' row, or PostgreSQL rejects the update. The view is then closed, which drops it
                ' because of its session suffix.
                Dim tmpTable As ITable = CreateTmpPrepareTable(GetTableName(fromTableName))
                DbDataGis.Execute($"UPDATE {Table.NameSql} SET {NameSql} = (SELECT {fkt} FROM {tmpTable.NameSql})")

                'Tabelle wieder löschen
                tmpTable.Close()

                Return Table.Name

            End Function

            Public Overrides Sub UpdateWithFunction(fkt As String)

                ' Updates the base table, but only for rows whose primary key occurs in this table
                ' or view. PrimaryKeyName requires a single-column key.
                Dim origTab = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
                Dim pk = Table.Column(DbTableInfo.PrimaryKeyName)
                Dim sql = $"UPDATE {origTab.NameSql} SET {NameSql} = {fkt} WHERE {pk.NameSql} IN (SELECT {pk.NameSql} FROM {Table.NameSql})"
                DbDataGis.Execute(sql)

            End Sub

            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo)
                ' When the source is this same table, the per-row update is used; otherwise the
                ' update uses a scalar subquery.
                If fromTableName = Table.Name Then
                    UpdateWithFunction(fkt)
                Else
                    UpdateWithFunction(fkt, fromTableName, linkInfos, False)
                End If
            End Sub

            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo, dynamic As Boolean)

                Dim tmpTable = DbDataGis.Table(fromTableName)
                ' Every row of this table receives the same scalar value of fkt computed over
                ' fromTableName.
                Dim sql = $"UPDATE {Table.NameSql} SET {NameSql} = (SELECT {fkt} FROM {tmpTable.NameSql})"
                DbDataGis.Execute(sql)

            End Sub

            Public Overrides Sub UpdateWithValue(value As String)

                ' Formats value as an SQL literal for the column's type. An empty date becomes
                ' NULL. Dates and strings are quoted, and Double and Decimal use invariant "G"
                ' formatting so the decimal separator is a dot. Other types are inserted as given,
                ' and every row is updated.
                Select Case DataTyp
                    Case ColDataType.Date
                        If value.IsEmpty() Then
                            value = "NULL"
                        Else
                            value = DbDataGis.DbObject.Hq(value)
                        End If
                    Case ColDataType.String
                        value = DbDataGis.DbObject.Hq(value)
                    Case ColDataType.Double
                        value = value.ConvertTo(Of Double).ToString("G", NumberFormatInfo.InvariantInfo)
                    Case ColDataType.Decimal
                        value = value.ConvertTo(Of Decimal).ToString("G", NumberFormatInfo.InvariantInfo)
                End Select

                DbDataGis.Execute($"UPDATE {Table.NameSql} SET {NameSql} = {value}")

            End Sub

            Public Overrides Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos() As ILink.LinkInfo)
                Throw New NotImplementedException("UpdateWithTableColumn ist für PostGis nicht implementiert")
            End Sub

            Public Overrides Function GetAutoValue() As String
                Try
                    ' Next free value is the maximum plus 1, with a NULL maximum giving 1. If the
                    ' query fails, numeric columns fall back to "1" and all others to "".
                    Return (DbDataGis.ExecuteScalar(GetAggregateSql(DbExpression.Max)).ConvertToInt(0) + 1).ToString()
                Catch
                    Select Case DataTyp
                        Case ColDataType.Double, ColDataType.Integer, ColDataType.Long
                            Return "1"
                        Case Else
                            Return ""
                    End Select
                End Try
            End Function

            Public Overrides Function GetValueList() As ArrayList

                ' Collects distinct non-null values and sorts them. Nothing is returned when the
                ' column has no non-null value.
                Dim dt = DbDataGis.DbObject.GetDataTable(Table.UserTableName, $"SELECT DISTINCT {NameSql} FROM {Table.NameSql} WHERE NOT {NameSql} IS NULL", True)
                Dim intCount = dt.Rows.Count

                If intCount > 0 Then
                    Dim valueList = New ArrayList(intCount - 1)
                    For Each dr As DataRow In dt.AsEnumerable()
                        valueList.Add(dr(0))
                    Next
                    valueList.Sort()
                    Return valueList
                Else
                    Return Nothing
                End If

            End Function

            Public Overrides Function GetMaxValue() As String
                Return DbDataGis.ExecuteScalar(GetAggregateSql(DbExpression.Max))
            End Function

            Public Overrides Function GetMinValue() As String
                Return DbDataGis.ExecuteScalar(GetAggregateSql(DbExpression.Min))
            End Function

            Private Function GetAggregateSql(aggregateFunction As DbExpression) As String
                Return $"SELECT {Table.GetExpression(aggregateFunction, GetColumnQueryForMinMax())} FROM {Table.NameSql}"
            End Function

            ''' <summary>
            '''     converts the column name to an integer and handles the conversion error when not possible
            ''' </summary>
            Private Function GetColumnQueryForMinMax() As String

                ' For string columns, the inner TRANSLATE keeps the non-digit characters, and the
                ' outer TRANSLATE removes them, leaving only the digits. For example, "AB12"
                ' becomes 12, and "ABC" becomes '0' || '' and therefore 0, so MAX and MIN compare
                ' numbers.
                If DataTyp = ColDataType.String Then
                    'Clean column from all string characters to be sure to get a integer value
                    Return $"CAST('0' || nullIF(REPLACE(TRIM(TRANSLATE({NameSql},TRANSLATE({NameSql}, '1234567890 ', ' ' ), '')), '', '0'), '0') AS integer)"
                Else
                    Return NameSql
                End If
            End Function

            Private Function GetTableName(tblName As String) As String
                ' Resolves a logical name to its database name using a fresh TableInfo without an
                ' explicit schema.
                Return New TableInfo(tblName, DbDataGis)?.UserTableName
            End Function
        End Class

        ''' <summary>
        ''' Row operations for one table. Count queries the database on every access and returns -1
        ''' when the result cannot be converted.
        ''' </summary>
        Protected Class RowsInfo
            Inherits BaseRowsInfo

            Private ReadOnly _Table As TableInfo

            Sub New(table As TableInfo, dataGis As Data)
                _Table = table
                _DbDataGis = dataGis
            End Sub

            Public Overrides ReadOnly Property Count() As Integer
                Get
                    Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM {Table.NameSql}"), -1)
                End Get
            End Property

            Public Overrides ReadOnly Property Table As ITable
                Get
                    Return _Table
                End Get
            End Property

            Public Overrides Sub Add(selectNewRecord As Boolean)
                Throw New NotImplementedException("Add")
            End Sub

            ''' <summary>
            ''' Auto-implemented read-only property; the constructor assigns it through its backing
            ''' field _DbDataGis.
            ''' </summary>
            Private ReadOnly Property DbDataGis As Data

        End Class

    End Class
End Class

End Namespace
