' Implements the GIS data layer on SQL Server by building most working tables as views whose names
' carry a per-session suffix. Each creating operation follows the same path: it wraps the names in
' TableInfo objects, composes a SELECT, calls CreateView on the SqlDatabase, records the base
' table with the TableManager and, in most cases, calls MakeMappable. The nested TableInfo,
' ColumnInfo, ColumnsInfo and RowsInfo classes run their queries through the owning Data object,
' so they share its connection and its session id. SelectionInfo tracks which object and base
' table form the current selection. CloseTempTables drops every object that carries this session's
' suffix.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.DbSet
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Data.Tables.ILink
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.IGis
Imports CynoDor.Contracts.Gis.IGisData
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Data.Access
Imports CynoDor.Data.DataTools
Imports CynoDor.Data.SqlServer
Imports CynoDor.Data.SqlServer.SqlDataSet
Imports CynoDor.Shared.Error
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable

Namespace Gis.SQLServer

    ''' <summary>
    ''' Holds one SqlDatabase and one session id for its whole lifetime. Every TableInfo it creates
    ''' takes its real name, its temporary flag and its cleanup from that session id.
    ''' </summary>
    Public Class Data
        Inherits BaseDataGis

        Private ReadOnly _DbObject As SqlDatabase

        ''' <summary>
        ''' Appended as "_&lt;id&gt;" to every non-base table name. TableInfo.Temporary and
        ''' CloseTempTables match the same suffix, so changing its format affects both creating and
        ''' removing objects.
        ''' </summary>
        Private ReadOnly _SessionId As String

#Region "Allgemein"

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

        Public Overrides ReadOnly Property Selection As ISelection
            Get
                ' Created on first access and then reused, so the selection name and base table
                ' stored by Set persist across calls.
                If Me._selInfo.IsNull() Then
                    Me._selInfo = New SelectionInfo(Me)
                End If

                Return Me._selInfo
            End Get
        End Property

        Public ReadOnly Property DbObject() As SqlDatabase
            Get
                Return Me._DbObject
            End Get
        End Property

        Public ReadOnly Property SessionId() As String
            Get
                Return Me._SessionId
            End Get
        End Property

        Public Sub New(settings As SqlSettings, sessionId As String)

            Me._DbObject = New SqlDatabase(settings)
            ' An empty session id argument is replaced by a generated one, so objects built
            ' without an id normally get different suffixes.
            Me._SessionId = If(sessionId.IsNotEmpty(), sessionId, CreateSessionId())

        End Sub

        ''' <summary>
        ''' Generiert eine SessionId
        ''' </summary>
        ''' <returns>SessionId</returns>
        Private Function CreateSessionId() As String
            ' Takes the 32-bit hash of a fresh GUID as decimal text and removes a leading minus
            ' sign. The result then passes through TrimToMaxLength(4). A hash of -123456789, for
            ' example, becomes "123456789" before trimming.
            Return Guid.NewGuid().GetHashCode().ToString() _
                .Replace("-", "") _
                .TrimToMaxLength(4)
        End Function

        ''' <summary>
        ''' These naming and quoting helpers forward to the SqlDatabase, so SQL Server's rules for
        ''' names, literals and expressions are kept in one place. TableInfo reaches HandleQuotes
        ''' and GetExpression through this object.
        ''' </summary>
        Protected Overrides Function HandleTableName(ByVal schema As String, ByVal tableName As String) As String
            Return Me.DbObject.HandleTableName(schema, tableName)
        End Function

        Protected Overrides Function HandleColumnName(ByVal colName As String) As String
            Return Me.DbObject.HandleColumnName(colName)
        End Function

        Protected Overrides Function GetExpression(expression As DbExpression, ParamArray arguments As String()) As String
            Return Me.DbObject.GetExpression(expression, arguments)
        End Function

        Public Overrides Function HandleQuotes(ByVal val As String) As String
            Return Me.DbObject.Hq(val)
        End Function

        Protected Overrides Function HandleOrderBy(orderBy As String) As String
            ' Runs of whitespace collapse to one space and the text is split at commas. Each part
            ' is split at spaces: its first word is passed through HandleColumnName and only the
            ' second word, such as DESC, is kept. "name  desc, id" becomes the quoted name
            ' followed by desc, then the quoted id.
            Dim colList As List(Of String) = (From col In Regex.Replace(orderBy, "\s+", " ").Split(",")
                                              Let colparts = col.Trim().Split(" ")
                                              Select String.Concat(HandleColumnName(colparts(0).Trim()), If(colparts.Length > 1, $" {colparts(1)}", ""))
                                             ).ToList()
            Return colList.Join(", ")
        End Function

        Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
            Try
                ' Success means the row count from ExecuteNonQuery is zero or greater. A return of
                ' -1 gives False without an exception.
                Return Me.DbObject.ExecuteNonQuery(command) > -1
            Catch ex As Exception
                ' With showErrMsg True the original exception is rethrown with its stack intact.
                ' With False it is swallowed and False is returned, so callers passing False must
                ' check the result.
                If showErrMsg Then : Throw : End If
                Return False
            End Try
        End Function

        Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
            Try
                ' The scalar is returned as text, with "" as the ConvertToString fallback. Errors
                ' follow the same showErrMsg rule as Execute and give "" when suppressed.
                Return ObjectExtensions.ConvertToString(Me.DbObject.ExecuteScalar(command), "")
            Catch ex As Exception
                If showErrMsg Then : Throw : End If
                Return ""
            End Try
        End Function

#End Region  'Allgemein

#Region "GIS- bzw Dateiinfo"

        ''' <summary>
        ''' Datenbanknummer des aktuellen Datenobjektes
        ''' </summary>
        Public Overrides ReadOnly Property GisId() As Integer
            Get
                Return Me.DbObject.DbSet.AutoId
            End Get
        End Property

        Public Overrides ReadOnly Property GisType As GisType
            Get
                Return IGis.GisType.SqlServer
            End Get
        End Property

#End Region  'GIS- bzw Dateiinfo

#Region "Tabellen"

        ''' <summary>
        ''' Every call builds a new TableInfo and nothing is cached per name here. Schema, primary
        ''' keys and the mappable flag are therefore looked up again for each new wrapper.
        ''' </summary>
        Private Function TableSql(tblName As String, schema As String) As TableInfo
            Return New TableInfo(tblName, schema, Me)
        End Function

        Public Overrides Function Table(tblName As String) As ITable
            Return Me.TableSql(tblName, "")
        End Function

        Public Overrides Function Table(tblName As String, schema As String) As ITable
            Return Me.TableSql(tblName, schema)
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As ITable
            ' Turns a zero-based row index into the primary-key value stored at that row of the
            ' source table. It then builds an equality filter on that key.
            Dim sourceTable As ITable = Me.Table(sourceTab)
            Dim pk As String = sourceTable.PrimaryKeyColumn
            ' GetRawValue returns Nothing on failure, and ConvertToString with fallback "" turns
            ' that into an empty key value.
            Dim keyValue As String = ObjectExtensions.ConvertToString(sourceTable.GetRawValue(pk, index), "")
            Return Me.CreateTempTable(sourceTab, resultTab, pk, keyValue, True)
        End Function

        ''' <summary>
        ''' Erzeugt aus der temporären Arbeitstabelle eine neue temporäre Tabelle mit Hilfe einer WHERE-Klausel der Quelltabelle
        ''' </summary>
        ''' <param name="sourceTab">Bestehende (Haupt-)Tabelle</param>
        ''' <param name="resultTab">Zu erzeugende temporäre Tabelle</param>
        ''' <param name="sqlWhere">SQL Where-Bedingung oder komplettes SQL-Select-Statement</param>
        ''' <returns>Initialisierte ITable</returns>
        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As ITable
            Dim sourceTabObj = Me.Table(sourceTab)
            Dim resultTabObj = Me.Table(resultTab)
            Dim baseObj = Me.TableManager.GetBaseTable(sourceTab, True)
            Dim sql As String
            Dim fromFullSelect As Boolean = False

            ' sqlWhere takes one of three forms. Empty text, or the row-id column name, selects
            ' the whole source. Text starting with "select", in any case, becomes the complete
            ' view body. Anything else is appended after WHERE, so "Typ = 3" gives SELECT * FROM
            ' <source> WHERE Typ = 3.
            If sqlWhere.IsEmpty OrElse sqlWhere.IsEqual(RowId, True) Then
                sql = String.Format("SELECT * FROM {0}", sourceTabObj.NameSql)
            ElseIf sqlWhere.StartsWithIC("select") Then
                sql = sqlWhere
                fromFullSelect = True
            Else
                sql = String.Format("SELECT * FROM {0} WHERE {1}", sourceTabObj.NameSql, sqlWhere)
            End If

            Dim viewDef = New ViewInfo With {
                .ViewName = resultTabObj.UserTableName,
                .ViewSchema = resultTabObj.Schema,
                .ViewSQL = sql
            }

            ' The view must exist before the column check below, because ColumnExists inspects the
            ' new view's own columns.
            Me.DbObject.CreateView(viewDef)

            ' The result is registered under sourceTab, so later base-table lookups for resultTab
            ' go through the source.
            Me.TableManager.Add(resultTab, sourceTab)

            ' A filtered copy keeps all source columns and is always made mappable. A free SELECT
            ' may leave out the spatial column, so mapping is set up only when the base table's
            ' MappableColumn exists in the new view.
            If Not fromFullSelect OrElse Me.DbObject.ColumnExists(resultTabObj.UserTableName, TryCast(baseObj, TableInfo).MappableColumn, resultTabObj.Schema) Then
                resultTabObj.MakeMappable(baseObj)
            End If

            Return resultTabObj
        End Function

        ''' <summary>
        ''' Erzeugt aus der temporären Arbeitstabelle eine neue temporäre Tabelle
        ''' </summary>
        ''' <param name="sourceTab">Bestehende (Haupt-)Tabelle</param>
        ''' <param name="resultTab">Zu erzeugende temporäre Tabelle</param>
        ''' <param name="valKeyColName">Feldname auf den sich die Suche bezieht</param>
        ''' <param name="keyValue">Aktueller Wert</param>
        ''' <param name="isEqual">True: Select x; False: Select x,y ...</param>
        ''' <returns>Initialisierte ITable</returns>
        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As String, isEqual As Boolean) As ITable
            Dim sourceTabObj = Me.Table(sourceTab)
            Dim resultTabObj = Me.Table(resultTab)
            Dim baseObj = Me.TableManager.GetBaseTable(sourceTab, True)
            ' isEqual True builds an equality filter, and False builds its negation with <>.
            Dim sign = If(isEqual, "=", "<>")
            Dim sql As String

            ' Case 1 applies when the search column is this layer's row-id column, compared
            ' case-insensitively. keyValue is then a 1-based row position rather than a stored
            ' value.
            If valKeyColName.IsEqual(KeyColName, True) Then
                ' Fall 1: Temporäre ID-Spalte PX statt Key
                If keyValue = "1" AndAlso sourceTabObj.UserTableName <> resultTabObj.UserTableName Then
                    ' oberster Datensatz der Hauptabelle, außer bei Suche
                    sql = String.Format("SELECT TOP 1 * FROM {0} ", sourceTabObj.NameSql)
                Else
                    ' temporäre Tabelle PX = 123 => PK-Wert ermitteln
                    Dim pkCols As List(Of String) = Me.DbObject.GetPrimaryKeyColumnNames(baseObj.UserTableName, baseObj.Schema)

                    ' Without a primary key on the base table, a row position cannot be turned
                    ' into a stored key, so a warning is raised.
                    If pkCols.Count = 0 Then
                        Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0093, baseObj.UserTableName))
                    End If

                    Dim pkName As String = pkCols(0)

                    ' Reads only the key column of the source, using the name of the base table's
                    ' first key column. Rows come back in the order the server returns them.
                    Dim pkTable As DataTable = Me.DbObject.GetDataTable(sourceTabObj.UserTableName, String.Format("SELECT {0} FROM {1}", sourceTabObj.Column(pkName).NameSql, sourceTabObj.NameSql), True)

                    Dim oKeyFld As Object

                    ' keyValue must parse as an integer from 1 to the row count; any other value
                    ' makes Rows(...) throw. For "3" with keys 10, 20 and 30, the third row gives
                    ' 30.
                    oKeyFld = pkTable.Rows(CInt(keyValue) - 1).Item(0)

                    ' Only string keys are quoted. Numbers go into String.Format as they are,
                    ' giving for example WHERE <base>.<pk> = 30.
                    If TypeOf oKeyFld Is String Then
                        oKeyFld = Me.HandleQuotes(oKeyFld.ToString())
                    End If

                    ' The view reads from the base table, not from the source, so it holds the
                    ' full base row for the chosen key.
                    sql = String.Format("SELECT * FROM {0} WHERE {1} {2} {3}", baseObj.NameSql, baseObj.Column(pkCols(0)).FullNameSql, sign, oKeyFld)
                End If
            Else
                ' Fall 2: Normal
                If sourceTabObj.UserTableName = resultTabObj.UserTableName Then
                    Dim col As ITable.IColumn = baseObj.Column(valKeyColName)
                    If col.DataTyp = IGisData.ITable.IColumn.ColDataType.String Then
                        keyValue = Me.HandleQuotes(keyValue)
                    End If
                    sql = String.Format("SELECT * FROM {0} WHERE {1} {2} {3}", baseObj.NameSql, baseObj.Column(valKeyColName).FullNameSql, sign, keyValue)
                Else
                    ' With different tables, the column type is read from the source as a .NET
                    ' type name, so a string column matches "System.String". Double quotes inside
                    ' the value are removed before it is quoted.
                    Dim colType = Me.DbObject.GetColumnDataType(sourceTabObj.UserTableName, valKeyColName, sourceTabObj.Schema)

                    If colType = GetType(String).FullName Then
                        keyValue = keyValue.Replace("""", "")
                        keyValue = Me.HandleQuotes(keyValue)
                    End If

                    sql = String.Format("SELECT * FROM {0} WHERE {1} {2} {3}", sourceTabObj.NameSql, sourceTabObj.Column(valKeyColName).FullNameSql, sign, keyValue)
                End If
            End If

            If sql.IsNotEmpty() Then

                Dim viewDef = New ViewInfo With {
                    .ViewName = resultTabObj.UserTableName,
                    .ViewSchema = resultTabObj.Schema,
                    .ViewSQL = sql
                }

                Me.DbObject.CreateView(viewDef)

                ' Registered under the base table's real name and mapped from the base table,
                ' because in Case 1 the view reads the base table directly.
                Me.TableManager.Add(resultTab, baseObj.UserTableName)
                Me.Table(resultTabObj.UserTableName).MakeMappable(baseObj)

                Return resultTabObj
            Else
                Return Nothing
            End If

        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String)) As ITable
            ' An empty or Nothing column list creates nothing and returns Nothing. Otherwise the
            ' names are joined by QuoteJoin with commas, using [ and ] as delimiters.
            If colList?.Any = True Then
                Dim sourceTabObj = Me.Table(sourceTab)
                Dim resultTabObj = Me.Table(resultTab)
                Dim baseObj = Me.TableManager.GetBaseTable(sourceTab, False)
                Dim viewDef = New ViewInfo With {
                    .ViewName = resultTabObj.UserTableName,
                    .ViewSchema = resultTabObj.Schema,
                    .ViewSQL = $"SELECT {colList.QuoteJoin(",", "[", "]")} FROM {sourceTabObj.NameSql}"
                }
                Me.DbObject.CreateView(viewDef)

                Me.TableManager.Add(resultTab, sourceTab)
                Me.Table(resultTabObj.UserTableName).MakeMappable(baseObj)

                Return resultTabObj
            Else
                Return Nothing
            End If
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As ITable
            ' Same as the overload above, plus an optional filter. A non-empty where gets a WHERE
            ' prefix and is inserted unchanged, so it must be valid SQL against the source.
            If colList?.Any = True Then
                Dim sourceTabObj = Me.Table(sourceTab)
                Dim resultTabObj = Me.Table(resultTab)
                Dim baseObj = Me.TableManager.GetBaseTable(sourceTab, False)
                Dim whereStr As String = ""

                If where.IsNotEmpty Then
                    whereStr = $" WHERE {where}"
                End If

                Dim viewDef = New ViewInfo With {
                    .ViewName = resultTabObj.UserTableName,
                    .ViewSchema = resultTabObj.Schema,
                    .ViewSQL = $"SELECT {colList.QuoteJoin(",", "[", "]")} FROM {sourceTabObj.NameSql} {whereStr}"
                }
                Me.DbObject.CreateView(viewDef)

                Me.TableManager.Add(resultTab, sourceTab)
                Me.Table(resultTabObj.UserTableName).MakeMappable(baseObj)

                Return resultTabObj
            Else
                Return Nothing
            End If
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As LinkInfo) As ITable
            ' Passes Nothing as orderBy to the next overload.
            Return Me.CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As LinkInfo, orderBy As String) As ITable
            ' Passes an empty where clause, so only the ordering applies.
            Return Me.CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As LinkInfo, where As String, orderBy As String) As ITable
            Dim sqlSpace As String = Nothing

            ' Neuen Tabellenblock erstellen
            Dim orderbySql As String = ""
            Dim sqlTop As String = ""

            ' At least one link and a non-empty source name are required. Both failures raise
            ' NullReferenceException with resource messages.
            If linkInfos Is Nothing OrElse linkInfos.Length = 0 Then
                Throw New NullReferenceException(CynoDor.Resources.Resources.ERR_0065)
            ElseIf sourceTab Is Nothing OrElse sourceTab = "" Then
                Throw New NullReferenceException(CynoDor.Resources.Resources.ERR_0066)
            End If

            Dim vorigeTab As LinkInfo = linkInfos(0)
            Dim ziel As ITable = Me.TableManager.GetBaseTable(sourceTab, True)

            If orderBy.IsNotEmpty(True) Then
                orderbySql = $" ORDER BY {Me.HandleOrderBy(orderBy)}"
                ' SQL Server rejects ORDER BY inside a view unless TOP is also given. Any ordering
                ' therefore adds TOP(1000000), which caps the view at that many rows.
                sqlTop = " TOP(1000000) "
            End If

            Dim src As ITable = Me.Table(sourceTab)
            Dim tmp As ITable = Me.Table(resultTab)
            ' For every link type except Ohne, the first link's NachTab is the table whose rows
            ' are returned (alias a), and the source supplies the matching values (alias b).
            Dim other As ITable = Me.Table(vorigeTab.NachTab)

            If linkInfos.Length = 1 Then
                ' Ein Link

                Dim other1 As ITable.IColumn = other.Column(vorigeTab.NachTabKey)
                ' other1 is the key column on the returned table and other2 the key column on the
                ' source. For the spatial link types both must be spatial columns, since their
                ' methods STIntersects and STIntersection are called.
                Dim other2 As ITable.IColumn = src.Column(vorigeTab.VonTabKey)
                Dim sql As String

                Select Case vorigeTab.Verbindung

                    Case LinkVerbindung.VorkommenInMenge

                        ' Returns target rows whose key occurs among the source's key values, and
                        ' each target row appears at most once. GROUP BY collapses duplicates in
                        ' the subquery, so source keys 5, 5 and 7 act as IN (5, 7). where is added
                        ' with AND.
                        sql = $"SELECT{sqlTop} * FROM {other.NameSql} a" &
                              $" WHERE a.{other1.NameSql} IN (SELECT {other2.NameSql} FROM {src.NameSql} " &
                              $" GROUP BY {other2.NameSql})" &
                              $"{If(where.IsNotEmpty(True), $" AND {where}", "")} {orderbySql}"

                    Case LinkVerbindung.IntersectsGt

                        ' In the spatial link types an a row appears once for each b row it
                        ' matches, because there is no DISTINCT. The where argument is added with
                        ' AND. The 0.05 threshold is in the squared unit of the geometry's
                        ' coordinate system.
                        sql = $"SELECT{sqlTop} a.* FROM {other.NameSql} a, {src.NameSql} b" &
                              $" WHERE a.{other1.NameSql}.STIntersects(b.{other2.NameSql})=1" &
                              $" AND a.{other1.NameSql}.STIntersection(b.{other2.NameSql}).STArea() > 0.05" &
                              If(where.IsNotEmpty(True), $" AND {where}", "") & $" {orderbySql}"

                    Case LinkVerbindung.Intersects

                        ' Any shared point counts, because STIntersects returns 1 for geometries
                        ' that touch or overlap.
                        sql = $"SELECT{sqlTop} a.* FROM {other.NameSql} a, {src.NameSql} b" &
                              $" WHERE a.{other1.NameSql}.STIntersects(b.{other2.NameSql})=1" &
                              If(where.IsNotEmpty(True), $" AND {where}", "") & $" {orderbySql}"

                    Case LinkVerbindung.MinHalf_A

                        ' Keeps a row of a when its overlap with some b is more than half of a's
                        ' own area. For a of area 10, an overlap of 6 qualifies and 5 does not.
                        sql = $"SELECT{sqlTop} a.* FROM {other.NameSql} a, {src.NameSql} b" &
                              $" WHERE a.{other1.NameSql}.STIntersects(b.{other2.NameSql})=1" &
                              $" AND a.{other1.NameSql}.STIntersection(b.{other2.NameSql}).STArea() > (a.{other1.NameSql}.STArea() * 0.5)" &
                              If(where.IsNotEmpty(True), $" AND {where}", "") & $" {orderbySql}"

                    Case LinkVerbindung.MinHalf_B

                        ' Uses half of b's area instead. With b of area 8, a needs an overlap
                        ' above 4 with that b.
                        sql = $"SELECT{sqlTop} a.* FROM {other.NameSql} a, {src.NameSql} b" &
                              $" WHERE a.{other1.NameSql}.STIntersects(b.{other2.NameSql})=1" &
                              $" AND a.{other1.NameSql}.STIntersection(b.{other2.NameSql}).STArea() > (b.{other2.NameSql}.STArea() * 0.5)" &
                              If(where.IsNotEmpty(True), $" AND {where}", "") & $" {orderbySql}"

                    Case LinkVerbindung.Ohne
                        ' Ohne uses no link at all: the view copies the source, with where as its
                        ' only condition. It is still registered and mapped under the link's
                        ' target table below.
                        sql = $"SELECT{sqlTop} * FROM {src.NameSql}" &
                              $"{If(where.IsNotEmpty(True), $" WHERE {where}", "")}" &
                              $" {orderbySql}"

                    Case Else
                        ' Other link types are rejected with a warning that names the operator.
                        Throw New WarningException($"Der Operator {vorigeTab.Verbindung.ToString.Highlight()} wird bei Verlinkungen zwischen Datenbank-Tabellen nicht unterstützt.") With {.Source = "CreateTempTable SQL Server"}
                End Select

                Dim viewDef = New ViewInfo With {
                    .ViewName = tmp.UserTableName,
                    .ViewSchema = tmp.Schema,
                    .ViewSQL = sql
                }

                Me.DbObject.CreateView(viewDef)

                ' The result is attributed to the target table, so its base table and its spatial
                ' catalog entry come from other.
                Me.TableManager.Add(resultTab, other.UserTableName)
                Me.Table(tmp.UserTableName).MakeMappable(other)

                Return tmp
            Else

                ' Mehrere Links
                Dim idx As Integer = 0

                ' Multi-link chains accept only VorkommenInMenge. The join text is built by
                ' prepending, so the finished statement lists the last link's tables first and the
                ' source last.
                For Each link In linkInfos

                    If link.Verbindung <> LinkVerbindung.VorkommenInMenge Then
                        Throw New NotImplementedException("CreateTempTable mit OBJECTLINK")
                    End If

                    idx += 1
                    Dim tmpTab1 As ITable = Me.Table(link.VonTab)
                    Dim tmpTab2 As ITable = Me.Table(link.NachTab)
                    ' Abschnitt mit der geringsten Tiefe ("Die Tabelle in der Mitte")
                    If idx = 1 AndAlso linkInfos.Length > 1 Then
                        ' For links A to B, B to C and C to D, the first pass gives INNER JOIN
                        ' <src> ON B.key = <src>.key. The second pass prepends INNER JOIN B ON
                        ' C.key = B.key. The last pass wraps all of it as SELECT DISTINCT D.* FROM
                        ' D INNER JOIN C ON D.key = C.key, followed by the earlier joins.
                        sqlSpace = $"INNER JOIN {src.NameSql} ON {tmpTab2.Column(link.NachTabKey).FullNameSql} = {src.Column(link.VonTabKey).FullNameSql}"
                        ' Die restlichen Links von unten nach oben (außer beim 1. Link)
                    ElseIf idx < linkInfos.Length Then
                        sqlSpace = $"INNER JOIN {tmpTab1.NameSql} ON {tmpTab2.Column(link.NachTabKey).FullNameSql} = {tmpTab1.Column(link.VonTabKey).FullNameSql} {sqlSpace}"
                        ' Erster Link: Ziel und dahinterliegende Tabelle hinzufügen
                    Else
                        ' DISTINCT removes the repeats that the INNER JOINs produce when one
                        ' target row matches several rows further down the chain.
                        sqlSpace = $"SELECT DISTINCT {tmpTab2.NameSql}.* FROM {tmpTab2.NameSql} INNER JOIN {tmpTab1.NameSql} ON {tmpTab2.Column(link.NachTabKey).FullNameSql} = {tmpTab1.Column(link.VonTabKey).FullNameSql} {sqlSpace}"
                    End If
                Next


                Dim viewDef = New ViewInfo With {
                    .ViewName = tmp.UserTableName,
                    .ViewSchema = tmp.Schema,
                    .ViewSQL = sqlSpace
                }

                Me.DbObject.CreateView(viewDef)

                ' Registered and mapped against the NachTab of the final link, the table whose
                ' columns the SELECT DISTINCT returns.
                Me.TableManager.Add(resultTab, linkInfos(linkInfos.GetUpperBound(0)).NachTab)
                Me.Table(tmp.UserTableName).MakeMappable(Me.TableManager.GetBaseTable(linkInfos(linkInfos.GetUpperBound(0)).NachTab, True))

                Return tmp
            End If

        End Function

        ''' <summary>
        ''' Erstellt eine temporäre MultiLink Tabelle.
        ''' </summary>
        ''' <param name="sourceTab1">Die erste Tabelle.</param>
        ''' <param name="sourceTab2">Die zweite Tabelle.</param>
        ''' <param name="linkCols">Verknüpfungsspalten (mindestens 1).</param>
        ''' <param name="resultTab">Die Ergebnistabelle.</param>
        ''' <returns>Die temporäre Tabelle.</returns>
        Public Overrides Function CreateTempTableLink(sourceTab1 As String, sourceTab2 As String, linkCols() As CreateTempTableLinkCols, resultTab As String) As ITable
            Dim resultTabObj = Me.Table(resultTab)
            ' The view is registered under the base table name of sourceTab1. This method does not
            ' call MakeMappable, so the joined view gets no catalog entry of its own.
            Dim baseTableName = Me.TableManager.GetBaseTableName(sourceTab1, False)
            Dim tabI As ITable = Me.Table(sourceTab1)
            Dim tabII As ITable = Me.Table(sourceTab2)
            ' Each pair becomes an equality between fully qualified columns, and all pairs are
            ' joined with AND. Pairs (Id, RefId) and (Jahr, Jahr) give an ON clause of A.Id =
            ' B.RefId AND A.Jahr = B.Jahr, with the names in quoted form.
            Dim links As IEnumerable(Of String) = From singleLink In linkCols
                                                  Select $"{tabI.Column(singleLink.LinkCol1).FullNameSql} = {tabII.Column(singleLink.LinkCol2).FullNameSql}"
            Dim sql As String = $"SELECT * FROM {tabI.NameSql} JOIN {tabII.NameSql} ON {links.ToArray().Join(" AND ")}"
            Dim viewDef = New ViewInfo With {
                .ViewName = resultTabObj.UserTableName,
                .ViewSchema = resultTabObj.Schema,
                .ViewSQL = sql
            }

            Me.DbObject.CreateView(viewDef)
            Me.TableManager.Add(resultTab, baseTableName)

            Return resultTabObj
        End Function

        Public Overrides Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable) As ITable
            ' Selection aus DataTable neu erstellen
            Dim tmpTab As ITable = Me.Table(TblSelectionDb)

            ' The fixed selection table name is reused. Any existing object of that name is
            ' dropped before the DataTable's schema and rows are written as a new table.
            If tmpTab.Open Then
                tmpTab.Drop()
            End If

            Me.DbObject.CreateTableFromDatatableWithContent(resultTabDt, tmpTab.UserTableName, tmpTab.Schema)

            Me.TableManager.Add(TblSelectionDb, baseTableName)

            ' The selection now points at the copied rows. The final call joins them to the base
            ' table on its primary key, so resultTabDt must contain that key column.
            Me.Selection.Set(IGis.TableType.SqlExpress, baseTableName, TblSelectionDb)

            Return Me.CreateTempTableFromSelection(resultTab)
        End Function

        Public Overrides Function CreateTableFromDataTable(resultTab As String, resultTabDt As DataTable) As ITable
            Dim resultTabObj As ITable = Me.Table(resultTab)

            ' An existing object of that name is dropped before the DataTable is written. The new
            ' table is then recorded as a base table rather than a temporary one.
            If resultTabObj.Open Then
                resultTabObj.Drop()
            End If

            Me.DbObject.CreateTableFromDatatableWithContent(resultTabDt, resultTabObj.UserTableName, resultTabObj.Schema)
            'Basistabelle hinzufügen
            Me.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = resultTabObj.UserTableName, .Schema = resultTabObj.Schema, .DataGis = resultTabObj.DataGis})

            Return resultTabObj
        End Function

        Public Overrides Function CreateTempTableFromSelection(resultTab As String) As ITable
            ' The base table comes from the current selection's name. When that object does not
            ' exist but its own BaseTable does, the view is built on the latter.
            Dim baseTbl As ITable = Me.TableManager.GetBaseTable(Me.Selection.Name, True)

            If Not baseTbl.Open AndAlso baseTbl.BaseTable.Open Then
                baseTbl = baseTbl.BaseTable
            End If

            Dim selTbl As ITable = Me.Table(Me.Selection.Name)
            Dim resultTabObj As ITable = Me.Table(resultTab)
            Dim pks As List(Of ITable.IColumn) = baseTbl.PrimaryKeyColumns

            ' The result is an inner join of the base table and the selection on the single
            ' primary key, so it holds the full base row of every selected key. A key listed twice
            ' in the selection yields its row twice.
            If pks.Count = 1 Then
                ' Eindeutige PK
                Dim pk = pks.First

                ' Any existing result of the same name is dropped before the view is created under
                ' that name.
                If resultTabObj.Open Then
                    resultTabObj.Drop()
                End If

                Dim sql As String = $"SELECT a.* FROM {baseTbl.NameSql} a INNER JOIN {selTbl.NameSql} b ON a.{baseTbl.Column(pk.Name).NameSql} = b.{selTbl.Column(pk.Name).NameSql}"
                Dim viewDef = New ViewInfo With {
                    .ViewName = resultTabObj.UserTableName,
                    .ViewSchema = resultTabObj.Schema,
                    .ViewSQL = sql
                }

                Me.DbObject.CreateView(viewDef)

                Me.TableManager.Add(resultTab, baseTbl.UserTableName)
                Me.Table(resultTabObj.UserTableName).MakeMappable(baseTbl)

                Return resultTabObj
            ElseIf pks.Count = 0 Then
                ' Keine Eindeutige PK
                Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0093, baseTbl.UserTableName))
            ElseIf pks.Count > 1 Then
                ' Zusammengestzte PK
                Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0094, baseTbl.UserTableName, Environment.NewLine))
            Else
                ' Keine Selektierten Datensätze, keine Temporäre Arbeitstabelle
                Return Nothing
            End If

        End Function

        Public Overrides Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As ITable
            Dim baseTbl As ITable = Me.TableManager.GetBaseTable(Selection.Name, True)
            Dim selTbl As ITable = Me.Table(Selection.Name)
            Dim resultTabObj As ITable = Me.Table(resultTab)
            Dim pks As List(Of ITable.IColumn) = baseTbl.PrimaryKeyColumns

            If pks.Count = 1 Then

                Dim pk = pks.First
                Dim cols As String

                ' Only the listed columns are taken from the base table, each qualified with alias
                ' a. Name and Flaeche give a.<Name>, a.<Flaeche> in quoted form.
                cols = (From c In colList Select $"a.{baseTbl.Column(c).NameSql}").ToList().Join(", ")

                Dim sql As String = $"SELECT {cols} FROM {baseTbl.NameSql} a INNER JOIN {selTbl.NameSql} b ON a.{baseTbl.Column(pk.Name).NameSql} = b.{selTbl.Column(pk.Name).NameSql}"
                Dim viewDef = New ViewInfo With {
                    .ViewName = resultTabObj.UserTableName,
                    .ViewSchema = resultTabObj.Schema,
                    .ViewSQL = sql
                }

                Me.DbObject.CreateView(viewDef)

                Me.TableManager.Add(resultTab, baseTbl.UserTableName)
                Me.Table(resultTabObj.UserTableName).MakeMappable(baseTbl)

                Return resultTabObj
            ElseIf pks.Count = 0 Then
                ' Keine Eindeutige PK
                Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0093, baseTbl.UserTableName))
            ElseIf pks.Count > 1 Then
                ' Zusammengestzte PK
                Throw New WarningException(String.Format(CynoDor.Resources.Resources.ERR_0094, baseTbl.UserTableName, Environment.NewLine))
            Else
                ' Keine Selektierten Datensätze, keine Temporäre Arbeitstabelle
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Erzeugt aus der aktuellen Selektion(temporäre Arbeitstabelle) eine neue temporäre Tabelle
        ''' </summary>
        ''' <param name="resultTab">Zu erzeugende temporäre Tabelle</param>
        ''' <param name="tableType">Type der temporären Tabelle: z.B. MapInfo, Access, etc.</param>
        ''' <returns>Initialisierte ITable</returns>
        Public Overrides Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As TableType) As ITable
            Const baseTab As Boolean = False
            Dim resultTabName As String = Me.Table(resultTab).UserTableName
            Dim baseObj As ITable = Me.TableManager.GetBaseTable(TblSelectionMi, baseTab)

            ' The current selection's rows are written into a new table named after the result's
            ' real name. No schema is passed to this call.
            Me.DbObject.CreateTableFromDatatableWithContent(Me.Selection.Data, resultTabName)

            Me.TableManager.Add(resultTab, baseObj.UserTableName)
            Me.Table(resultTabName).MakeMappable(baseObj)

            ' The single-argument overload then rebuilds resultTab as a join of the base table and
            ' the selection. It drops an existing object of that name first.
            Return Me.CreateTempTableFromSelection(resultTab)
        End Function

        ''' <summary>
        ''' Erzeugt aus einem in der Datenbank vorhandenen Tabellendaten eine neue temporäre Arbeitstabelle
        ''' </summary>
        ''' <param name="sourceTab">Bestehende (Haupt-)Tabelle oder eine Faktentabelle.
        ''' Wenn "Land" eine Haupttabelle ist, kann baseTableName  z.B. "Einwohner" sein.</param>
        ''' <param name="resultTab">Temporäre Tabelle, die die gefundenen
        ''' Haupttabellen-Datensätze enthalten soll.</param>
        ''' <param name="baseTableName">Name der Hauptdatensätze, nach denen gesucht werden soll</param>
        ''' <returns>Initialisierte ITable</returns>
        Public Overrides Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As ITable
            Dim sourceTable = Me.Table(sourceTab)
            Dim baseTable = Me.Table(baseTableName)
            Dim resultTable = Me.Table(resultTab)

            ' Datensätze der Quelltabelle
            Dim sql As String

            ' When the source is a different table, its rows supply the base table's primary-key
            ' values, so the source must have a column with the base key's name. Integer keys are
            ' inserted as text and string keys are quoted. Keys 4 and 7 give IN (4,7).
            If sourceTab <> baseTableName Then
                Dim dt As DataTable = sourceTable.GetDataTable()

                Dim pkName As String = baseTable.PrimaryKeyColumn
                Dim pkValues As New List(Of String)
                Dim pkType As String = dt.Columns(pkName).DataType.FullName

                If pkType = GetType(Short).FullName OrElse pkType = GetType(Integer).FullName OrElse pkType = GetType(Long).FullName Then
                    pkValues.AddRange(dt.AsEnumerable().Select(Function(dr) dr.GetString(pkName, "", DataRowVersion.Default)))
                ElseIf pkType = GetType(String).FullName Then
                    pkValues.AddRange(dt.AsEnumerable().Select(Function(dr) Me.HandleQuotes(dr.GetString(pkName, "", DataRowVersion.Default))))
                Else
                    ' Any other key type, for example a decimal or GUID key, is refused with a
                    ' warning that names the type.
                    Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0116, Me.TableManager.GetBaseTableName(sourceTab, False), dt.Columns(pkName).DataType.Name))
                End If

                sql = $"SELECT * FROM {baseTable.NameSql} WHERE {baseTable.Column(pkName).NameSql} IN ({pkValues.Join(",")})"
            Else
                ' With the source equal to the base table, the view takes every base row.
                sql = $"SELECT * FROM {baseTable.NameSql}"
            End If

            Dim viewDef = New ViewInfo With {
                .ViewName = resultTable.UserTableName,
                .ViewSchema = resultTable.Schema,
                .ViewSQL = sql
            }

            Me.DbObject.CreateView(viewDef)

            Me.TableManager.Add(resultTab, baseTableName)

            Me.Table(resultTable.UserTableName).MakeMappable(baseTable)

            Return resultTable
        End Function

        Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As ITable
            Return Me.CreateTempTableFromNewRecord(sourceTab, resultTab, {New KeyValuePair(Of String, Object)(valKeyColName, keyValue)})
        End Function

        ''' <summary>
        ''' Erstellt eine temporäre Tabelle für einen neuen Datensatz
        ''' </summary>
        ''' <param name="sourceTab">Bestehende (Haupt-)Tabelle</param>
        ''' <param name="resultTab">Zu erzeugende temporäre Tabelle</param>
        ''' <param name="keyValues">Filterkriterien</param>
        ''' <returns>Initialisierte ITable</returns>
        Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, ParamArray keyValues() As KeyValuePair(Of String, Object)) As ITable
            Dim srcTable As ITable = Me.Table(sourceTab)
            ' (-1, -1) makes GetDataTable return an empty table with the source's schema, so the
            ' new row gets the right columns and types.
            Dim dt As DataTable = srcTable.GetDataTable(-1, -1)
            Dim dr As DataRow = dt.NewRow()

            For Each kvp In keyValues
                ' Each key names a column. An unknown name makes the DataRow indexer throw before
                ' anything is saved.
                dr(kvp.Key) = kvp.Value
            Next

            dt.Rows.Add(dr)

            ' Writes the added row to the database.
            srcTable.SaveDataTable(dt)

            Dim pk As ITable.IColumn = srcTable.Column(srcTable.PrimaryKeyColumn)
            ' The new record is found again by the first key pair only. Among rows with that
            ' value, the one with the highest primary key is taken, which requires keys to grow
            ' with insertion. The value is quoted as text whatever the column's type.
            Dim sql As String =
                               $"SELECT TOP 1 {pk.NameSql} FROM {srcTable.NameSql} a WHERE a.{srcTable.Column(keyValues(0).Key).NameSql} = {Me.HandleQuotes(keyValues(0).Value.ToString())}" &
                               $" ORDER BY {pk.NameSql} DESC"

            Dim keyValue As String = ObjectExtensions.ConvertToString(Me.DbObject.ExecuteScalar(sql), "")

            ' The temporary table holds the rows whose primary key equals the value just found.
            Return Me.CreateTempTable(sourceTab, resultTab, pk.Name, keyValue, True)
        End Function

#End Region  'Tabellen

#Region "Selection"

        Public Overrides Function CreateSelectionFromTable(tblName As String, baseTable As String) As Boolean
            ' An empty base table name is resolved through the TableManager. The selection then
            ' points at tblName itself without copying data, and True is returned in every case.
            If baseTable.IsEmpty() Then
                baseTable = Me.TableManager.GetBaseTableName(tblName, True)
            End If

            Me.Selection.Set(IGis.TableType.SqlExpress, baseTable, tblName)

            Return True
        End Function

        Public Overrides Function CreateSelectionFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean
            ' The table must exist. An empty or Nothing index list returns False and leaves the
            ' current selection as it was.
            If Not Me.Table(tblName).Open Then
                Throw New Exception(String.Format(CynoDor.Resources.Resources.DLG_0120, tblName))
            End If

            If indList.IsNull() OrElse indList.Count = 0 Then
                Return False
            Else
                Dim srcTable As ITable = Me.Table(tblName)
                Dim baseTableName As String = Me.TableManager.GetBaseTableName(tblName, True)
                Dim keyList As String
                Dim sql As String
                Dim selTable As ITable

                ' For string key columns each entry is quoted in place, so the caller's ArrayList
                ' is changed as a side effect.
                If Me.Table(tblName).Column(keyCol).DataTyp = ITable.IColumn.ColDataType.String Then
                    For i As Integer = 0 To indList.Count - 1
                        indList(i) = Me.HandleQuotes(CStr(indList(i)))
                    Next
                End If

                ' Entries 3 and 5 give a.<key> IN (3, 5).
                keyList = indList.ToArray().Join(", ")
                sql = $"SELECT * FROM {srcTable.NameSql} a WHERE a.{srcTable.Column(keyCol).NameSql} IN ({keyList})"

                selTable = Me.Table(TblSelectionDb)
                ' The old selection view is dropped before the new one is created under the same
                ' name. The selection is pointed at this view and gets the new base table.
                selTable.Drop()

                Me.DbObject.CreateView(New ViewInfo With {
                    .ViewName = selTable.UserTableName,
                    .ViewSchema = selTable.Schema,
                    .ViewSQL = sql
                })

                Me.Selection.Set(IGis.TableType.SqlExpress, baseTableName, TblSelectionDb)

                Return True
            End If
        End Function

        ''' <summary>
        ''' Holds the selection state for this layer: the name of the selection object and the base
        ''' table it refers to. Both change only through Set; counts and data are read from the
        ''' named object on each access.
        ''' </summary>
        Private Class SelectionInfo
            Inherits BaseSelectionInfo

            Public Sub New(dataGis As Data)
                Me._name = TblSelectionDb
                Me._DbDataGis = dataGis
                Me._name = TblSelectionDb
            End Sub

            Public Overrides ReadOnly Property BaseTableName() As String
                Get
                    Return _selectionBaseTable
                End Get
            End Property

            Public Overrides ReadOnly Property BaseTableType() As TableType
                Get
                    Return IGis.TableType.SqlExpress
                End Get
            End Property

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

            Public Overrides ReadOnly Property RowCount() As Integer
                Get
                    ' Counts rows with a new query on every call. A result that does not convert
                    ' to an integer gives -1.
                    Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM {DbDataGis.Table(Name).NameSql}"), -1)
                End Get
            End Property

            Public Overrides ReadOnly Property Data() As DataTable
                Get
                    Return DbDataGis.Table(Name).GetDataTable()
                End Get
            End Property

            ''' <summary>
            ''' 1. Spalte = Koordinaten; Bei Aufruf mit * -> die 1. Spalte = Koordinaten
            ''' </summary>
            Public Overrides ReadOnly Property Data(colList As List(Of String)) As DataTable
                Get
                    Return DbDataGis.Table(Name).GetDataTable(colList)
                End Get
            End Property

            Private Shadows ReadOnly Property DbDataGis As Data
                Get
                    Return Me._DbDataGis
                End Get
            End Property

            Public Overrides Sub [Set](tableType As TableType, baseTblName As String)
                ' Changes only the base table and keeps the current selection name.
                Me._selectionBaseTable = baseTblName
            End Sub

            Public Overrides Sub [Set](tableType As TableType, baseTblName As String, selName As String)
                ' Also points the selection at another object name.
                Me._selectionBaseTable = baseTblName
                Me._name = selName
            End Sub

            Public Overrides Sub Close()
                ' Closing a TableInfo drops the object only when it exists and carries this
                ' session's suffix.
                DbDataGis.Table(Name).Close()
            End Sub

        End Class   'SelectionInfo

        ''' <summary>
        ''' Wraps a table or view by its logical name. The real name, schema, key columns, spatial
        ''' flags and column wrappers are fetched lazily and cached in this instance, so later
        ''' database changes show only in new instances.
        ''' </summary>
        Private Class TableInfo
            Inherits BaseTableInfo

            Private _colsInfo As ColumnsInfo

            Private _rowsInfo As RowsInfo

            Protected Class ColumnsInfo
                Inherits BaseColumnsInfo

                Private ReadOnly _table As TableInfo

                Public Sub New(table As TableInfo)
                    Me._table = table
                End Sub

                Public Overrides ReadOnly Property Count() As Integer
                    Get
                        ' Counts the rows of the cached schema table, one per column. Columns
                        ' added after it was first loaded are not counted.
                        Return Me._table.SchemaTable.Rows.Count
                    End Get
                End Property

                Public Overrides Sub Add(colName As String, dataType As ITable.IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
                    Throw New NotImplementedException("ColumnInfo Add")
                End Sub

                Public Overrides Function GetList() As List(Of String)
                    Dim result As New List(Of String)

                    ' Hidden column names, compared in lower case, and geometry columns are left
                    ' out. Each pass replaces the table's single cached ColumnInfo, and each
                    ' DataTyp check runs a database query.
                    For i = 0 To Me.Count - 1
                        Dim col As IGisData.ITable.IColumn = Me._table.Column(i)

                        If Not BaseDataGis.HiddenColumns.Contains(col.Name.ToLower) AndAlso col.DataTyp <> IGisData.ITable.IColumn.ColDataType.Geometry Then
                            result.Add(col.Name)
                        End If
                    Next

                    Return result
                End Function

            End Class   'ColumnsInfo


            Protected Class RowsInfo
                Inherits BaseRowsInfo

                Private ReadOnly _Table As ITable
                Private ReadOnly _DbDataGis As Data

                Public Sub New(table As TableInfo, dataGis As Data)
                    Me._Table = table
                    Me._DbDataGis = dataGis
                End Sub

                Public Overrides ReadOnly Property Count() As Integer
                    Get
                        ' Counts with a new query each time. A result that does not convert gives
                        ' -1.
                        Return ObjectExtensions.ConvertToInt(Me.DbDataGis.DbObject.ExecuteScalar($"SELECT COUNT(*) FROM {Me.Table.NameSql}"), -1)
                    End Get
                End Property

                Public Overrides ReadOnly Property Table() As ITable
                    Get
                        Return Me._Table
                    End Get
                End Property

                Private ReadOnly Property DbDataGis() As Data
                    Get
                        Return Me._DbDataGis
                    End Get
                End Property

                Public Overrides Sub Add(selectNewRecord As Boolean)
                    Throw New NotImplementedException("Add")
                End Sub
            End Class   'RowsInfo

            Private Class ColumnInfo
                Inherits BaseColumnInfo

                Public Sub New(table As TableInfo, dataGis As Data)
                    MyBase.New(table, dataGis)
                End Sub

                ''' <summary>
                ''' A wrapper built by name keeps that name and has index -1.
                ''' </summary>
                Public Sub New(table As TableInfo, name As String, dataGis As Data)
                    MyBase.New(table, dataGis)
                    Me._name = name
                    Me._Index = -1
                End Sub

                ''' <summary>
                ''' A wrapper built by position leaves the name unset. Name reads it from the schema
                ''' table on first use.
                ''' </summary>
                Public Sub New(table As TableInfo, index As Integer, dataGis As Data)
                    MyBase.New(table, dataGis)
                    Me._Index = index
                End Sub

                Public Overrides Function ExecuteScalarAggregateDouble(funktion As CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction) As Double
                    ' The aggregate passes through its text and is parsed with the current
                    ' culture, the same culture ToString used. The Integer, Long and String
                    ' variants follow the same path.
                    Return Double.Parse(ExecuteScalarAggregateObject(funktion).ToString())
                End Function

                Public Overrides Function ExecuteScalarAggregateInteger(funktion As CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction) As Integer
                    Return Integer.Parse(ExecuteScalarAggregateObject(funktion).ToString())
                End Function

                Public Overrides Function ExecuteScalarAggregateLong(funktion As CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction) As Long
                    Return Long.Parse(ExecuteScalarAggregateObject(funktion).ToString())
                End Function

                Public Overrides Function ExecuteScalarAggregateString(funktion As CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction) As String
                    Return ExecuteScalarAggregateObject(funktion).ToString()
                End Function

                Private Function ExecuteScalarAggregateObject(funktion As CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction) As Object
                    ' The AggregateFunction member's name is used directly as the SQL function
                    ' name. It is applied to this column over the whole table.
                    Return DbDataGis.DbObject.ExecuteScalar($"SELECT {funktion.ToString()}({Me.NameSql}) FROM {Me.Table.NameSql}")
                End Function

                Private ReadOnly Property TmpPrepareTableName As String
                    Get
                        ' The prepare view is named per session. Wrapping the name in Table
                        ' appends the session suffix again unless it is registered as a base
                        ' table.
                        Return $"tmpGetFunctionValue_{DbDataGis.SessionId}"
                    End Get
                End Property

                Private Function CreateTmpPrepareTable() As ITable
                    Return CreateTmpPrepareTable(Me.Table.UserTableName)
                End Function

                Private Function CreateTmpPrepareTable(tblName As String) As ITable
                    Dim tmp = Me.DbDataGis.Table(Me.TmpPrepareTableName)
                    Dim source = Me.DbDataGis.Table(tblName)
                    Dim sql As String = $"SELECT * FROM {source.NameSql}"

                    Dim viewDef = New ViewInfo With {
                        .ViewName = tmp.UserTableName,
                        .ViewSchema = tmp.Schema,
                        .ViewSQL = sql
                    }

                    ' The view only mirrors tblName, so an UPDATE issued through it changes the
                    ' rows of that table.
                    Me.DbDataGis.DbObject.CreateView(viewDef)

                    Return tmp
                End Function

                Public Overrides Function PrepareFunctionValue(fkt As String) As String
                    Dim prepareTable As ITable = Me.CreateTmpPrepareTable()

                    ' Sets this column to fkt for every row of the mirrored table, with errors
                    ' rethrown. The view's logical name is returned, not the table's.
                    Me.DbDataGis.Execute($"UPDATE {prepareTable.NameSql} SET {Me.NameSql} = {fkt}", True)
                    Return prepareTable.Name
                End Function

                Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As LinkInfo) As String
                    Return Me.PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
                End Function

                Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As LinkInfo, [dynamic] As Boolean) As String
                    ' The mirror view is built on the real name of fromTableName, resolved through
                    ' GetTableName.
                    Dim prepareTable As ITable = Me.CreateTmpPrepareTable(Me.GetTableName(fromTableName))

                    ' Every row of this column's table gets the value of a scalar subquery. SQL
                    ' Server raises an error if the subquery returns more than one row, and an
                    ' empty result sets the column to NULL.
                    Me.DbDataGis.Execute($"UPDATE {Me.Table.NameSql} SET {Me.NameSql} = (SELECT {fkt} FROM {prepareTable.NameSql})", True)
                    ' Close drops the prepare view again, because its real name carries the
                    ' session suffix.
                    prepareTable.Close()

                    Return Me.Table.Name
                End Function

                Public Overrides Sub UpdateWithFunction(fkt As String)
                    ' aktuelle Basistabelle herausfinden
                    Dim baseinfo As ITable = Me.DbDataGis.TableManager.GetBaseTable(Me.Table.Name, True)

                    ' Primärschlüssel herausfinden
                    Dim pk As ITable.IColumn = Me.Table.Column(DbTableInfo.PrimaryKeyName)
                    ' The update runs on the base table and touches only rows whose primary key
                    ' appears in this table or view. PrimaryKeyName throws when the table has no
                    ' key or a composite key.
                    Dim sql As String = $"UPDATE {baseinfo.NameSql} SET {Me.NameSql} = {fkt}" &
                                        $" WHERE {pk.NameSql} IN (SELECT {pk.NameSql} FROM {Me.Table.NameSql})"


                    Me.DbDataGis.Execute(sql, True)
                End Sub

                Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As LinkInfo)
                    ' The name comparison is case-sensitive, so only an exact match counts as
                    ' updating from the same table.
                    If fromTableName = Me.Table.Name Then

                        Me.UpdateWithFunction(fkt)
                    Else
                        Me.UpdateWithFunction(fkt, fromTableName, linkInfos, False)
                    End If
                End Sub

                Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As LinkInfo, [dynamic] As Boolean)
                    Dim fromTable As ITable = Me.DbDataGis.Table(fromTableName)
                    ' Sets every row's column to one scalar value computed over fromTableName, so
                    ' fkt must reduce that table to a single row.
                    Dim sql As String = $"UPDATE {Me.Table.NameSql} SET {Me.NameSql} = (SELECT {fkt} FROM {fromTable.NameSql})"

                    Me.DbDataGis.Execute(sql, True)
                End Sub

                Public Overrides Sub UpdateWithValue(value As String)
                    ' Formats value as a SQL literal for the column type. Empty text on a
                    ' NULL-typed column becomes NULL, strings are quoted and integer text is used
                    ' unchanged. Double and Decimal values are rewritten with the invariant
                    ' culture, so the literal uses a period, as in 2.5; other types pass through
                    ' as given.
                    Select Case Me.DataTyp
                        Case IGisData.ITable.IColumn.ColDataType.NULL
                            If value.IsEmpty() Then
                                value = "NULL"
                            Else
                                value = Me.DbDataGis.DbObject.Hq(value)
                            End If
                        Case IGisData.ITable.IColumn.ColDataType.String
                            value = Me.DbDataGis.DbObject.Hq(value)
                        Case IGisData.ITable.IColumn.ColDataType.Integer, IGisData.ITable.IColumn.ColDataType.Long
                        Case IGisData.ITable.IColumn.ColDataType.Double
                            value = value.ConvertTo(Of Double)().ToString("G", System.Globalization.NumberFormatInfo.InvariantInfo)
                        Case IGisData.ITable.IColumn.ColDataType.Decimal
                            value = value.ConvertTo(Of [Decimal])().ToString("G", System.Globalization.NumberFormatInfo.InvariantInfo)
                    End Select

                    ' There is no WHERE clause, so every row reachable through this table or view
                    ' receives the value.
                    Me.DbDataGis.Execute($"UPDATE {Me.Table.NameSql} SET {Me.NameSql} = {value}", True)
                End Sub

                Public Overrides Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos() As LinkInfo)
                    Throw New NotImplementedException("UpdateWithTableColumn ist für SQL Server noch nicht implementiert")
                End Sub

                Public Overrides Function GetAutoValue() As String
                    Try
                        ' The next value is the maximum plus one, for example 41 gives "42". If
                        ' the result does not convert, as on an empty table, the fallback 0
                        ' yields "1". An exception leads to "1" for numeric columns and "" for
                        ' all others.
                        Return (Me.DbDataGis.ExecuteScalar(Me.GetAggregateSql(DbExpression.Maximum), True).ConvertToInt(0) + 1).ToString()
                    Catch
                        Select Case Me.DataTyp
                            Case ITable.IColumn.ColDataType.Integer, ITable.IColumn.ColDataType.Long, ITable.IColumn.ColDataType.Double
                                Return "1"
                            Case Else
                                Return ""
                        End Select
                    End Try
                End Function

                Public Overrides Function GetValueList() As ArrayList

                    ' Reads the column's distinct non-null values and sorts them in memory with
                    ' ArrayList.Sort. An empty result returns Nothing instead of an empty list.
                    Dim dt As DataTable = Me.DbDataGis.DbObject.GetDataTable(Me.Table.UserTableName, $"SELECT DISTINCT {Me.NameSql} FROM {Me.Table.NameSql} WHERE NOT {Me.NameSql} IS NULL", True)
                    Dim ctr As Integer = dt.Rows.Count
                    Dim tvalues As ArrayList

                    If ctr > 0 Then
                        tvalues = New ArrayList(ctr - 1)
                        For Each dr As DataRow In dt.AsEnumerable()
                            tvalues.Add(dr.Item(0))
                        Next
                        tvalues.Sort()
                    Else
                        tvalues = Nothing
                    End If

                    Return tvalues
                End Function

                Public Overrides Function GetMaxValue() As String
                    Return Me.DbDataGis.ExecuteScalar(Me.GetAggregateSql(DbExpression.Maximum), True)
                End Function

                Public Overrides Function GetMinValue() As String
                    Return Me.DbDataGis.ExecuteScalar(Me.GetAggregateSql(DbExpression.Minimum), True)
                End Function

                ''' <summary>Liefert ein SQL-Statement für den maximalen oder minimalen Wert dieser Spalte</summary>
                ''' <returns>SQL-Statement zum Laden des min./max. Wertes</returns>
                Private Function GetAggregateSql(aggregateFunction As DbExpression) As String
                    ' GetExpression wraps the column text from GetColumnQueryForMinMax in the
                    ' Maximum or Minimum expression. The aggregate is taken over the whole table.
                    Return $"SELECT {Me.Table.GetExpression(aggregateFunction, GetColumnQueryForMinMax())} FROM {Me.Table.NameSql}"
                End Function

                ''' <summary>
                ''' For string columns only the leading digits are compared, as numbers. For
                ''' '0042ab', PATINDEX on '0042ab ' returns 5, LEFT keeps '0042' and CONVERT gives
                ''' 42. The appended space guarantees a non-digit, so '123' gives 123; text starting
                ''' with a non-digit becomes an empty string, which SQL Server converts to 0.
                ''' </summary>
                Private Function GetColumnQueryForMinMax() As String
                    If DataTyp = ITable.IColumn.ColDataType.String Then
                        'muss zu Integer Datentypen gecastet werden, ansonsten größter/kleinster Wert ermst. falsch, wenn Ziffer mit 0 beginnt
                        Return ($"CONVERT(INT, LEFT({NameSql},PATINDEX('%[^0-9]%',{NameSql}+' ')-1))")
                    Else
                        Return (NameSql)
                    End If
                End Function

                Public Overrides ReadOnly Property Caption() As String
                    Get
                        Throw New NotImplementedException("ColumnInfo Caption")
                    End Get
                End Property

                ''' <summary>
                ''' Liefert den Datentyp der geprüften Spalte
                ''' </summary>
                Public Overrides ReadOnly Property DataTyp() As ITable.IColumn.ColDataType
                    Get
                        ' The type is read from the database on every access and mapped by
                        ' GetColDataTypeMapping, so a loop over DataTyp sends one query per call.
                        Dim colDataType As String = Me.DbDataGis.DbObject.GetColumnDataType(Me.Table.UserTableName, Me.Name, Table.Schema)
                        Return GetColDataTypeMapping(colDataType)
                    End Get
                End Property

                Public Overrides ReadOnly Property DecPlaces() As Integer
                    Get
                        Dim places As Integer = 0

                        ' Only Decimal columns report places: the scale is read from
                        ' INFORMATION_SCHEMA for the base table, so a view reports its source
                        ' column's scale. Other types give 0, and an unconvertible result gives
                        ' -1.
                        If DataTyp = ITable.IColumn.ColDataType.Decimal Then
                            Dim baseTbl As ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
                            Dim sql As String = $"SELECT NUMERIC_SCALE FROM INFORMATION_SCHEMA.COLUMNS" +
                                                $" WHERE TABLE_NAME = {DbDataGis.HandleQuotes(baseTbl.UserTableName)}" +
                                                $" AND TABLE_SCHEMA = {DbDataGis.HandleQuotes(baseTbl.Schema)}" +
                                                $" AND Column_Name = {DbDataGis.HandleQuotes(Name)}"
                            places = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sql), -1)
                        End If

                        Return places
                    End Get
                End Property

                Private Function GetTableName(tblName As String) As String
                    Dim tbllInfo = New TableInfo(tblName, Me.DbDataGis)
                    Return If(tbllInfo.IsNotNull, tbllInfo.UserTableName, "")
                End Function

                Private ReadOnly Property DbDataGis() As Data
                    Get
                        Return CType(MyBase.BaseDataGis, Data)
                    End Get
                End Property

                Private ReadOnly Property DbTableInfo() As TableInfo
                    Get
                        Return CType(MyBase.BaseTableInfo, TableInfo)
                    End Get
                End Property


                ''' <summary>
                ''' Flag, ob Spalte bereits vorhanden ist
                ''' </summary>
                Public Overrides ReadOnly Property Exists() As Boolean
                    Get
                        Dim tblInfo As ITableInfo = DbDataGis.DbObject.GetTableInfo(Table.UserTableName, Table.Schema)
                        ' Matches the name case-insensitively among the columns the SqlDatabase
                        ' reports for the table's real name and schema.
                        Return tblInfo.ColumnInfos.Any(Function(colInfo) colInfo.ColumnName.IsEqual(Name, True))
                    End Get
                End Property

                Public Overrides ReadOnly Property Index() As Integer
                    Get
                        Return Me._Index
                    End Get
                End Property

                Public Overrides ReadOnly Property IsIndexed() As Boolean
                    Get
                        Throw New NotImplementedException("ColumnInfo Index")
                    End Get
                End Property

                Public Overrides ReadOnly Property Name() As String
                    Get
                        If Me._name.IsNull Then
                            ' A wrapper built by position takes its name from the ColumnName field
                            ' of the schema row at Index, then caches it.
                            Me._name = GetTrimmedRecValueS(DbTableInfo.SchemaTable.Rows(Me.Index), "ColumnName")
                        End If

                        Return Me._name
                    End Get
                End Property

                Public Overrides ReadOnly Property NameSql() As String
                    Get
                        Return DbDataGis.HandleColumnName(Name)
                    End Get
                End Property

                Public Overrides ReadOnly Property FullNameSql() As String
                    Get
                        Return $"{Me.Table.NameSql}.{Me.NameSql}"
                    End Get
                End Property

                Public Overrides ReadOnly Property Width() As Integer
                    Get
                        Dim numberOrLength As String
                        Dim selectionTable As ITable

                        ' Strings report their maximum length and all other types their numeric
                        ' precision. Both values come from INFORMATION_SCHEMA for the base table,
                        ' and -1 marks a missing or unconvertible value.
                        Select Case DataTyp
                            Case ITable.IColumn.ColDataType.String
                                numberOrLength = "CHARACTER_MAXIMUM_LENGTH"
                            Case Else
                                numberOrLength = "NUMERIC_PRECISION"
                        End Select


                        selectionTable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)


                        Dim sql As String = $"SELECT {numberOrLength} from INFORMATION_SCHEMA.COLUMNS" +
                                            $" WHERE TABLE_NAME = {DbDataGis.HandleQuotes(selectionTable.UserTableName)}" +
                                            $" AND TABLE_SCHEMA = {DbDataGis.HandleQuotes(selectionTable.Schema)}" +
                                            $" AND Column_Name = {DbDataGis.HandleQuotes(Name)}"
                        Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sql), -1)

                    End Get
                End Property

            End Class  'ColumnInfo


            Public Sub New(name As String, dataGis As Data)
                MyBase.New(dataGis)
                ' The logical name passes through CheckName together with the session id before it
                ' is stored.
                Me._Name = CheckName(name, DbDataGis.SessionId)
            End Sub

            Public Sub New(name As String, schema As String, dataGis As Data)
                Me.New(name, dataGis)
                Me._schema = schema
            End Sub

            Public Overrides ReadOnly Property Columns() As ITable.IColumns
                Get
                    If Me._colsInfo.IsNull() Then
                        Me._colsInfo = New ColumnsInfo(Me)
                    End If

                    Return Me._colsInfo
                End Get
            End Property

            Public Overrides ReadOnly Property CoordSysString As String
                Get
                    ' The catalog match ignores case for both table name and owner. The stored
                    ' text gets the prefix "CoordSys ", so a missing entry still returns that
                    ' prefix.
                    Dim sql As String = $"SELECT [COORDINATESYSTEM] FROM [MAPINFO].[MAPINFO_MAPCATALOG] Where UPPER([TABLENAME]) = UPPER({Me.HandleQuotes(Me.UserTableName)}) AND UPPER([OWNERNAME]) = UPPER({Me.HandleQuotes(Me.Schema)})"
                    Return $"CoordSys {ObjectExtensions.ConvertToString(Me.DbDataGis.DbObject.ExecuteScalar(sql), "")}"
                End Get
            End Property

            Public Overrides ReadOnly Property Mappable As Boolean
                Get
                    If Not Me._mappable.HasValue Then
                        ' When the catalog table does not exist the batch returns no value, which
                        ' converts to -1 and so to False. The answer is cached until MakeMappable
                        ' or RemoveMappable resets it.
                        Dim sql As String = $"IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG')(SELECT COUNT(*) FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE UPPER([TABLENAME]) = UPPER({Me.HandleQuotes(Me.UserTableName)}) AND UPPER([OWNERNAME]) = UPPER({Me.HandleQuotes(Me.Schema)}))"
                        Me._mappable = ObjectExtensions.ConvertToInt(Me.DbDataGis.DbObject.ExecuteScalar(sql), -1) > 0
                    End If

                    Return Me._mappable.GetValueOrDefault()
                End Get
            End Property

            Public ReadOnly Property MappableColumn As String
                Get
                    If Me._mappableColumn.IsEmpty() Then
                        ' This lookup matches the table name exactly and does not filter by owner.
                        ' An empty answer is not kept, so it is queried again on the next access.
                        Dim sql As String = $"IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG')(SELECT [SPATIALCOLUMN] FROM [MapInfo].[MAPINFO_MAPCATALOG] WHERE [TABLENAME] = {Me.HandleQuotes(Me.UserTableName)})"
                        Me._mappableColumn = ObjectExtensions.ConvertToString(Me.DbDataGis.DbObject.ExecuteScalar(sql), "")
                    End If

                    Return Me._mappableColumn
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String
                Get
                    Return Me._Name
                End Get
            End Property

            Public Overrides ReadOnly Property UserTableName As String
                Get
                    ' Base tables keep their logical name; everything else gets the session
                    ' suffix, so Search with session 1234 becomes Search_1234. The first answer is
                    ' cached and reflects the TableManager registration at that moment.
                    If Me._userTableName.IsEmpty() Then
                        If Me.DbDataGis.TableManager.IsBaseTable(Me.Name) Then
                            Me._userTableName = Me.Name
                        Else
                            Me._userTableName = $"{Me.Name}_{Me.DbDataGis.SessionId}"
                        End If
                    End If

                    Return Me._userTableName
                End Get
            End Property

            ''' <summary>
            ''' Liefert eine Column-Property
            ''' </summary>
            ''' <param name="colName">Name der Spalte</param>
            ''' <returns>Column-Property</returns>
            Public Overrides Function Column(colName As String) As ITable.IColumn
                ' Only one ColumnInfo is cached per table. Asking for another name, compared
                ' case-sensitively, replaces it; wrappers handed out earlier stay usable.
                If (Me._colInfo Is Nothing) OrElse (Me._colInfo.Name <> colName) Then
                    Me._colInfo = New ColumnInfo(Me, colName, Me.DbDataGis)
                End If

                Return Me._colInfo
            End Function

            ''' <summary>
            ''' Liefert eine Column-Property
            ''' </summary>
            ''' <param name="index">Index der Spalte</param>
            ''' <returns>Column-Property</returns>
            Public Overrides Function Column(index As Integer) As ITable.IColumn
                If (Me._colInfo Is Nothing) OrElse (Me._colInfo.Index <> index) Then
                    Me._colInfo = New ColumnInfo(Me, index, Me.DbDataGis)
                End If

                Return Me._colInfo
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            ''' <returns>Gefüllter DataTable mit allen Spalten</returns>
            Public Overrides Function GetDataTable() As DataTable
                ' -2 for both row bounds means all rows. The overloads differ only in column list,
                ' filter and whether the key column is added.
                Return GetDataTable(-2, -2, Nothing, "", True)
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            ''' <returns>Gefüllter DataTable mit den ausgewählten Spalten</returns>
            Public Overrides Function GetDataTable(colList As List(Of String)) As DataTable
                Return GetDataTable(-2, -2, colList, "", True)
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            ''' <returns>Gefüllter DataTable mit den ausgewählten Spalten</returns>
            Public Overrides Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
                ' This overload passes addKeyCol False, so the primary key appears only when it is
                ' listed.
                Return GetDataTable(-2, -2, colList, sqlWhere, False)
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
                Return GetDataTable(startRowId, endRowId, Nothing, "", True)
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            ''' <returns>Gefüllter DataTable mit allen Spalten</returns>
            Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
                Return GetDataTable(startRowId, endRowId, colList, "", True)
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            ''' <returns>Gefüllter DataTable mit den ausgewählten Spalten</returns>
            Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable
                Return GetDataTable(startRowId, endRowId, colList, sqlWhere, True)
            End Function

            ''' <summary>
            ''' Liefert eine DataTable für die aktuelle Tabelle.
            ''' </summary>
            ''' <returns>Gefüllter DataTable mit den ausgewählten Spalten</returns>
            Public Overloads Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String, ByRef addKeyCol As Boolean) As DataTable

                Dim iAnz As Integer
                Dim oCols As New List(Of String)
                Dim bPrimaryKeyInColList As Boolean

                If colList.IsNotEmpty() Then
                    Dim sponPrimaryKey As String = PrimaryKeyColumn

                    For colIdx As Integer = 0 To colList.Count - 1
                        ' Entries containing a double quote are skipped, and if none remain the
                        ' method returns Nothing. Otherwise the primary key is appended when it is
                        ' missing and addKeyCol is True, so [Name] alone becomes [Name],[<pk>].
                        If Not colList(colIdx).Contains("""") Then
                            oCols.Add(Me.HandleColumnName(colList(colIdx)))

                            If colList(colIdx).IsEqual(sponPrimaryKey, True) Then
                                bPrimaryKeyInColList = True
                            End If
                        End If
                    Next

                    If oCols.Count = 0 Then
                        Return Nothing
                    Else
                        If Not bPrimaryKeyInColList Then
                            If addKeyCol AndAlso sponPrimaryKey.IsNotEmpty() Then
                                oCols.Add(Me.HandleColumnName(sponPrimaryKey))
                            End If
                        End If
                    End If
                Else
                    ' Without a column list every column is selected with *.
                    oCols.Add("*")
                End If

                Dim sCols As String = oCols.Join(",")


                Dim oSQL As String = ""

                ' startRowId -1 loads one row only to obtain the schema, and that row is cleared
                ' below. 0 means the first endRowId rows and -2 means all rows. Any other start
                ' raises NotSupportedException because no offset is built.
                If startRowId = -1 Then
                    ' nur schema -> leerer Table
                    oSQL = "TOP 1"
                ElseIf startRowId = 0 Then
                    ' nur limit
                    oSQL = $"TOP {endRowId}"
                ElseIf startRowId <> -2 Then
                    ' kein "alle" -> nicht unterstützt
                    Throw New NotSupportedException("GetDataTable mit Startrowid = " + startRowId.ToString())
                End If

                If sqlWhere.IsNotEmpty(True) Then
                    sqlWhere = $" WHERE {sqlWhere} "
                End If

                Dim sSQL As String = $"SELECT {oSQL} {sCols} FROM {Me.NameSql}{sqlWhere}"

                Dim schemaMissMatch As Boolean

                Dim oTable As DataTable

                Try
                    ' If loading fails with an inner ArgumentException, the query is repeated with
                    ' the flag False. The table is then marked so that editing is blocked below.
                    oTable = Me.DbDataGis.DbObject.GetDataTable(Me.Name, sSQL, True)
                Catch ex As Exception
                    If ex.InnerException?.GetType() Is GetType(ArgumentException) Then
                        oTable = Me.DbDataGis.DbObject.GetDataTable(Me.Name, sSQL, False)
                        schemaMissMatch = True 'Verhinderung Bearbeitung oder neuanlegen von DataRows
                    Else
                        Throw
                    End If
                End Try

                ' Auto-Increment-Flag der Auto-ID-Spalte setzen
                Me.SetAutoincrement(oTable)

                If startRowId = -1 Then
                    ' Schema only DataTable => alle datensätze löschen
                    oTable.Rows.Clear()
                    oTable.AcceptChanges()
                End If

                ' RowID-hinzufügen
                Dim rowIdColumn As New DataColumn() With {
                        .ColumnName = DataGis.RowId,
                        .DataType = GetType(Integer),
                        .Caption = DataGis.RowId,
                        .AllowDBNull = False
                    }
                ' A row-id column is appended and filled with 1 to n in the current row order. For
                ' 3 rows the values are 1, 2, 3 and the seed becomes 4, so later rows continue the
                ' sequence. The loop writes through KeyColName, which must name the column just
                ' added.
                oTable.Columns.Add(rowIdColumn)
                For i As Integer = 1 To oTable.Rows.Count
                    oTable.Rows(i - 1)(Me.DbDataGis.KeyColName) = i
                Next

                iAnz = oTable.Rows.Count

                With oTable.Columns(Me.DbDataGis.KeyColName)
                    .DefaultValue = Nothing
                    .AutoIncrement = True
                    .AutoIncrementSeed = iAnz + 1
                    .AutoIncrementStep = 1
                    .ReadOnly = True
                End With

                ' Accepting the changes makes the filled row ids part of the original state, so a
                ' later save does not treat them as edits.
                oTable.AcceptChanges()

                ' Read-only tables, and tables loaded through the fallback, are locked against
                ' adding, editing and deleting through their DefaultView.
                If Me.ReadOnly OrElse schemaMissMatch Then
                    oTable.DefaultView.AllowNew = False
                    oTable.DefaultView.AllowEdit = False
                    oTable.DefaultView.AllowDelete = False
                End If

                Return oTable

            End Function

            Private Sub SetAutoincrement(ByVal dt As DataTable)
                Try
                    Dim baseTbl As ITable = Me.DbDataGis.TableManager.GetBaseTable(Me.Name, True)
                    ' Looks for a primary-key column of the base table that has an identity value
                    ' (IDENT_CURRENT not null) and flags the matching DataTable column as
                    ' auto-increment. The lookup uses the base table's logical Name, and any
                    ' failure is ignored.
                    Dim pkName As String = ObjectExtensions.ConvertToString(Me.DbDataGis.DbObject.ExecuteScalar($"SELECT column_name FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE OBJECTPROPERTY(OBJECT_ID(constraint_name), 'IsPrimaryKey') = 1 AND IDENT_CURRENT(Table_Name) is not null AND Table_Name={Me.HandleQuotes(baseTbl.Name)} AND TABLE_SCHEMA={Me.HandleQuotes(baseTbl.Schema)}"), "")

                    If pkName.IsNotEmpty() Then
                        If dt.Columns.Contains(pkName.ToString()) Then
                            dt.Columns(pkName.ToString()).AutoIncrement = True
                        End If
                    End If
                Catch
                    ' keine Aktion, da nur wenige ITables auf SQL-Server-Tabellen liegen
                    ' und nur diese Auto-Increment unterstützen.
                End Try
            End Sub

            ''' <summary>
            ''' Updatet den Datentabelleninhalt in der Datenbank
            ''' </summary>
            ''' <param name="dt">Neuer Datentabelleninhalt</param>
            Public Overrides Sub SaveDataTable(dt As DataTable)
                Dim tableName As String = dt.TableName
                ' UpdateDataTable works from the DataTable's name, so the name is set to the real
                ' table name for the call. The original name is restored afterwards, even when the
                ' update fails.
                dt.TableName = Me.UserTableName
                Try
                    Me.DbDataGis.DbObject.UpdateDataTable(dt, Schema)
                Finally
                    dt.TableName = tableName
                End Try
            End Sub

            Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
                Return Me.DbDataGis.Execute(command, showErrMsg)
            End Function

            Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
                Dim result As String = Me.DbDataGis.ExecuteScalar(command, showErrMsg)

                Return result
            End Function

            Public Overrides Sub Close()
                ' Only objects that exist and carry this session's suffix are dropped; base tables
                ' are left untouched.
                If Me.DbDataGis.DbObject.TableExists(Me.UserTableName, Me.Schema) Then
                    If Me.Temporary Then
                        Me.Drop()
                    End If
                End If
            End Sub

            Public Overrides Sub Drop()
                ' The object type reported by the database selects DROP TABLE or DROP VIEW, and
                ' both paths also delete the catalog entry. Any other reported type leaves the
                ' object as it is.
                Select Case Me.DbDataGis.DbObject.GetTableType(Me.UserTableName, Me.Schema)
                    Case DbTableType.Table
                        Me.DropTable()
                    Case DbTableType.View
                        Me.DropView()
                End Select
            End Sub

            Private Sub DropTable()
                Me.DbDataGis.DbObject.DropTable(Me.UserTableName, Me.Schema)
                Me.RemoveMappable()
            End Sub

            Private Sub DropView()
                Me.DbDataGis.DbObject.DropView(New ViewInfo With {.ViewName = UserTableName, .ViewSchema = Schema})
                Me.RemoveMappable()
            End Sub

            Public Overrides Sub Export2Mdb(fileName As String, tblName As String)
                Dim oMDB = New AccDatabase(New AccSettings(fileName))

                ' Accessdatei erzeugen, falls nicht vorhanden
                If Not File.Exists(fileName) Then
                    ' A missing target file is created by extracting an embedded database
                    ' resource.
                    Resource.ExtractResource("Access2000.mdb", fileName)
                End If

                Dim sqlTblName = Me.UserTableName

                ' Tabelleninformationen auslesen und Tabelle in Access neu anlegen
                Dim tblInfo = Me.DbDataGis.DbObject.GetTableInfo(sqlTblName, Me.Schema)
                ' The column layout is read from the SQL Server object and renamed to the target
                ' name. Hidden names and hidden data types are removed before the Access table is
                ' created.
                tblInfo.TableName = tblName

                Dim hiddenColInfos = (From c In tblInfo.ColumnInfos Where BaseDataGis.HiddenColumns.Contains(c.ColumnName.ToLower) OrElse BaseDataGis.HiddenColumnsDataype.Contains(c.DataTypeFullName.ToLower())).ToList()
                If hiddenColInfos.IsNotNull Then
                    For Each c In hiddenColInfos
                        tblInfo.ColumnInfos.Remove(c)
                    Next
                End If

                ' Decimal columns are declared as Double with size and scale 0 in the Access
                ' table.
                Dim decimalColInfos = (From c In tblInfo.ColumnInfos Where c.DataTypeFullName = GetType([Decimal]).FullName).ToList()
                If decimalColInfos.IsNotNull Then
                    For Each c In decimalColInfos
                        c.DataTypeFullName = GetType(Double).FullName
                        c.ColumnSize = 0
                        c.ColumnDecimalPlaces = 0
                    Next
                End If

                oMDB.CreateTable(tblInfo)

                Dim temp_tab As DataTable = oMDB.GetDataTable(tblName)
                ' Source rows are read with the remaining column names. GetDataTable appends the
                ' primary key if it is missing, plus the row-id column, and RemoveHiddenColumns
                ' then strips hidden columns again.
                Dim NEW_tab As DataTable = Me.GetDataTable(tblInfo.ColumnInfos.Select(Function(c) c.ColumnName).ToList())

                NEW_tab = BaseDataGis.RemoveHiddenColumns(NEW_tab)

                ' MapInfo-Index hinzufügen
                Dim oCol As New DataColumn With {
                        .ColumnName = "MAPINFO_ID",
                        .AutoIncrement = True,
                        .AllowDBNull = False
                    }

                NEW_tab.Columns.Add(oCol)
                ' MAPINFO_ID is moved to the first position, so the positional copy below treats
                ' it as column 0.
                oCol.SetOrdinal(0)
                For Rowindex As Integer = 0 To NEW_tab.Rows.Count - 1
                    NEW_tab.Rows(Rowindex)(0) = Rowindex + 1 'MapInfo-Index beginnt normalerweise bei 1 statt 0
                Next

                NEW_tab.AcceptChanges()

                ' Werte in Zieltabelle kopieren
                For Each sourceRow As DataRow In NEW_tab.Rows
                    Dim targetRow As DataRow = temp_tab.NewRow 'Neue Zieltabellenzeile erzeugen

                    ' Spaltenwerte in Zieltabellenzeile kopieren
                    For ColIndex As Integer = 0 To temp_tab.Columns.Count - 1
                        ' Values move by position: target column i receives source column i, and
                        ' source columns beyond the target's count are not copied. Decimal targets
                        ' get the value converted to Double, and DBNull leaves the target field
                        ' unset.
                        Select Case temp_tab.Columns(ColIndex).DataType.FullName
                            Case GetType(Decimal).FullName
                                If Not sourceRow(ColIndex).Equals(DBNull.Value) Then
                                    targetRow(ColIndex) = ObjectExtensions.ConvertToDouble(sourceRow(ColIndex), 0.0)
                                End If
                            Case Else
                                targetRow(ColIndex) = sourceRow(ColIndex)
                        End Select
                    Next

                    temp_tab.Rows.Add(targetRow)
                Next

                ' All new rows are written to the Access file in one update.
                oMDB.UpdateDataTable(temp_tab)

            End Sub

            ''' <summary>
            ''' Gibt den Wert des angegebenen Index und Spaltennamen zurück.
            ''' </summary>
            ''' <param name="colName">Name der Spalte</param>
            ''' <param name="index">Index, beginnend bei 0</param>
            Public Overrides Function GetRawValue(ByVal colName As String, ByVal index As Integer) As Object
                Dim sql As String = ""

                ' The row-id column is virtual: its value is the 1-based position, so index 4
                ' returns "5" without any query.
                If colName.IsEqual(Me.DataGis.RowId, True) Then
                    Return (index + 1).ToString()
                Else

                    Dim value As Object

                    Try
                        Dim col = Me.Column(colName)
                        ' Index 0 reads one scalar. A larger index loads the first index+1 rows
                        ' and takes the last of them, so index 2 reads three rows and returns the
                        ' third as text.
                        If index = 0 Then
                            sql = $"SELECT TOP(1) {col.NameSql} FROM {Me.NameSql}"
                            value = Me.DbDataGis.DbObject.ExecuteScalar(sql).ToString()
                            Return value
                        Else
                            sql = $"SELECT TOP({index + 1}) {col.NameSql} FROM {Me.NameSql}"
                            Dim dt = Me.DbDataGis.DbObject.GetDataTable(Me.UserTableName, sql, True)
                            Dim dr As DataRow = dt.Rows(index)

                            value = dr.Item(colName).ToString()
                            Return value
                        End If

                    Catch ex As Exception
                        ' Any failure, including an index past the last row, is logged with the
                        ' SQL text and the method returns Nothing.
                        Globals.Protocol.Write(New Exception($"Fehler im SQL {sql.Highlight()}", ex))
                    End Try

                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Speichert den Inhalt der Tabelle als MapInfo-Access-Datei ab. Falls der Name der Datei nicht angegeben wird, wird der Name der Tabelle verwendet.
            ''' </summary>
            ''' <param name="mdbFile">MapInfo-Accessdatei</param>
            ''' <param name="tabFile">MapInfo-Tabellenname</param>
            Public Overrides Sub SaveAsAccess(mdbFile As String, tabFile As String)
                'Vorhandene Datei löschen
                System.IO.File.Delete(mdbFile)

                ' File.Delete does nothing when the file is missing, so Export2Mdb always starts
                ' from a fresh copy of the embedded database.
                Me.Export2Mdb(mdbFile, tabFile)

            End Sub

            Public Overrides Sub DeleteAllRows()
                If Me.PrimaryKeyColumns.Count > 0 AndAlso Me.PrimaryKeyName.IsNotEmpty Then
                    ' Rows of the base table are deleted when their key appears in this view, so
                    ' deleting through a filtered view removes only the filtered rows.
                    ' PrimaryKeyName throws for a composite key.
                    DbDataGis.DbObject.ExecuteNonQuery($"DELETE FROM {Me.BaseTable.NameSql} WHERE {Me.PrimaryKeyName} IN (SELECT {Me.PrimaryKeyName} FROM {Me.NameSql})")
                Else
                    ' Without a usable key, the DELETE runs directly against this object's name.
                    DbDataGis.DbObject.ExecuteNonQuery($"DELETE FROM {Me.NameSql}")
                End If
            End Sub

            Public Overrides Function MakeMappable(baseTableName As String, baseTableSchema As String) As Boolean
                Dim isMappable As Boolean

                ' An object already listed in the catalog returns True and nothing is changed.
                isMappable = Me.Mappable

                If Not Me.Mappable Then

                    ' Real names longer than 32 characters are refused before any catalog change.
                    If Me.UserTableName.Length > 32 Then
                        ' Bei SQL Server beträgt die Max. Länge eines Tabellennamens 128 in der Praxis aber nicht mehr als 32.
                        Throw New ArgumentOutOfRangeException("baseTableName", $"MakeMappable: Der Tabellenname darf nicht länger als 30 Zeichen sein! {Me.UserTableName}")
                    End If

                    Dim sourceInfo As ITable

                    ' Without a schema, the base table is resolved through the TableManager, and
                    ' its real name and schema replace the arguments.
                    If baseTableSchema.IsEmpty Then
                        sourceInfo = DbDataGis.TableManager.GetBaseTable(baseTableName, True)
                        baseTableName = sourceInfo.UserTableName
                        baseTableSchema = sourceInfo.Schema
                    End If

                    Dim sqlBuilder As New StringBuilder()

                    'Abfrage ob Tabelle vorhanden

                    sqlBuilder.Append("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG') BEGIN ")

                    'Eintrag in temp. Tabelle
                    sqlBuilder.Append($"SELECT * INTO #TempTable FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE UPPER([TABLENAME]) = UPPER({Me.HandleQuotes(baseTableName)}) AND UPPER([OWNERNAME]) = UPPER({Me.HandleQuotes(baseTableSchema)});")

                    'TableName und Schema-Information anpassen
                    sqlBuilder.Append($"UPDATE #TempTable SET TableName = {Me.HandleQuotes(Me.UserTableName)}, OwnerName = {Me.HandleQuotes(Me.Schema)};")

                    'Neue Referenz hinzufügen
                    sqlBuilder.Append("INSERT INTO [MAPINFO].[MAPINFO_MAPCATALOG] SELECT * FROM #TempTable; SELECT @@ROWCOUNT; END")

                    ' The batch runs only when the catalog table exists. It copies the base
                    ' table's catalog rows into a temporary table, renames them to this object's
                    ' name and schema, inserts them and returns the inserted count. A base table
                    ' without a catalog entry inserts 0 rows and gives False.
                    isMappable = ObjectExtensions.ConvertToInt(Me.DbDataGis.DbObject.ExecuteScalar(sqlBuilder.ToString()), -1) > 0

                    ' Both caches are reset so that the next access reads the catalog again.
                    _mappable = Nothing
                    _mappableColumn = ""
                End If

                Return isMappable

            End Function

            Public Overrides Function RemoveMappable() As Boolean
                ' Deletes this object's catalog rows, matching name and owner case-insensitively,
                ' and reports whether any row was removed. A missing catalog table gives False.
                Dim removed As Boolean = ObjectExtensions.ConvertToInt(Me.DbDataGis.DbObject.ExecuteScalar($"IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG') BEGIN DELETE FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE UPPER([TABLENAME]) = UPPER({Me.HandleQuotes(Me.UserTableName)}) AND UPPER([OWNERNAME]) = UPPER({Me.HandleQuotes(Me.Schema)}); SELECT @@ROWCOUNT; END"), -1) > 0

                _mappable = Nothing

                _mappableColumn = ""

                Return removed
            End Function

            Public Overrides Function TableExists(params As ITable.TableParams) As Boolean
                Return Me.DbDataGis.DbObject.TableExists(params.Name, params.DbmsSchema)
            End Function

            ''' <summary>
            ''' Flag, ob Tabelle vorhanden ist
            ''' </summary>
            Public Overrides ReadOnly Property Open() As Boolean
                Get
                    ' Existence is checked against the database on every access, by real name and
                    ' schema.
                    Return Me.DbDataGis.DbObject.TableExists(Me.UserTableName, Me.Schema)
                End Get
            End Property

            ''' <summary>
            ''' DS-Pointer
            ''' </summary>
            Public Overrides ReadOnly Property Rows() As ITable.IRows
                Get
                    If Me._rowsInfo.IsNull() Then
                        Me._rowsInfo = New RowsInfo(Me, Me.DbDataGis)
                    End If

                    Return Me._rowsInfo
                End Get
            End Property

            Public Overrides ReadOnly Property Temporary() As Boolean
                Get
                    If Not Me._temporary.HasValue Then
                        ' A table is temporary when its user name ends with "_" and the session id,
                        ' compared case-insensitively.
                        Me._temporary = Me.UserTableName.EndsWithIC("_" & Me.DbDataGis.SessionId)
                    End If

                    Return Me._temporary.Value
                End Get
            End Property

            Public Overrides ReadOnly Property Schema() As String
                Get
                    If Me._schema.IsEmpty Then
                        ' The schema registered with the TableManager wins; otherwise the database
                        ' default schema is used. The value is cached once it is non-empty.
                        Me._schema = Me.DbDataGis.TableManager.GetTableSchema(Me.Name)
                    End If

                    If Me._schema.IsEmpty Then
                        Me._schema = Me.DbDataGis.DbObject.DefaultSchema()
                    End If

                    Return Me._schema
                End Get
            End Property

            Public ReadOnly Property SchemaTable() As DataTable
                Get
                    If Me._dtSchema.IsNull Then
                        ' Loaded once per instance and reused by ColumnsInfo.Count and by columns
                        ' whose name is read from their position.
                        Me._dtSchema = Me.DbDataGis.DbObject.GetSchemaTable(Me.UserTableName, Me.Schema)
                    End If

                    Return Me._dtSchema
                End Get
            End Property

            Public Overrides ReadOnly Property TableType() As TableType
                Get
                    Return IGis.TableType.SqlExpress
                End Get
            End Property

#Region "Primärschlüssel"


            Private ReadOnly Property PrimaryKeyColumNames As List(Of String)
                Get
                    If _primaryKeyColumNames Is Nothing Then
                        ' Key columns come from the base table, so a view reports its source
                        ' table's primary key. The list is cached.
                        _primaryKeyColumNames = DbDataGis.DbObject.GetPrimaryKeyColumnNames(Me.BaseTable.Name, Me.BaseTable.Schema)
                    End If
                    Return _primaryKeyColumNames
                End Get
            End Property

            Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of ITable.IColumn)
                Get
                    If _primaryKeyColumns Is Nothing Then
                        _primaryKeyColumns = (From pk In PrimaryKeyColumNames Select New ColumnInfo(Me, pk, Me.DbDataGis)).Cast(Of ITable.IColumn).ToList()
                    End If
                    Return _primaryKeyColumns
                End Get
            End Property

            Public Overrides ReadOnly Property PrimaryKeyColumn As String
                Get
                    If _primaryKeyColumn.IsNullOrEmpty Then
                        ' Gives the first key column or an empty string; for a composite key only
                        ' the first part is returned.
                        Dim spaltenname As String = PrimaryKeyColumNames.FirstOrDefault
                        _primaryKeyColumn = If(spaltenname.IsNotNull, spaltenname, "")
                    End If
                    Return _primaryKeyColumn
                End Get
            End Property

            Public ReadOnly Property PrimaryKeyName As String
                Get
                    ' Cached after the first success. No key column raises a warning and several
                    ' raise NotSupportedException, on every access.
                    If _primaryKeyName.IsNull Then
                        If PrimaryKeyColumns.Count = 0 Then
                            Throw New WarningException($"Die Tabelle {Me.Name.Highlight()} hat keinen Primärschlüssel!")
                        ElseIf PrimaryKeyColumns.Count > 1 Then
                            Throw New NotSupportedException("Zusammengesetzte Primärschlüssel werden nicht unterstützt!")
                        Else
                            _primaryKeyName = PrimaryKeyColumns.First.Name
                        End If
                    End If

                    Return _primaryKeyName
                End Get
            End Property

#End Region 'Primärschlüssel

            Private ReadOnly Property DbDataGis As Data
                Get
                    Return CType(DataGis, Data)
                End Get
            End Property

            Private Function HandleColumnName(val As String) As String
                ' Names already starting with [ or containing " AS " are kept as written. Name
                ' becomes [Name], while [Name] and x AS y stay unchanged.
                Return If(val.Trim().StartsWithIC("[") OrElse val.ContainsIC(" AS "), val, $"[{val}]")
            End Function

            Public Overrides Function HandleQuotes(val As String) As String
                Return Me.DbDataGis.HandleQuotes(val)
            End Function

            Public Overrides Function ReplaceQuotes(sql As String) As String
                ' Turns every double quote into a single quote, the delimiter SQL Server uses for
                ' string literals.
                Return sql.Replace(""""c, "'"c)
            End Function

            Public Overrides Function GetExpression(expression As DbExpression, ParamArray arguments() As String) As String
                Return Me.DbDataGis.GetExpression(expression, arguments)
            End Function

        End Class 'TableInfo

#End Region  'Selection

#Region "Daten"

        Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet

            Dim oDataSet As New DataSet

            ' Each listed table is loaded in full, including the row-id column, and added to the
            ' set through Tools.AddDataTable.
            For Each tbl In lstTables
                Dim dt As DataTable = Me.Table(tbl).GetDataTable()

                Tools.AddDataTable(dt, oDataSet)
            Next

            Return oDataSet

        End Function

        ''' <summary>
        ''' Liefert Temp.Wert für GetColumnFunctionValue temporäre Tabelle
        ''' </summary>
        ''' <param name="selTableName">temporäre Selektionstabelle</param>
        ''' <param name="baseTableName">Basistabelle</param>
        ''' <param name="fromSelTableName">von temporäre Selektionstabelle</param>
        ''' <param name="fromBaseTableName">von Basistabelle</param>
        ''' <param name="columnName">Name der Spalte</param>
        ''' <param name="fkt">FNK-Definition</param>
        ''' <param name="linkInfos">StapelInfo-Array</param>
        ''' <returns>Temporärer Wert</returns>
        Public Overrides Function GetColumnFromTableFunctionTempValue(selTableName As String, baseTableName As String, fromSelTableName As String, fromBaseTableName As String, columnName As String, fkt As String, linkInfos() As LinkInfo) As Object
            'Tabellenwert entspricht dem Tabellennamen
            Return Me.Table(fromSelTableName).GetRawValue(fkt, 0)
        End Function

        Public Overrides Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String, fkt As String) As Object
            Throw New NotImplementedException("GetColumnFunctionTempValue")
        End Function

        ''' <summary>
        ''' Daten exportieren
        ''' </summary>
        ''' <param name="lstTables">Zu exportierende Tabellen</param>
        Public Overrides Iterator Function ExportData(lstTables As List(Of String)) As IEnumerable(Of DataTable)
            ' The iterator is lazy: each table is read only when the caller advances to it, and
            ' its hidden columns are removed before it is yielded.
            For Each tblName As String In lstTables
                Dim dt As DataTable = Me.Table(tblName).GetDataTable()
                Yield RemoveHiddenColumns(dt)
            Next
        End Function

        ''' <summary>
        ''' Löscht alle temporären Tabellen mit SessionId-Endung
        ''' </summary>
        Public Overrides Sub CloseTempTables()

            Try

                ' Every table or view in the database whose name ends with this session's suffix,
                ' compared case-insensitively, is dropped and its catalog entry removed.
                Dim tablist = (From tbl In Me.DbObject.GetTables("")
                               Where tbl.Name.EndsWithIC($"_{Me.SessionId}")
                               Select tbl).ToList()

                For Each dbTable In tablist
                    Dim tmp As ITable = Me.Table(dbTable.Name, dbTable.Schema)
                    tmp.Drop()
                    tmp.RemoveMappable()
                Next
            Catch ex As Exception
                ' The whole loop shares one Try, so the first failure is logged and the remaining
                ' objects are left in place.
                Globals.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
            End Try

        End Sub

#End Region  'Daten

    End Class  'Data


End Namespace   'SQLServer
