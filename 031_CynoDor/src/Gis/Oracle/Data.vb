Imports CynoDor.Data.Oracle
Imports CynoDor.Shared
Imports CynoDor.Contracts.Gis.IGisTools
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.Oracle.OraDatabase
Imports CynoDor.Contracts.Data.Tables.ILink
Imports CynoDor.Contracts.Gis.IGisData
Imports CynoDor.Data.Access
Imports CynoDor.Data.ADO.Tools
Imports CynoDor.Resources.Resources
Imports DataTools = CynoDor.Data.DataTools
Imports gidt = CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType


Namespace Gis.Oracle
    Partial Public Class Data
        Inherits BaseDataGis

#Region "Properties"

        ''' <summary>
        ''' Returns the fixed selection table name that SelectionInfo starts with and that
        ''' CreateSelectionFromTable and CreateTempTableFromDataTable rebuild, so all selection work
        ''' in this class shares one table name per session.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultSelectionTableName As String
            Get
                Return TblNameSelectionDb
            End Get
        End Property

        ''' <summary>
        ''' The key column is the synthetic RowId column that TableInfo.GetDataTable appends and
        ''' numbers 1..n. The CreateTempTable key overload checks valKeyColName against this name to
        ''' decide whether keyValue is a 1-based row number or a real column value.
        ''' </summary>
        Public Overrides ReadOnly Property KeyColName As String
            Get
                Return RowId
            End Get
        End Property

        ''' <summary>
        ''' Built lazily on first read and then reused, so every later Selection.Set call changes
        ''' this one shared SelectionInfo rather than a fresh one.
        ''' </summary>
        Public Overrides ReadOnly Property Selection As IGisData.ISelection
            Get
                If _selInfo.IsNull Then
                    _selInfo = New SelectionInfo(Me)
                End If
                Return _selInfo
            End Get
        End Property

        ''' <summary>
        ''' The OraDatabase that every SQL statement of this class and its nested TableInfo,
        ''' ColumnInfo and RowsInfo objects runs through; it is created once in the constructor and
        ''' never replaced.
        ''' </summary>
        Public ReadOnly Property DbObject As OraDatabase

        ''' <summary>
        ''' Suffix that separates this instance's temporary objects: TableInfo.UserTableName appends
        ''' "_" &amp; SessionId to every non-base table name, and CloseTempTables drops exactly the
        ''' database tables whose names end with that suffix.
        ''' </summary>
        Public ReadOnly Property SessionId As String

#End Region

#Region " --- Konstrucktoren  --- "
        Sub New(ByVal settings As OraSettings,
                ByVal sessionId As String)

            ' The database wrapper is built from the given settings before anything else, because
            ' the SessionId fallback and all table helpers depend on this instance.
            _DbObject = New OraDatabase(settings)

            ' A caller-supplied session id is kept so temporary objects can be shared or found
            ' again; only an empty one is replaced by a generated id.
            _SessionId = If(sessionId.IsNotEmpty(), sessionId, CreateSessionId())
        End Sub

        ''' <summary>
        ''' Erstellt eine Session Id auf Basis einer Guid
        ''' </summary>
        Private Function CreateSessionId() As String
            ' The Guid's hash code is turned into a decimal string, any minus sign is removed, and
            ' the result is cut to at most four characters. For example, a hash of -1234567
            ' becomes "-1234567", then "1234567", then "1234".
            Return Guid.NewGuid().GetHashCode().ToString().Replace("-", "").TrimToMaxLength(4)
        End Function
#End Region

#Region "- - - - - Implementierungen der abstrakten BaseDataGis-Methoden- - - - -"

        ''' <summary>
        ''' Table names, column names, expressions and quoting are all delegated to OraDatabase, so
        ''' the base class builds SQL with the same quoting and naming rules that the database
        ''' wrapper uses.
        ''' </summary>
        Protected Overrides Function HandleTableName(ByVal schema As String, ByVal tableName As String) As String

            Return DbObject.HandleTableName(schema, tableName)
        End Function

        Protected Overrides Function HandleColumnName(ByVal colName As String) As String

            Return DbObject.HandleColumnName(colName)
        End Function

        Protected Overrides Function GetExpression(ByVal expression As DbExpression, ByVal ParamArray arguments() As String) As String

            Return DbObject.GetExpression(expression, arguments)
        End Function

        ''' <summary>
        ''' Turns a raw value into a quoted SQL literal through OraDatabase.Hq; the CreateTempTable
        ''' and selection methods use it for every text key before putting that key into a WHERE or
        ''' IN clause.
        ''' </summary>
        Public Overrides Function HandleQuotes(ByVal val As String) As String

            Return DbObject.Hq(val)
        End Function

        ''' <summary>
        ''' The command first goes through FixSqlCommand. A result of 0 or more counts as success.
        ''' When showErrMsg is True, the exception is rethrown with its original stack; when it is
        ''' False, any failure is reduced to a False return.
        ''' </summary>
        Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean

            Try
                Return (DbObject.ExecuteNonQuery(FixSqlCommand(command)) > -1)
            Catch ex As Exception
                If showErrMsg Then
                    Throw
                Else
                    Return False
                End If
            End Try
        End Function

        ''' <summary>
        ''' A NULL or DBNull scalar becomes "" through ConvertToString. With showErrMsg False, a
        ''' failing query also returns "", so callers cannot tell an empty result from a suppressed
        ''' error.
        ''' </summary>
        Public Overrides Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String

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
        ''' Berichtigt mögliche Doppeldeutigkeiten bei Aufruf verschachtelter SQL
        ''' Berichtigte Verwendung:
        ''' Ersetzung von "len(" durch "length("
        ''' </summary>
        ''' <param name="command"></param>
        ''' <returns></returns>
        Public Function FixSqlCommand(ByVal command As String) As String

            ' This is a plain, case-sensitive text replacement: "LEN(" and "Len(" stay unchanged.
            ' Any text ending in "len(" is rewritten as well, so "maxlen(" becomes "maxlength(",
            ' and this also happens inside string literals.
            Dim ret = command.Replace("len(", "length(")
            Return ret
        End Function

#End Region


#Region " - - - - -  Properties und Funktionen für Tables - - - - - "

        ''' <summary>
        ''' Each read calls DbSet.AutoId again; the value is not cached in this class.
        ''' </summary>
        Public Overrides ReadOnly Property GisId As Integer
            Get
                Return DbObject.DbSet.AutoId()
            End Get
        End Property

        ''' <summary>
        ''' Siehe Enumerationswert für explizite Bedeutung!
        ''' </summary>
        Public Overrides ReadOnly Property GisType() As IGis.GisType
            Get
                Return IGis.GisType.Database
            End Get
        End Property

        ''' <summary>
        ''' A new TableInfo is created on every call. Its lazily cached schema, key and mapping data
        ''' therefore live only as long as the caller keeps that instance.
        ''' </summary>
        Private Function TableOra(ByVal tblName As String, ByVal schema As String) As TableInfo
            Return New TableInfo(tblName, schema, Me)
        End Function

        ''' <summary>
        ''' With an empty schema, TableInfo.Schema later falls back to the TableManager's schema for
        ''' the name and then to the database default schema.
        ''' </summary>
        Public Overrides Function Table(ByVal tblName As String) As IGisData.ITable
            Return TableOra(tblName, "")
        End Function

        Public Overrides Function Table(ByVal tblName As String, ByVal schema As String) As IGisData.ITable
            Return TableOra(tblName, schema)
        End Function

        ''' <summary>
        ''' Resolves row number index to a key value and then delegates. GetRawValue reads the row
        ''' at ROWNUM index+1 in the source's primary key column, and that value is passed to the
        ''' key overload with isEqual True, so the result holds the rows matching that key.
        ''' </summary>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal index As Integer) As IGisData.ITable

            Dim sourceTabO As IGisData.ITable = Table(sourceTab)

            Dim valKeyColName As String = sourceTabO.PrimaryKeyColumn

            Dim keyValue As String = ObjectExtensions.ConvertToString(sourceTabO.GetRawValue(valKeyColName, index), "")

            Return CreateTempTable(sourceTab, resultTab, valKeyColName, keyValue, True)
        End Function

        ''' <summary>
        ''' sqlWhere can take three forms: empty or the RowId name means the whole table; text
        ''' starting with "select" is used verbatim as the view query; anything else is treated as a
        ''' WHERE condition on the source.
        ''' </summary>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal sqlWhere As String) As IGisData.ITable
            Dim srcTabO As IGisData.ITable = Table(sourceTab)
            Dim resTabO As IGisData.ITable = Table(resultTab)
            Dim baseTab As IGisData.ITable = TableManager.GetBaseTable(sourceTab, True)

            Dim sqlStmt As String
            Dim isSelect As Boolean = False

            ' The RowId column exists only in DataTables built by GetDataTable, so asking to
            ' filter on it is treated as asking for all rows.
            If sqlWhere.IsEmpty OrElse sqlWhere.IsEqual(RowId, True) Then
                sqlStmt = String.Format("SELECT * FROM {0}", srcTabO.NameSql)

            ElseIf sqlWhere.StartsWithIC("select") Then
                sqlStmt = sqlWhere
                isSelect = True

            Else
                sqlStmt = String.Format("SELECT * FROM {0} WHERE {1}", srcTabO.NameSql, sqlWhere)
            End If

            ' The view takes the result table's UserTableName and schema. For a non-base result,
            ' that name carries the session suffix, which CloseTempTables uses to drop it.
            Dim viewInfo As New DataTools.ViewInfo() With {
                        .ViewName = resTabO.UserTableName,
                        .ViewSchema = resTabO.Schema,
                        .ViewSQL = sqlStmt
                    }

            ' Temporäre View erstellen
            DbObject.CreateView(viewInfo)
            ' Erweiterung des TableManagers
            TableManager.Add(resultTab, sourceTab)

            ' wenn das keine select Abfrage war oder die Abfrage die Geometriespalte enthält
            If Not isSelect OrElse
               DbObject.ColumnExists(resTabO.UserTableName, TryCast(baseTab, TableInfo).MappableColumn, resTabO.Schema) Then
                resTabO.MakeMappable(baseTab)
            End If

            Return resTabO
        End Function

        ''' <summary>
        ''' Builds a view over the base or source table that is filtered by one key. The branch
        ''' depends on whether valKeyColName is the synthetic RowId, in which case keyValue is a row
        ''' number, and on whether source and result have the same user table name.
        ''' </summary>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As String, ByVal isEqual As Boolean) As IGisData.ITable

            Dim srcTabO As IGisData.ITable = Table(sourceTab)
            Dim resTabO As IGisData.ITable = Table(resultTab)
            Dim baseTab As IGisData.ITable = TableManager.GetBaseTable(sourceTab, True)

            ' isEqual selects the comparison operator, so the same code builds either the matching
            ' rows or all other rows.
            Dim opVerg As String = If(isEqual, "=", "<>")

            Dim sqlStmt As String

            ' The name is compared with the RowId column name without regard to case, which puts
            ' this branch into row-number mode.
            If valKeyColName.IsEqual(KeyColName, True) Then
                ' Row 1 of a source that differs from the result is served directly with ROWNUM =
                ' 1 on the source. This only applies to equality, because "not row 1" cannot be
                ' written this way.
                If keyValue = "1" AndAlso isEqual AndAlso Not srcTabO.UserTableName = resTabO.UserTableName Then
                    ' It is necessary to get the base table records
                    ' But this permits only the first record
                    sqlStmt = $"SELECT * FROM {srcTabO.NameSql} WHERE ROWNUM = 1"
                Else
                    ' Only the first primary key column of the base table is used, so a composite
                    ' key is reduced to its first part. A base table without a primary key raises
                    ' a warning.
                    Dim pkeyCols = DbObject.GetPrimaryKeyColumnNames(baseTab.UserTableName, baseTab.Schema)

                    If pkeyCols.Count = 0 Then Throw New [Error].WarningException(String.Format(ERR_0093, baseTab.UserTableName))

                    Dim pkeyCol As String = pkeyCols(0)
                    ' Every primary key value of the source is loaded in database order so that
                    ' the row number can be mapped to a key. For example, keyValue "3" picks
                    ' dt.Rows(2). A non-numeric keyValue makes CInt throw, and a number past the
                    ' row count throws on the row access.
                    Dim dt = DbObject.GetDataTable(srcTabO.UserTableName, $"SELECT {srcTabO.Column(pkeyCol).NameSql} FROM {srcTabO.NameSql}", True)
                    Dim ko = dt.Rows(CInt(keyValue) - 1)(0)
                    ' Only string keys are quoted. Other types are put into the SQL through their
                    ' string form.
                    If TypeOf (ko) Is String Then ko = HandleQuotes(ko.ToString())
                    ' The filter runs against the base table, not the source view, so the result
                    ' holds base rows whose first primary key column matches the chosen value.
                    sqlStmt = $"SELECT * FROM {baseTab.NameSql} WHERE {baseTab.Column(pkeyCols(0)).FullNameSql} {opVerg} {ko}"
                End If
            Else
                ' in diesem Modus wird auf die KeyColumn verglichen.

                If srcTabO.UserTableName = resTabO.UserTableName Then
                    ' Hier wird valKeyColName als Spaltenname interpretiert
                    ' Der Datentyp kann abgefragt und gegebenfalls in Anführungszeichen gesetzt werden
                    Dim keyColInfo = baseTab.Column(valKeyColName)
                    ' In the same-table case, the type comes from the base table's column mapping,
                    ' and only Text values are quoted, so numeric keys must already be valid SQL
                    ' literals.
                    If keyColInfo.DataTyp = gidt.Text Then
                        keyValue = HandleQuotes(keyValue)
                    End If
                    sqlStmt = $"SELECT * FROM {baseTab.NameSql} WHERE {baseTab.Column(valKeyColName).FullNameSql} {opVerg} {keyValue}"
                Else
                    ' Hier wird valKeyColName als Spaltenname interpretiert
                    ' Der Datentyp kann abgefragt und gegebenfalls in Anführungszeichen gesetzt werden
                    Dim dataType As String = DbObject.GetColumnDataType(srcTabO.UserTableName, valKeyColName, srcTabO.Schema)
                    ' In the cross-table case, the type comes from the source column's .NET type
                    ' name. For strings, embedded double quotes are removed before quoting, so a
                    ' keyValue of "AB" written with surrounding double quotes becomes the literal
                    ' for AB.
                    If dataType = GetType(String).FullName Then
                        keyValue = keyValue.Replace(Chr(34), "")
                        keyValue = HandleQuotes(keyValue)
                    End If
                    ' This branch filters the source table itself, unlike the other branches,
                    ' which read from the base table.
                    sqlStmt = $"SELECT * FROM {srcTabO.NameSql} WHERE {srcTabO.Column(valKeyColName).FullNameSql} {opVerg} {keyValue}"
                End If
            End If

            If sqlStmt.IsNotEmpty() Then
                ' The result is registered against the base table's user name, not against
                ' sourceTab, and is then made mappable from the base table so it inherits the
                ' base's catalog and geometry metadata.
                Dim viewInfo As New DataTools.ViewInfo() With {
                .ViewName = resTabO.UserTableName,
                .ViewSchema = resTabO.Schema,
                .ViewSQL = sqlStmt
            }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, baseTab.UserTableName)

                ' Temporären File als mappable im MapInfo einbinden
                Table(resTabO.UserTableName).MakeMappable(baseTab)

                Return resTabO
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' A column-list view. Null or empty lists return Nothing without touching the database.
        ''' The entries are joined as they are, so each one must already be a valid SQL column
        ''' expression for the source.
        ''' </summary>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String)) As IGisData.ITable
            If colList IsNot Nothing AndAlso colList.Any() Then
                Dim srcTabO As IGisData.ITable = Table(sourceTab)
                Dim resTabO As IGisData.ITable = Table(resultTab)
                ' The False argument to GetBaseTable is passed on unchanged; the base table found
                ' here only supplies the catalog entry that MakeMappable copies.
                Dim baseTab As IGisData.ITable = TableManager.GetBaseTable(sourceTab, False)
                Dim viewInfo = New DataTools.ViewInfo() With {
                                .ViewName = resTabO.UserTableName,
                                .ViewSchema = resTabO.Schema,
                                .ViewSQL = String.Format("SELECT {0} FROM {1}", colList.Join(","), srcTabO.NameSql)
                            }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, sourceTab)

                ' Temporären File als mappable im MapInfo einbinden
                Table(resTabO.UserTableName).MakeMappable(baseTab)

                Return resTabO
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Same as the column-list overload, plus an optional WHERE condition. An empty where
        ''' produces no WHERE clause, and the leftover trailing space in the view SQL has no effect.
        ''' </summary>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String), ByVal where As String) As IGisData.ITable

            If colList IsNot Nothing AndAlso colList.Any() Then
                Dim srcTabO As IGisData.ITable = Table(sourceTab)
                Dim resTabO As IGisData.ITable = Table(resultTab)
                Dim baseTab As IGisData.ITable = TableManager.GetBaseTable(sourceTab, False)
                Dim sqlStmt As String = ""

                If where.IsNotEmpty() Then
                    sqlStmt = $" WHERE {where}"
                End If

                Dim viewInfo = New DataTools.ViewInfo() With {
                                .ViewName = resTabO.UserTableName,
                                .ViewSchema = resTabO.Schema,
                                .ViewSQL = $"SELECT {colList.Join(",")} FROM {srcTabO.NameSql} {sqlStmt}"
                            }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, sourceTab)

                ' Temporären File als mappable im MapInfo einbinden
                Table(resTabO.UserTableName).MakeMappable(baseTab)

                Return resTabO
            End If

            Return Nothing
        End Function

        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos() As LinkInfo) As IGisData.ITable
            ' An orderBy of Nothing is passed on; the four-argument overload then adds an empty
            ' where.
            Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
        End Function

        ''' <summary>
        ''' Erstellt eine neue Tabelle (buildTable) durch Verlinkung von Tabellen gemäß Angaben im Link-Info 
        ''' Eigenschaftsparameters.Die buildTable ist als Ergebnis als Join sourceTable –> buildTable 
        ''' Achtung: VONTABKEY aller Link-Records bezieht sich auf die SourceTable, inklusive Verlinkung von 
        ''' NachTab1 zu NachTab2 der 2. Link-Record ist !!
        ''' </summary>
        ''' <param name="sourceTab">Die Eingangstabelle mit den Keys VONTABKEY</param>
        ''' <param name="resultTab">Tabelle mit dem Verlinkungsergebnis als Bezeichnung der BuildTable</param>
        ''' <param name="linkInfos">Definiert die Verlinkung der Eingabetabelle SourceTable über die Keys VONTABKEY/NACHTABKEY 
        ''' zur Ergebnistabelle NACHTAB</param>
        ''' <param name="orderBy">Optional. String "Sortierspalte BuildTable", sortiert die Tabelle nach der angegebenen Spalte</param>
        ''' <returns>BuildTable aus den Verlinkungen der Eigenschaftsparameters mit dem SQL Join-Ergebnis SourceTable x UndTabelle
        ''' </returns>
        ''' <remarks>Bestimmt sich aus der Anzahl und Typ der NachTab/Verbindung Angabe der Parameters</remarks>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos() As LinkInfo, ByVal orderBy As String) As IGisData.ITable

            ' Passes an empty where so that only orderBy can change the generated SQL.
            Return CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
        End Function

        ''' <summary>
        ''' Builds a view from link definitions. A single link produces a key or spatial query
        ''' chosen by its Verbindung. Several links are chained into nested INNER JOINs that run
        ''' from the source to the last link's NachTab, and that chain uses neither where nor
        ''' orderBy.
        ''' </summary>
        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos() As LinkInfo, ByVal where As String, ByVal orderBy As String) As IGisData.ITable

            Dim sqlStmt As String = Nothing
            Dim rownumWhere As String = ""
            Dim orderByStmt As String = ""

            Dim baseTab As IGisData.ITable = TableManager.GetBaseTable(sourceTab, False)

            ' Both checks throw NullReferenceException with resource messages, so callers see the
            ' same exception type for a missing link array and for a missing source name.
            If linkInfos Is Nothing OrElse linkInfos.Length = 0 Then
                Throw New NullReferenceException(ERR_0065)
            End If
            Dim linkInfoFirst = linkInfos(0)

            If sourceTab Is Nothing OrElse sourceTab = "" Then
                Throw New NullReferenceException(ERR_0066)
            End If

            ' A non-empty orderBy adds the ORDER BY clause and also the ROWNUM <= 1000000
            ' condition, but that condition is only added to the text of the Ungleich query.
            If orderBy.IsNotEmpty(True) Then
                orderByStmt = $" ORDER BY {orderBy}"
                rownumWhere = " AND ROWNUM <= 1000000 "
            End If

            ' Initialisierung der Arbeitsvariabelen
            Dim srcTabO As IGisData.ITable = Table(sourceTab)
            Dim resTabO As IGisData.ITable = Table(resultTab)
            Dim nachTabO As IGisData.ITable = Table(linkInfoFirst.NachTab)

            ' With exactly one link, that link's Verbindung selects one of the query templates
            ' below. NachTabKey and VonTabKey are read as columns of NachTab and of the source
            ' table, respectively.
            If linkInfos.Length = 1 Then
                Dim nachTabKeyColO = nachTabO.Column(linkInfoFirst.NachTabKey)
                Dim vonTabKeyColO = srcTabO.Column(linkInfoFirst.VonTabKey)

                Select Case linkInfoFirst.Verbindung
                    ' Keeps the NachTab rows whose key value appears among the source's distinct
                    ' key values, with GROUP BY acting as the DISTINCT. This is the only branch
                    ' that appends rownumWhere.
                    Case LinkVerbindung.Ungleich
                        sqlStmt = $"SELECT * FROM {nachTabO.NameSql} a WHERE a.{nachTabKeyColO.NameSql} " &
                                  $"IN (SELECT {vonTabKeyColO.NameSql} FROM {srcTabO.NameSql} GROUP BY {vonTabKeyColO.NameSql}) " &
                                  If(where.IsNotEmpty(True), $" AND {where}", "") &
                                  $" {rownumWhere}{orderByStmt}"
                    ' A spatial join that keeps NachTab rows overlapping a source geometry by more
                    ' than 0.05 in area, measured in the geometry's coordinate units, with 0.005
                    ' passed as the Oracle Spatial tolerance. A row overlapping several source
                    ' rows appears once for each overlap.
                    Case LinkVerbindung.InClient
                        sqlStmt = $"SELECT a.* FROM {nachTabO.NameSql} a, {srcTabO.NameSql} b " &
                                  $"WHERE ST_INTERSECTS(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}) = 'TRUE' " &
                                  $"AND SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}, 0.005), 0.005) > 0.05 " &
                                  If(where.IsNotEmpty(True), $" AND {where} ", "") & $"{orderByStmt}"
                    ' Any spatial intersection is enough here. There is no area threshold and no
                    ' DISTINCT, so one NachTab row can appear several times.
                    Case LinkVerbindung.ENTHALTENIN
                        sqlStmt = $"SELECT a.* FROM {nachTabO.NameSql} a, {srcTabO.NameSql} b " &
                                  $"WHERE ST_INTERSECTS(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}) = 'TRUE' " &
                                  If(where.IsNotEmpty(True), $" AND {where} ", "") & $"{orderByStmt}"
                    ' The overlap must cover more than half of the NachTab geometry's own area.
                    ' For example, with an a-area of 100, an overlap of 60 passes (60 > 50), while
                    ' an overlap of 40 is dropped.
                    Case LinkVerbindung.ENTHALTENIN_PROZENTUALSETZTEN
                        sqlStmt = $"SELECT a.* FROM {nachTabO.NameSql} a, {srcTabO.NameSql} b " &
                                  $"WHERE ST_INTERSECTS(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}) = 'TRUE' " &
                                  $"AND SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}, 0.005), 0.005) > " &
                                  $"(SDO_GEOM.SDO_AREA(a.{nachTabKeyColO.NameSql}, 0.005) * 0.5) " &
                                  If(where.IsNotEmpty(True), $" AND {where} ", "") & $"{orderByStmt}"
                    ' Like the previous case, but the half is measured against the source geometry
                    ' b. For example, with a b-area of 80, the overlap must exceed 40.
                    Case LinkVerbindung.ENTHALTENIN_PROZENTUALENTHALTENSEIN
                        sqlStmt = $"SELECT a.* FROM {nachTabO.NameSql} a, {srcTabO.NameSql} b " &
                                   $"WHERE ST_INTERSECTS(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}) = 'TRUE' " &
                                   $"AND SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{nachTabKeyColO.NameSql}, b.{vonTabKeyColO.NameSql}, 0.005), 0.005) > " &
                                   $"(SDO_GEOM.SDO_AREA(b.{vonTabKeyColO.NameSql}, 0.005) * 0.5) " &
                                   If(where.IsNotEmpty(True), $" AND {where} ", "") & $"{orderByStmt}"
                    ' Equal linking needs no join: the view is simply the source table, optionally
                    ' filtered and sorted, and the link keys are ignored.
                    Case LinkVerbindung.Gleich
                        sqlStmt = $"SELECT * FROM {srcTabO.NameSql} {If(where.IsNotEmpty(True), $" WHERE {where}", "")} {orderByStmt}"
                    Case Else
                        ' Every other Verbindung value raises a user warning whose Source
                        ' identifies this Oracle method.
                        Throw New [Error].WarningException($"Der Operator {linkInfos(0).Verbindung.ToString().Highlight()} wird bei Verlinkungen zwischen Datenbank-Tabellen nicht unterstützt.") With {.Source = "CreateTempTable Oracle"}
                End Select

                Dim viewInfo As New DataTools.ViewInfo() With {
                                .ViewName = resTabO.UserTableName,
                                .ViewSchema = resTabO.Schema,
                                .ViewSQL = sqlStmt
                            }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, nachTabO.UserTableName)
                ' The result is registered to NachTab and is made mappable from NachTab, because
                ' the view returns NachTab rows.
                Table(resTabO.UserTableName).MakeMappable(nachTabO)

                Return resTabO
            Else
                ' The chain is built from the first link to the last, and each step wraps the
                ' previous SQL. With links L1, L2, L3: L1 gives "INNER JOIN src ON N1.k = src.k";
                ' L2 puts "INNER JOIN V2 ON N2.k = V2.k" in front of it; L3 becomes "SELECT
                ' DISTINCT N3.* FROM N3 INNER JOIN V3 ON ..." followed by the rest.
                Dim cnt As Integer = 0

                For Each oneLink As LinkInfo In linkInfos
                    ' Only links whose Verbindung is the enum's zero value can be chained; any
                    ' other value stops the build with NotImplementedException before any view is
                    ' created.
                    If oneLink.Verbindung <> 0 Then Throw New NotImplementedException("CreateTempTable mit OBJECTLINK")

                    cnt += 1

                    Dim vonTabO As IGisData.ITable = Table(oneLink.VonTab)
                    nachTabO = Table(oneLink.NachTab)

                    ' The first link always joins the source table itself, not its VonTab, so its
                    ' VonTabKey is looked up as a column of the source.
                    If cnt = 1 AndAlso linkInfos.Length > 1 Then       ' Steuert die Sqlverlinkung der Tabellen
                        sqlStmt = $"INNER JOIN {srcTabO.NameSql} ON {nachTabO.Column(oneLink.NachTabKey).FullNameSql} = {srcTabO.Column(oneLink.VonTabKey).FullNameSql}"
                    ElseIf cnt < linkInfos.Length Then 'Periphere InnerSqls
                        sqlStmt = $"INNER JOIN {vonTabO.NameSql} ON {nachTabO.Column(oneLink.NachTabKey).FullNameSql} = {vonTabO.Column(oneLink.VonTabKey).FullNameSql} {sqlStmt}"
                    Else       ' Hauptselect
                        sqlStmt = $"SELECT DISTINCT {nachTabO.NameSql}.* FROM {nachTabO.NameSql} INNER JOIN {vonTabO.NameSql} ON {nachTabO.Column(oneLink.NachTabKey).FullNameSql} = {vonTabO.Column(oneLink.VonTabKey).FullNameSql} {sqlStmt}"
                    End If
                Next

                Dim viewInfo As New DataTools.ViewInfo() With {
                                .ViewName = resTabO.UserTableName,
                                .ViewSchema = resTabO.Schema,
                                .ViewSQL = sqlStmt
                            }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, linkInfos(linkInfos.GetUpperBound(0)).NachTab)
                ' Temporären File als mappable im MapInfo einbinden
                Table(resTabO.UserTableName).MakeMappable(nachTabO)

                Return resTabO
            End If

        End Function

        ''' <summary>
        ''' Erstellt eine temporäre Tabelle aus zwei naheliegenden Tabellen durch den Verbindungsfeldenname/Wert der Tabellspalten der zwei Tabellen,
        ''' unterstüzt mehrere verlinkende Datenbankfelder pro Tabelle
        ''' </summary>
        ''' <param name="sourceTab1">Startverlinkungstabelle für die temporäre Tabelle</param>
        ''' <param name="sourceTab2">Zieltabelle für die temporäre Tabelle</param>
        ''' <param name="linkCols">Array von Verbindungsspaltennamen/Werte der Tabellen</param>
        ''' <param name="resultTab">Name der entstehenden temporären Tabelle</param>
        ''' <returns>Entstandene temporäre Datentabelle</returns>
        Public Overrides Function CreateTempTableLink(ByVal sourceTab1 As String,
                                                      ByVal sourceTab2 As String,
                                                      ByVal linkCols() As IGisData.CreateTempTableLinkCols,
                                                      ByVal resultTab As String) As IGisData.ITable

            ' Joins two tables on every given column pair, combined with AND. For example, pairs
            ' (X,Y) and (Z,W) give "ON A.X = B.Y AND A.Z = B.W". The result is registered to
            ' sourceTab1's base table name but, unlike the other builders, is not made mappable.
            Dim viewInfo As DataTools.ViewInfo
            Dim resTabO As IGisData.ITable = Table(resultTab)
            Dim baseTab As String = TableManager.GetBaseTableName(sourceTab1, False)

            Dim sourceTabO As IGisData.ITable = Table(sourceTab1)
            Dim resultTabO As IGisData.ITable = Table(sourceTab2)
            Dim sqlWhere = linkCols.Select(Function(singleLink) $"{sourceTabO.Column(singleLink.LinkCol1).FullNameSql} = {resultTabO.Column(singleLink.LinkCol2).FullNameSql}")

            Dim sqlStmt As String = $"SELECT * FROM {sourceTabO.NameSql} JOIN {resultTabO.NameSql} ON {String.Join(" AND ", sqlWhere.ToArray)}"
            viewInfo = New DataTools.ViewInfo() With {
                        .ViewName = resTabO.UserTableName,
                        .ViewSchema = resTabO.Schema,
                        .ViewSQL = sqlStmt
                    }

            ' Temporäre View erstellen
            DbObject.CreateView(viewInfo)
            ' Erweiterung des TableManagers
            TableManager.Add(resultTab, baseTab)

            Return resTabO
        End Function

        Public Overrides Function CreateTempTableFromDataTable(ByVal resultTab As String, ByVal baseTableName As String, ByVal resultTabDt As DataTable) As IGisData.ITable

            ' The fixed selection table is rebuilt from the DataTable on each call, so any earlier
            ' selection in that table is dropped first.
            Dim SelTabO As IGisData.ITable = Table(TblNameSelectionDb)

            If SelTabO.Open Then
                SelTabO.Drop()
            End If

            ' Erstellung der Selektionstabelle in der Datenbank mit Hilfe des festgelegten DataTable Inhalt.
            DbObject.CreateTableFromDatatableWithContent(resultTabDt, SelTabO.UserTableName, SelTabO.Schema)

            ' The new selection table is tied to baseTableName both in the TableManager and in
            ' Selection, which is what CreateTempTableFromSelection reads next. resultTabDt must
            ' therefore contain the base table's single primary key column.
            TableManager.Add(TblNameSelectionDb, baseTableName)
            Selection.Set(IGis.TableType.Selection, baseTableName, TblNameSelectionDb)

            Return CreateTempTableFromSelection(resultTab)

        End Function

        ''' <summary>
        ''' Any existing table of that name is dropped, recreated from the DataTable's rows and
        ''' registered as a base table under its already resolved UserTableName. A name that
        ''' received the session suffix keeps that suffix.
        ''' </summary>
        Public Overrides Function CreateTableFromDataTable(ByVal resultTab As String, ByVal resultTabDt As DataTable) As IGisData.ITable

            Dim resTabO = Table(resultTab)
            If resTabO.Open Then
                resTabO.Drop()
            End If
            ' Erstellung der Tabelle in der Datenbank mit Hilfe des festgelegten DataTable Inhalt
            DbObject.CreateTableFromDatatableWithContent(resultTabDt, resTabO.UserTableName, resTabO.Schema)
            TableManager.AddBaseTable(New TableManager.TableInfo() With {.Name = resTabO.UserTableName,
                                                                         .Schema = resTabO.Schema,
                                                                         .DataGis = resTabO.DataGis})
            Return resTabO
        End Function

        ''' <summary>
        ''' Erzeugt eine temporäre Tabelle aus einer SelectionTable SelectionDb mit nur einem Primärschlüssel
        ''' </summary>
        ''' <param name="resultTab">neue temporäre Tabellenname</param>
        ''' <returns></returns>
        Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String) As IGisData.ITable

            ' Joins the current selection table with its base table on the base table's single
            ' primary key, giving the base rows that the selection names. If the base resolved for
            ' the selection does not exist but its own base table does, the method steps down one
            ' level.
            Dim srcTabO = TableManager.GetBaseTable(Selection.Name, True)

            ' Damit der Arbeitsprozess einheitlich abläuft
            If Not srcTabO.Open AndAlso srcTabO.BaseTable.Open Then
                srcTabO = srcTabO.BaseTable
            End If

            Dim selTabO = Table(Selection.Name)
            Dim resTabO = Table(resultTab)
            Dim pkeyList = srcTabO.PrimaryKeyColumns

            If pkeyList.Count = 1 Then
                Dim pkeyColO = pkeyList.First()

                ' Any existing result object is dropped first so the view is created fresh under
                ' that name.
                If resTabO.Open Then resTabO.Drop()
                Dim sqlStmt = $"SELECT a.* FROM {srcTabO.NameSql} a INNER JOIN {selTabO.NameSql} b ON a.{srcTabO.Column(pkeyColO.Name).NameSql} = b.{selTabO.Column(pkeyColO.Name).NameSql}"

                Dim viewInfo As New DataTools.ViewInfo() With {
                            .ViewName = resTabO.UserTableName,
                            .ViewSchema = resTabO.Schema,
                            .ViewSQL = sqlStmt
                        }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, srcTabO.UserTableName)
                ' Temporären File als mappable im MapInfo einbinden
                Table(resTabO.UserTableName).MakeMappable(srcTabO)

                Return resTabO
            ElseIf pkeyList.Count = 0 Then
                ' No key at all and a composite key are rejected with separate warnings, because
                ' the join needs exactly one key column present in both tables.
                Throw New [Error].WarningException(String.Format(ERR_0093, srcTabO.UserTableName))
            ElseIf pkeyList.Count > 1 Then
                Throw New [Error].WarningException(String.Format(ERR_0094, srcTabO.UserTableName, Environment.NewLine))
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Erzeugt eine temporäre Tabelle aus einer SelectionTable SelectionDb mit nur einem Primärschlüssel
        ''' </summary>
        ''' <param name="resultTab">spezifizierend die temporäre Tabellenname</param>
        ''' <param name="colList">spezifiziert die gew. Datenfeldliste</param>
        ''' <returns></returns>
        Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal colList As List(Of String)) As IGisData.ITable

            ' Same join as the one-argument overload, but only the requested columns are returned,
            ' each qualified with alias a. This overload does not fall back to the base table's
            ' own base when the resolved table does not exist.
            Dim srcTabO = TableManager.GetBaseTable(Selection.Name, True)
            Dim selTabO = Table(Selection.Name)
            Dim resTabO = Table(resultTab)
            Dim pkeyList = srcTabO.PrimaryKeyColumns

            If pkeyList.Count = 1 Then
                Dim pkeyColO = pkeyList.First()
                ' Each requested name goes through the source's Column lookup, so the alias prefix
                ' and name handling match those of the key column in the join.
                Dim colStr = String.Join(", ", colList.Select(Function(c) $"a.{srcTabO.Column(c).NameSql}").ToList())

                Dim sqlStmt = $"SELECT {colStr} FROM {srcTabO.NameSql} a INNER JOIN {selTabO.NameSql} b ON a.{srcTabO.Column(pkeyColO.Name).NameSql} = b.{selTabO.Column(pkeyColO.Name).NameSql}"

                Dim viewInfo As New DataTools.ViewInfo() With {
                            .ViewName = resTabO.UserTableName,
                            .ViewSchema = resTabO.Schema,
                            .ViewSQL = sqlStmt
                        }

                ' Temporäre View erstellen
                DbObject.CreateView(viewInfo)
                ' Erweiterung des TableManagers
                TableManager.Add(resultTab, srcTabO.UserTableName)
                ' Temporären File als mappable im MapInfo einbinden
                Table(resTabO.UserTableName).MakeMappable(srcTabO)

                Return resTabO
            ElseIf pkeyList.Count = 0 Then
                Throw New [Error].WarningException(String.Format(ERR_0093, srcTabO.UserTableName))
            ElseIf pkeyList.Count > 1 Then
                Throw New [Error].WarningException(String.Format(ERR_0094, srcTabO.UserTableName, Environment.NewLine))
            End If

            Return Nothing

        End Function

        Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal primaryKeyCol As String, ByVal tableType As IGis.TableType) As IGisData.ITable

            ' Copies the current selection data into a physical table under the result's user name
            ' and ties it to the base of TblNameSelectionMi in the TableManager and the catalog.
            Dim tmpTabS As String = Table(resultTab).UserTableName
            Dim SelTabMi = TableManager.GetBaseTable(TblNameSelectionMi, False)

            DbObject.CreateTableFromDatatableWithContent(Selection.Data, tmpTabS)
            TableManager.Add(resultTab, SelTabMi.UserTableName)
            Table(tmpTabS).MakeMappable(SelTabMi)

            ' The final view comes from the one-argument selection overload, which joins the
            ' current Selection with its base table under resultTab.
            Return CreateTempTableFromSelection(resultTab)
        End Function

        ''' <summary>
        ''' Erstellt eine Tabelle aus den Datensätzen der Basistabelle, deren Primärschlüssel in sourceTab enthalten sind
        ''' </summary>
        ''' <param name="sourceTab"></param>
        ''' <param name="resultTab"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Ziel ist eine strukturgleiche resultTab mit derselben Anzahl und Reihenfolge der Zeilen wie sourceTab.
        ''' Das klappt nicht, wenn irgendein sourceTab-Datensatz in PK einen Wert hat, der in der baseTable nicht enthalten ist.
        ''' </remarks>
        Public Overrides Function CreateTempTableFromTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal baseTableName As String) As IGisData.ITable

            Dim sourceTabO As IGisData.ITable = Table(sourceTab)
            Dim baseTabO As IGisData.ITable = Table(baseTableName)
            Dim resTabO As IGisData.ITable = Table(resultTab)
            Dim sqlStmt As String

            If sourceTab <> baseTableName Then
                ' All source rows are loaded so that their key values can become an IN list. For
                ' example, keys 5 and 9 give "IN (5,9)", and text keys "A" and "B" give their
                ' quoted literals.
                Dim recs As DataTable = sourceTabO.GetDataTable
                Dim keyColBaseName As String = baseTabO.PrimaryKeyColumn
                Dim whereList As New List(Of String)
                ' The type is read from the source's DataTable column that has the base table's
                ' key name, so the source must carry that column under the same name.
                Dim dataType As String = recs.Columns(keyColBaseName).DataType.FullName

                If dataType = GetType(Short).FullName OrElse dataType = GetType(Integer).FullName OrElse dataType = GetType(Long).FullName OrElse
                dataType = GetType(Double).FullName OrElse dataType = GetType(Decimal).FullName Then
                    whereList.AddRange(recs.AsEnumerable().Select(Function(dr) CStr(dr.GetString(keyColBaseName))))
                ElseIf dataType = GetType(String).FullName Then
                    whereList.AddRange(recs.AsEnumerable().Select(Function(dr) HandleQuotes(CStr(dr.GetString(keyColBaseName)))))
                Else
                    ' Key types other than the listed numeric types and string are rejected with a
                    ' warning that names the base table and the .NET type.
                    Throw New [Error].WarningException(String.Format(WRN_0116, TableManager.GetBaseTableName(sourceTab, False), recs.Columns(keyColBaseName).DataType.Name))
                End If
                sqlStmt = $"SELECT * FROM {baseTabO.NameSql} WHERE {baseTabO.Column(keyColBaseName).NameSql} IN ({String.Join(",", whereList)})"
            Else
                sqlStmt = $"SELECT * FROM {baseTabO.NameSql}"
            End If

            Dim viewInfo As New DataTools.ViewInfo() With {
                            .ViewName = resTabO.UserTableName,
                            .ViewSchema = resTabO.Schema,
                            .ViewSQL = sqlStmt
                        }

            ' Temporäre View erstellen
            DbObject.CreateView(viewInfo)
            ' Erweiterung des TableManagers
            TableManager.Add(resultTab, baseTableName)
            ' Temporären File als mappable im MapInfo einbinden
            Table(resTabO.UserTableName).MakeMappable(baseTabO)

            Return resTabO
        End Function

        ''' <summary>
        ''' Einfügung eines neuen Datensatzes mit dem Wert Keyvalue
        ''' Erstellung der temporären Tabelle mit diesem Datensatz
        ''' </summary>
        ''' <param name="sourceTab"></param>
        ''' <param name="resultTab"></param>
        ''' <param name="valKeyColName"></param>
        ''' <param name="keyValue"></param>
        ''' <param name="isEqual"></param>
        ''' <returns>
        ''' Neue temporäre Tabelle mit dem festgelegten keyValue</returns>
        Public Overrides Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As Object, ByVal isEqual As Boolean) As IGisData.ITable
            ' Wraps the single column and value pair so that both overloads share one code path.
            Return CreateTempTableFromNewRecord(sourceTab, resultTab, New KeyValuePair(Of String, Object)() {New KeyValuePair(Of String, Object)(valKeyColName, keyValue)})
        End Function

        Public Overrides Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal ParamArray keyValues() As KeyValuePair(Of String, Object)) As IGisData.ITable
            Dim srcTabO As IGisData.ITable = Table(sourceTab)
            ' Requesting start row -1 returns an empty DataTable that has the full schema plus the
            ' auto-incrementing RowId column, which is ready for a new row.
            Dim dt As DataTable = srcTabO.GetDataTable(-1, -1)
            Dim dr As DataRow = dt.NewRow
            ' Only the given columns are set; all other columns keep the defaults of the DataTable
            ' and of the database.
            For Each pair In keyValues
                dr(pair.Key) = pair.Value
            Next
            dt.Rows.Add(dr)
            ' SaveDataTable writes the new row through OraDatabase.UpdateDataTable under the
            ' table's user name.
            srcTabO.SaveDataTable(dt)

            Dim primaryColO As IGisData.ITable.IColumn = srcTabO.Column(srcTabO.PrimaryKeyColumn)
            ' Finds the newly inserted row by taking the highest primary key among the rows whose
            ' first given column equals the first value. The value is always quoted as text, and
            ' ORDER BY DESC inside the inner select makes ROWNUM = 1 pick that maximum.
            Dim sqlStmt As String = $"SELECT * FROM (SELECT {primaryColO.NameSql} FROM {srcTabO.NameSql} a WHERE a.{srcTabO.Column(keyValues(0).Key).NameSql} = {HandleQuotes(keyValues(0).Value.ToString)} ORDER BY {primaryColO.NameSql} DESC) WHERE ROWNUM = 1"

            Dim keyValue As String = ObjectExtensions.ConvertToString(DbObject.ExecuteScalar(sqlStmt), "")

            ' The found key is passed with the primary key column's real name, so the key overload
            ' treats it as a column value, not as a row number.
            Return CreateTempTable(sourceTab, resultTab, primaryColO.Name, keyValue, True)
        End Function

        Public Overrides Function CreateSelectionFromTable(ByVal tblName As String, ByVal baseTable As String) As Boolean

            ' An empty base name is resolved through the TableManager. The selection then points
            ' at tblName itself, with no copy, and the method returns True in every case.
            If baseTable.IsEmpty Then baseTable = TableManager.GetBaseTableName(tblName, True)
            Selection.Set(IGis.TableType.Selection, baseTable, tblName)

            Return True
        End Function

        ''' <summary>
        ''' Selektion new SelektionDb unter Angabe aller ausgewählten Schlüsselwerte
        ''' in einer Selektion Table
        ''' </summary>
        ''' <param name="tblName"></param>
        ''' <param name="keyCol"></param>
        ''' <param name="indList"></param>
        ''' <returns>
        ''' True, wenn die Selektion erstellt wurde, false, wenn indList leer ist
        ''' </returns>
        Public Overrides Function CreateSelectionFromTable(ByVal tblName As String, ByVal keyCol As String, ByVal indList As ArrayList) As Boolean

            ' Table existence is checked before the list, so a missing table throws even when
            ' indList is empty.
            If Not Table(tblName).Open Then
                Throw New Exception(String.Format(DLG_0120, tblName))
            ElseIf indList.IsNull() OrElse indList.Count = 0 Then
                Return False
            Else
                Dim rowIdTabO As IGisData.ITable = Table(tblName)
                Dim baseTab As String = TableManager.GetBaseTableName(tblName, True)
                Dim ind As String

                ' For Text key columns, the caller's ArrayList is changed in place: each item is
                ' replaced by its quoted literal and stays quoted after the call.
                If Table(tblName).Column(keyCol).DataTyp = IGisData.ITable.IColumn.ColDataType.Text Then
                    For i = 0 To indList.Count - 1
                        indList.Item(i) = HandleQuotes(CStr(indList.Item(i)))
                    Next
                End If

                ' Achtung: INDLIST-Anzahlen > 999 nicht möglich
                ind = indList.ToArray.Join(", ")
                ' The selection becomes a view over the given table, filtered by the listed key
                ' values. For example, keys 3 and 7 give "IN (3, 7)".
                Dim sqlStmt As String = $"SELECT * FROM {rowIdTabO.NameSql} a WHERE a.{rowIdTabO.Column(keyCol).NameSql} IN ({ind})"

                Dim selTabO = Table(TblNameSelectionDb)
                ' The old selection object is dropped before the view is recreated under the same
                ' fixed name.
                selTabO.Drop()
                ' Temporäre selektive View erstellen
                Dim viewInfo As New DataTools.ViewInfo() With {
                                .ViewName = selTabO.UserTableName,
                                .ViewSchema = selTabO.Schema,
                                .ViewSQL = sqlStmt
                            }

                DbObject.CreateView(viewInfo)
                ' Selection is switched back to the fixed selection table name, which is tied to
                ' the base of tblName.
                Selection.Set(IGis.TableType.Selection, baseTab, TblNameSelectionDb)
                Return True
            End If

        End Function

        ''' <summary>
        ''' Each listed table is loaded in full, including the synthetic RowId column, and added to
        ''' the DataSet through AddDataTable in list order.
        ''' </summary>
        Public Overrides Function GetDataSet(ByVal lstTables As List(Of String)) As DataSet
            Dim ds As New DataSet
            Dim dt As DataTable
            For Each tbl As String In lstTables
                dt = Table(tbl).GetDataTable
                AddDataTable(dt, ds)
            Next
            Return ds
        End Function

        Public Overrides Function GetColumnFromTableFunctionTempValue(ByVal selTableName As String,
                                                                      ByVal baseTableName As String,
                                                                      ByVal fromSelTableName As String,
                                                                      ByVal fromBaseTableName As String,
                                                                      ByVal columnName As String,
                                                                      ByVal fkt As String,
                                                                      ByVal linkInfos() As LinkInfo) As Object

            ' Returns the value of the column named by fkt in the first row (index 0) of
            ' fromSelTableName.
            Return Table(fromSelTableName).GetRawValue(fkt, 0)
        End Function

        Public Overrides Function GetColumnFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String, ByVal columnName As String, ByVal fkt As String) As Object
            Throw New NotImplementedException("GetColumnFunctionTempValue")
        End Function

        ''' <summary>
        ''' Being an iterator, this method loads a table only when the caller advances to it, and
        ''' hidden columns are removed from each DataTable before it is yielded.
        ''' </summary>
        Public Overrides Iterator Function ExportData(ByVal lstTables As List(Of String)) As IEnumerable(Of DataTable)

            ' mandatory for lazy loading and filters
            For Each tbl In lstTables
                Dim dt = Table(tbl).GetDataTable()
                Yield RemoveHiddenColumns(dt)
            Next
        End Function

        Public Overrides Sub CloseTempTables()

            Try
                ' The suffix test ignores case and uses every table that OraDatabase.GetTables
                ' returns for an empty filter.
                Dim tempTabList = (From tbl In DbObject.GetTables("")
                                   Where tbl.Name.EndsWithIC("_" & SessionId)
                                   Select tbl).ToList()


                ' Each match is dropped, which removes catalog and geometry metadata for tables
                ' and views, and is then unregistered from the catalog once more.
                For Each tab In tempTabList
                    Dim tabO As IGisData.ITable = Table(tab.Name, tab.Schema)
                    tabO.Drop()
                    tabO.RemoveMappable()
                Next
            Catch ex As Exception
                ' Any exception, even one on the first table, ends the loop and is only written to
                ' the protocol, so the remaining temporary tables stay in place.
                Globals.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
            End Try
        End Sub

#End Region

#Region " - - - - -  SelectionInfo - - - - - "

        ''' <summary>
        ''' Holds the current selection: the name of the object that contains the selected rows and
        ''' the base table those rows come from. Row count and data are always read live from the
        ''' database through the owning Data instance.
        ''' </summary>
        Private Class SelectionInfo
            Inherits BaseDataGis.BaseSelectionInfo

            Private _selectionBaseTable As String
            ''' <summary>
            ''' The selection starts at the fixed selection table name; only the three-argument Set
            ''' changes it.
            ''' </summary>
            Private _name As String = TblNameSelectionDb

            Public Overrides ReadOnly Property BaseTableName As String
                Get
                    Return _selectionBaseTable
                End Get
            End Property

            Public Overrides ReadOnly Property BaseTableType As IGis.TableType
                Get
                    Return IGis.TableType.Selection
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
                    ' Counts rows with a live COUNT(*). A result that cannot be converted becomes
                    ' -1.
                    Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0}", DbDataGis.Table(Name).NameSql)), -1)
                End Get
            End Property

            Public Overrides ReadOnly Property Data As DataTable
                Get
                    Return DbDataGis.Table(Name).GetDataTable()
                End Get
            End Property

            Public Overrides ReadOnly Property Data(ByVal colList As List(Of String)) As DataTable
                Get
                    Return DbDataGis.Table(Name).GetDataTable(colList)
                End Get
            End Property

            Private ReadOnly Property DbDataGis As Data

            Public Sub New(ByVal dataGis As Data)
                _DbDataGis = dataGis
                _name = TblNameSelectionDb
            End Sub

            ''' <summary>
            ''' The two-argument Set changes only the base table and leaves the selection name as it
            ''' was.
            ''' </summary>
            Public Overrides Sub [Set](ByVal tableType As IGis.TableType, ByVal baseTblName As String)
                _selectionBaseTable = baseTblName
            End Sub

            Public Overrides Sub [Set](ByVal tableType As IGis.TableType, ByVal baseTblName As String, ByVal selName As String)
                _selectionBaseTable = baseTblName
                _name = selName
            End Sub

            Public Overrides Sub Close()
                ' Closing goes through TableInfo.Close, which drops the selection object only when
                ' its name carries the session suffix.
                DbDataGis.Table(Name).Close()
            End Sub
        End Class

#End Region

#Region " - - - - -  TableInfo - - - - - "

        ''' <summary>
        ''' Oracle-side metadata and data access for one table or view. Name, user name, schema,
        ''' catalog flags and key columns are cached lazily per instance, so callers should get a
        ''' new instance through Data.Table after the object changes.
        ''' </summary>
        Private Class TableInfo
            Inherits BaseDataGis.BaseTableInfo

            Private _colsInfo As ColumnsInfo
            Private _mappable As Boolean?
            Private _mappableColumn As String
            Private _userTableName As String
            Private _rowsInfo As RowsInfo
            Private _temporary As Boolean?
            Private _schema As String
            Private _dtSchema As DataTable
            Private _colInfo As ColumnInfo
            Private _primaryKeyColumNames As List(Of String)
            Private _primaryKeyColumns As List(Of IGisData.ITable.IColumn)
            Private _primaryKeyColumn As String
            Private _primaryKeyName As String

            Public Overrides ReadOnly Property Columns As IGisData.ITable.IColumns
                Get
                    If _colsInfo.IsNull Then _colsInfo = New ColumnsInfo(Me)
                    Return _colsInfo
                End Get
            End Property

            Public Overrides ReadOnly Property CoordSysString As String
                Get
                    ' Reads the coordinate system from the catalog table for this user name and
                    ' owner. The "CoordSys " prefix is returned even when no entry exists.
                    Return String.Format("CoordSys {0}", ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COORDINATESYSTEM FROM MAPINFO.MAPINFO_MAPCATALOG Where TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)), ""))
                End Get
            End Property

            Public Overrides ReadOnly Property Mappable As Boolean
                Get
                    If Not _mappable.HasValue Then
                        ' The cached flag is true when the catalog holds at least one entry for
                        ' this table and owner; a count that cannot be converted becomes -1 and
                        ' therefore false. MakeMappable and RemoveMappable reset the cache.
                        _mappable = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)), -1) > 0
                    End If
                    Return _mappable.GetValueOrDefault()
                End Get
            End Property

            Public ReadOnly Property MappableColumn As String
                Get
                    ' Because the cache test is for empty, a table without a catalog entry runs
                    ' this query again on every read.
                    If _mappableColumn.IsEmpty Then
                        _mappableColumn = ObjectExtensions.ConvertToString(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT SPATIALCOLUMN FROM MapInfo.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)), "")
                    End If
                    Return _mappableColumn
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String

            Public Overrides ReadOnly Property UserTableName As String
                Get
                    ' Base tables keep their plain name, while every other table gets the session
                    ' suffix. For example, Name "sel" with session "1234" gives "SEL_1234". The
                    ' choice is fixed at first read, and the name is uppercased on each return.
                    If _userTableName.IsEmpty Then
                        If DbDataGis.TableManager.IsBaseTable(Name) Then
                            _userTableName = Name
                        Else
                            _userTableName = String.Format("{0}_{1}", Name, DbDataGis.SessionId)
                        End If
                    End If
                    Return _userTableName.ToUpper()
                End Get
            End Property

            Public Overrides ReadOnly Property Open As Boolean
                Get
                    ' "Open" means that a table or view with this user name and schema currently
                    ' exists in the database; nothing is opened.
                    Return DbDataGis.DbObject.TableExists(UserTableName, Schema)
                End Get
            End Property

            Public Overrides ReadOnly Property Rows As IGisData.ITable.IRows
                Get
                    If _rowsInfo.IsNull Then _rowsInfo = New RowsInfo(Me, DbDataGis)
                    Return _rowsInfo
                End Get
            End Property

            Public Overrides ReadOnly Property Temporary As Boolean
                Get
                    ' The table counts as temporary only when its user name ends with this
                    ' session's suffix, and the result is cached after the first check.
                    If Not _temporary.HasValue Then _temporary = UserTableName.EndsWithIC(String.Format("_{0}", DbDataGis.SessionId))
                    Return _temporary.Value
                End Get
            End Property

            Public Overrides ReadOnly Property Schema As String
                Get
                    ' A constructor schema is preferred, then the TableManager's schema for the
                    ' name, then the database default schema. The result is uppercased to match
                    ' the uppercased catalog lookups.
                    If _schema.IsEmpty Then _schema = DbDataGis.TableManager.GetTableSchema(Name)
                    If _schema.IsEmpty Then _schema = DbDataGis.DbObject.DefaultSchema()
                    Return _schema.ToUpper()
                End Get
            End Property

            Public ReadOnly Property SchemaTable As DataTable
                Get
                    ' The schema table is loaded once per instance and also drives column count
                    ' and index-based column names.
                    If _dtSchema.IsNull Then _dtSchema = DbDataGis.DbObject.GetSchemaTable(UserTableName, Schema)
                    Return _dtSchema
                End Get
            End Property

            Public Overrides ReadOnly Property TableType As IGis.TableType
                Get
                    ' This returns Selection for every table, whatever its kind.
                    Return IGis.TableType.Selection
                End Get
            End Property

            Public Sub New(ByVal name As String, ByVal dataGis As Data)
                MyBase.New(dataGis)
                ' CheckName receives the session id, so names are checked against it before
                ' UserTableName adds the suffix.
                _Name = CheckName(name, DbDataGis.SessionId)
            End Sub

            Public Sub New(ByVal name As String, ByVal schema As String, ByVal dataGis As Data)
                Me.New(name, dataGis)
                _schema = schema
            End Sub

            Public Overrides Function Column(ByVal colName As String) As IGisData.ITable.IColumn
                ' There is a single cache slot. The cached Name is uppercase, so a lowercase or
                ' mixed-case request always builds a new ColumnInfo. An earlier instance is
                ' replaced, not changed.
                If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then
                    _colInfo = New ColumnInfo(Me, colName, DbDataGis)
                End If
                Return _colInfo
            End Function

            Public Overrides Function Column(ByVal index As Integer) As IGisData.ITable.IColumn
                ' Columns built by name have Index -1, so an index request after a name request
                ' always builds a new ColumnInfo.
                If _colInfo Is Nothing OrElse Not (_colInfo.Index = index) Then
                    _colInfo = New ColumnInfo(Me, index, DbDataGis)
                End If
                Return _colInfo
            End Function

            Public Overrides Function GetDataTable() As DataTable
                ' A start row of -2 means no ROWNUM limit. The overloads without a WHERE condition
                ' add the key column; the overload with a WHERE condition does not.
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
            ''' Builds and runs one SELECT for this table and then appends a RowId column numbered
            ''' 1..n. startRowId -2 reads all rows, -1 reads the schema only, and 0 reads the first
            ''' endRowId rows; any other value is rejected.
            ''' </summary>
            Public Overloads Function GetDataTable(ByVal startRowId As Integer, ByVal endRowId As Integer, ByVal colList As List(Of String), ByVal sqlWhere As String, ByRef addKeyCol As Boolean) As DataTable
                Dim lastRowId As Integer
                Dim colNames As New List(Of String)
                Dim hasKeyCol As Boolean
                Dim colStr As String
                Dim whereList As List(Of String)
                Dim sqlStmt As String
                Dim dt As DataTable
                Dim readOnlyResult As Boolean
                Dim rowIdCol As DataColumn

                If colList.IsNotEmpty() Then
                    Dim keyCol As String = PrimaryKeyColumn
                    For i = 0 To colList.Count - 1
                        ' Entries that contain a double quote are skipped. If every entry is
                        ' skipped, the method returns Nothing instead of a table.
                        If Not colList(i).Contains("""") Then
                            colNames.Add(HandleColumnName(colList(i)))
                            If colList(i).IsEqual(keyCol, True) Then hasKeyCol = True
                        End If
                    Next
                    If colNames.Count = 0 Then Return Nothing
                    ' When addKeyCol is set, the primary key is appended if the caller did not
                    ' request it, so saved rows can be matched. For example, {"NAME"} with key
                    ' "ID" gives "NAME,ID".
                    If Not hasKeyCol Then
                        If addKeyCol AndAlso keyCol.IsNotEmpty() Then colNames.Add(HandleColumnName(keyCol))
                    End If
                Else
                    colNames.Add("*")
                End If

                colStr = colNames.Join(",")
                whereList = New List(Of String)
                If sqlWhere.IsNotEmpty(True) Then whereList.Add(sqlWhere)

                ' With -1, a single row is fetched only to get the column types and is removed
                ' after loading. With 0 and endRowId 50, the condition becomes "ROWNUM <= 50".
                If startRowId = -1 Then
                    whereList.Add("ROWNUM = 1")
                ElseIf startRowId = 0 Then
                    whereList.Add(String.Format("ROWNUM <= {0}", endRowId))
                ElseIf Not startRowId = -2 Then
                    Throw New NotSupportedException("GetDataTable mit Startrowid = " & startRowId.ToString())
                End If

                ' All conditions are combined with AND into the reused sqlWhere variable. For
                ' example, "A=1" plus a limit of 50 gives " WHERE A=1 AND ROWNUM <= 50 ".
                If whereList.IsNotEmpty() Then sqlWhere = String.Format(" WHERE {0} ", whereList.ToArray().Join(" AND "))
                sqlStmt = String.Format("SELECT {0} FROM {1}{2}", colStr, NameSql, sqlWhere)

                Try
                    dt = DbDataGis.DbObject.GetDataTable(Name, sqlStmt, True)
                Catch ex As Exception
                    ' Only a failure whose inner exception is an ArgumentException is retried,
                    ' with the flag set to False, and that result is marked read-only; any other
                    ' error is rethrown.
                    If ex.InnerException?.GetType() Is GetType(ArgumentException) Then
                        dt = DbDataGis.DbObject.GetDataTable(Name, sqlStmt, False)
                        readOnlyResult = True
                    Else
                        Throw
                    End If
                End Try

                If startRowId = -1 Then
                    dt.Rows.Clear()
                    dt.AcceptChanges()
                End If

                ' RowId is an added integer column filled 1..n in the order of the fetched rows.
                ' For example, 3 rows get 1, 2, 3, and the auto-increment seed of 4 makes the next
                ' new row continue at 4.
                rowIdCol = New DataColumn() With {.ColumnName = DataGis.RowId, .DataType = GetType(Integer), .Caption = DataGis.RowId, .AllowDBNull = False}
                dt.Columns.Add(rowIdCol)
                For rowNr = 1 To dt.Rows.Count
                    dt.Rows(rowNr - 1)(DbDataGis.KeyColName) = rowNr
                Next
                lastRowId = dt.Rows.Count

                With dt.Columns(DbDataGis.KeyColName)
                    .DefaultValue = Nothing
                    .AutoIncrement = True
                    .AutoIncrementSeed = lastRowId + 1
                    .AutoIncrementStep = 1
                    .ReadOnly = True
                End With
                ' AcceptChanges marks the RowId values as unchanged, so SaveDataTable does not see
                ' them as edits.
                dt.AcceptChanges()

                ' Read-only tables and results of the fallback load are locked at the DefaultView
                ' level against adding, editing and deleting rows.
                If [ReadOnly] OrElse readOnlyResult Then
                    dt.DefaultView.AllowNew = False
                    dt.DefaultView.AllowEdit = False
                    dt.DefaultView.AllowDelete = False
                End If

                Return dt
            End Function

            Public Overrides Sub SaveDataTable(ByVal dt As DataTable)
                Dim tblName As String = dt.TableName
                ' OraDatabase.UpdateDataTable finds its target through the DataTable's name, so
                ' the name is set to the user table name for the call and restored in Finally even
                ' when the update throws.
                dt.TableName = UserTableName
                Try
                    DbDataGis.DbObject.UpdateDataTable(dt, Schema)
                Finally
                    dt.TableName = tblName
                End Try
            End Sub

            Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean
                Return DbDataGis.Execute(command, showErrMsg)
            End Function

            Public Overrides Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String
                Dim ret As String = DbDataGis.ExecuteScalar(command, showErrMsg)
                Return ret
            End Function

            Public Overrides Sub Close()
                ' Only session tables that still exist are dropped; a base table is never dropped
                ' by Close.
                If DbDataGis.DbObject.TableExists(UserTableName, Schema) Then
                    If Temporary Then Drop()
                End If
            End Sub

            Public Overrides Sub Drop()
                ' Tables and views need different DROP statements. Any other object type, or a
                ' missing object, is left untouched.
                Select Case DbDataGis.DbObject.GetTableType(UserTableName, Schema)
                    Case DbTableType.Table
                        DropTable()
                    Case DbTableType.View
                        DropView()
                End Select
            End Sub

            Private Sub DropTable()
                DbDataGis.DbObject.DropTable(UserTableName, Schema)
                ' The catalog and geometry metadata entries are removed as well, so no stale entry
                ' is left for the dropped table.
                RemoveMappable()
            End Sub

            Private Sub DropView()
                DbDataGis.DbObject.DropView(New DataTools.ViewInfo() With {.ViewName = UserTableName, .ViewSchema = Schema})
                RemoveMappable()
            End Sub

            Public Overrides Sub Export2Mdb(ByVal fileName As String, ByVal tblName As String)
                Dim accDb As New AccDatabase(New AccSettings(fileName))
                ' A missing target file is first created from the embedded empty database
                ' resource, so the export always has a file to write to.
                If Not IO.File.Exists(fileName) Then Resource.ExtractResource("Access2000.mdb", fileName)

                Dim oraTblName As String = UserTableName
                Dim tblInfo As ITableInfo = DbDataGis.DbObject.GetTableInfo(oraTblName, Schema)
                tblInfo.TableName = tblName

                ' Hidden columns, matched by lowercase name or by data type name, are removed from
                ' the structure before the target table is created, so they do not reach the
                ' exported file.
                Dim colInfos As List(Of IColumnInfo) = tblInfo.ColumnInfos.Where(Function(c) BaseDataGis.HiddenColumns.Contains(c.ColumnName.ToLower()) OrElse BaseDataGis.HiddenColumnsDataype.Contains(c.DataTypeFullName.ToLower())).ToList()
                If colInfos.IsNotNull() Then
                    For Each colInfo In colInfos
                        tblInfo.ColumnInfos.Remove(colInfo)
                    Next
                End If

                ' Decimal columns are redefined as Double with size and scale 0 in the target
                ' table.
                colInfos = tblInfo.ColumnInfos.Where(Function(c) c.DataTypeFullName = GetType(Decimal).FullName).ToList()
                If colInfos.IsNotNull() Then
                    For Each colInfo In colInfos
                        colInfo.DataTypeFullName = GetType(Double).FullName
                        colInfo.ColumnSize = 0
                        colInfo.ColumnDecimalPlaces = 0
                    Next
                End If

                accDb.CreateTable(tblInfo)
                Dim accDt As DataTable = accDb.GetDataTable(tblName)
                Dim oraDt As DataTable = Me.GetDataTable(tblInfo.ColumnInfos.Select(Function(c) c.ColumnName).ToList())
                oraDt = BaseDataGis.RemoveHiddenColumns(oraDt)

                ' MAPINFO_ID is inserted as the first column and numbered 1..n, so row values
                ' shift one position to the right.
                Dim idCol As New DataColumn() With {.ColumnName = "MAPINFO_ID", .AutoIncrement = True, .AllowDBNull = False}
                oraDt.Columns.Add(idCol)
                idCol.SetOrdinal(0)
                For i = 0 To oraDt.Rows.Count - 1
                    oraDt.Rows(i)(0) = i + 1
                Next
                oraDt.AcceptChanges()

                For Each oraRow As DataRow In oraDt.Rows
                    Dim accRow As DataRow = accDt.NewRow()
                    ' Values are copied by column position, so the target table's column order
                    ' must match oraDt's order, which starts with MAPINFO_ID.
                    For colNr = 0 To accDt.Columns.Count - 1
                        Dim typeName As String = accDt.Columns(colNr).DataType.FullName
                        If typeName = GetType(Decimal).FullName Then
                            ' For target columns typed Decimal, a NULL is left unset and any other
                            ' value is converted to Double, with 0.0 when conversion fails.
                            If Not oraRow(colNr).Equals(DBNull.Value) Then accRow(colNr) = ObjectExtensions.ConvertToDouble(oraRow(colNr), 0.0)
                        Else
                            accRow(colNr) = oraRow(colNr)
                        End If
                    Next
                    accDt.Rows.Add(accRow)
                Next

                accDb.UpdateDataTable(accDt)
            End Sub

            Public Overrides Function GetRawValue(ByVal colName As String, ByVal index As Integer) As Object
                Dim sqlStmt As String = ""

                ' The RowId needs no query: index 0 becomes "1" because RowId numbering starts at
                ' 1.
                If colName.IsEqual(DataGis.RowId, True) Then
                    Return (index + 1).ToString()
                Else
                    Try
                        Dim colO As IGisData.ITable.IColumn = Column(colName)
                        ' The row is read by its position in an unordered ROWNUM subquery. For
                        ' example, index 4 reads rnum = 5. A failing or empty result is written to
                        ' the protocol and returns Nothing.
                        sqlStmt = String.Format("SELECT {0} FROM (SELECT tbl.{1}, ROWNUM as rnum FROM {2} tbl) WHERE rnum = {3}", colO.NameSql, colName, NameSql, index + 1)
                        Return DbDataGis.DbObject.ExecuteScalar(sqlStmt).ToString()
                    Catch ex As Exception
                        Globals.Protocol.Write(New Exception(String.Format("Fehler im SQL {0}", sqlStmt.Highlight()), ex))
                    End Try
                    Return Nothing
                End If
            End Function

            Public Overrides Sub SaveAsAccess(ByVal mdbFile As String, ByVal tabFile As String)
                ' Any existing file is removed first, so Export2Mdb always starts from the fresh
                ' template.
                IO.File.Delete(mdbFile)
                Export2Mdb(mdbFile, tabFile)
            End Sub

            Public Overrides Sub DeleteAllRows()
                ' Every row of this table or view is deleted, and errors are rethrown because
                ' showErrMsg is True.
                DbDataGis.Execute(String.Format("DELETE FROM {0}", NameSql), True)
            End Sub

            ''' <summary>
            ''' Copies the base table's catalog entry and geometry metadata under this table's name
            ''' and owner. Existing entries for this table are removed first, so calling the method
            ''' twice does not create duplicates.
            ''' </summary>
            Public Overrides Function MakeMappable(ByVal baseTableName As String, ByVal baseTableSchema As String) As Boolean
                If UserTableName.Length > 32 Then Throw New ArgumentOutOfRangeException("baseTableName", "MakeMappable: Der Tabellenname darf nicht länger als 30 Zeichen sein! " & UserTableName)

                RemoveMappable()

                Dim result As Boolean
                Dim selectStmt As String

                If baseTableSchema.IsEmpty Then
                    ' When no schema is given, baseTableName is resolved through the TableManager
                    ' to its base table's physical name and schema before the catalog lookup.
                    Dim baseTabO As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(baseTableName, True)
                    baseTableName = baseTabO.UserTableName
                    baseTableSchema = baseTabO.Schema
                End If

                ' INSERT ... SELECT copies every catalog column, with only TABLENAME and OWNERNAME
                ' replaced by this table's values. A base table without a catalog entry therefore
                ' inserts nothing.
                selectStmt = String.Format("SELECT SPATIALTYPE,'{0}','{1}',SPATIALCOLUMN,DB_X_LL,DB_Y_LL,DB_X_UR,DB_Y_UR,VIEW_X_LL,VIEW_Y_LL,VIEW_X_UR,VIEW_Y_UR,COORDINATESYSTEM,SYMBOL,XCOLUMNNAME,YCOLUMNNAME,RENDITIONTYPE,RENDITIONCOLUMN,RENDITIONTABLE,NUMBER_ROWS FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{2}' AND OWNERNAME = '{3}'", UserTableName, Schema, baseTableName, baseTableSchema)
                result = ObjectExtensions.ConvertToInt(DbDataGis.Execute(String.Format("INSERT INTO MAPINFO.MAPINFO_MAPCATALOG (SPATIALTYPE,TABLENAME,OWNERNAME,SPATIALCOLUMN,DB_X_LL,DB_Y_LL,DB_X_UR,DB_Y_UR,VIEW_X_LL,VIEW_Y_LL,VIEW_X_UR,VIEW_Y_UR,COORDINATESYSTEM,SYMBOL,XCOLUMNNAME,YCOLUMNNAME,RENDITIONTYPE,RENDITIONCOLUMN,RENDITIONTABLE,NUMBER_ROWS) ({0})", selectStmt), True), -1) > 0

                ' In the connected user's own schema, the geometry metadata goes into
                ' USER_SDO_GEOM_METADATA, which takes no OWNER; for other schemas, the owner is
                ' written explicitly.
                If Schema.IsEqual(DbDataGis.DbObject.DbSet.UserName, True) Then
                    DbDataGis.Execute(String.Format("Insert into USER_SDO_GEOM_METADATA (TABLE_NAME, COLUMN_NAME, DIMINFO, SRID) (select '{0}', COLUMN_NAME, DIMINFO, SRID from ALL_SDO_GEOM_METADATA where TABLE_NAME = '{1}' AND OWNER = '{2}')", UserTableName, baseTableName, baseTableSchema), True)
                Else
                    DbDataGis.Execute(String.Format("Insert into ALL_SDO_GEOM_METADATA (TABLE_NAME, COLUMN_NAME, DIMINFO, SRID, OWNER) (select '{0}', COLUMN_NAME, DIMINFO, SRID, '{1}' from ALL_SDO_GEOM_METADATA where TABLE_NAME = '{2}' AND OWNER = '{3}')", UserTableName, Schema, baseTableName, baseTableSchema), True)
                End If

                ' Both cached catalog values are reset, so Mappable and MappableColumn read the
                ' new entry next time.
                _mappable = Nothing
                _mappableColumn = ""
                Return result
            End Function

            Public Overrides Function RemoveMappable() As Boolean
                ' Each DELETE runs only when the COUNT(*) check finds a matching row, and the
                ' method returns True in every case.
                If ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema)), -1) > 0 Then
                    DbDataGis.Execute(String.Format("DELETE FROM MAPINFO.MAPINFO_MAPCATALOG WHERE TABLENAME = '{0}' AND OWNERNAME = '{1}'", UserTableName, Schema), True)
                End If

                If ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM ALL_SDO_GEOM_METADATA WHERE TABLE_NAME = '{0}' AND OWNER = '{1}'", UserTableName, Schema)), -1) > 0 Then
                    If Schema.IsEqual(DbDataGis.DbObject.DbSet.UserName, True) Then
                        DbDataGis.Execute(String.Format("DELETE FROM USER_SDO_GEOM_METADATA WHERE TABLE_NAME = '{0}'", UserTableName), True)
                    Else
                        DbDataGis.Execute(String.Format("DELETE FROM ALL_SDO_GEOM_METADATA WHERE TABLE_NAME = '{0}' AND OWNER = '{1}'", UserTableName, Schema), True)
                    End If
                End If

                _mappable = Nothing
                _mappableColumn = ""
                Return True
            End Function

            Public Overrides Function TableExists(ByVal params As IGisData.ITable.TableParams) As Boolean
                ' This checks the table described by params, not this instance.
                Return DbDataGis.DbObject.TableExists(params.Name, params.DbmsSchema)
            End Function

            Private ReadOnly Property PrimaryKeyColumNames As List(Of String)
                Get
                    If _primaryKeyColumNames Is Nothing Then
                        ' Primary key names come from the base table, so a view or temporary table
                        ' reports its base table's key, and the result is cached for the life of
                        ' this instance.
                        _primaryKeyColumNames = DbDataGis.DbObject.GetPrimaryKeyColumnNames(BaseTable.Name, BaseTable.Schema)
                    End If
                    Return _primaryKeyColumNames
                End Get
            End Property

            Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of IGisData.ITable.IColumn)
                Get
                    If _primaryKeyColumns Is Nothing Then
                        ' Each key name becomes a ColumnInfo bound to this table, so its NameSql
                        ' and FullNameSql refer to this table, not to the base.
                        _primaryKeyColumns = PrimaryKeyColumNames.Select(Function(pk) New ColumnInfo(Me, pk, DbDataGis)).Cast(Of IGisData.ITable.IColumn)().ToList()
                    End If
                    Return _primaryKeyColumns
                End Get
            End Property

            Public Overrides ReadOnly Property PrimaryKeyColumn As String
                Get
                    ' The first key column is used, or "" when none exists. An empty result is
                    ' looked up again on later reads, but the name list itself stays cached.
                    If _primaryKeyColumn.IsNullOrEmpty() Then
                        Dim firstPk As String = PrimaryKeyColumNames.FirstOrDefault()
                        _primaryKeyColumn = If(firstPk.IsNotNull(), firstPk, "")
                    End If
                    Return _primaryKeyColumn
                End Get
            End Property

            Public ReadOnly Property PrimaryKeyName As String
                Get
                    If _primaryKeyName.IsNull() Then
                        ' Exactly one key column is required: none raises a user warning and
                        ' several raise NotSupportedException, and only a successful result is
                        ' cached.
                        If PrimaryKeyColumns.Count = 0 Then Throw New [Error].WarningException(String.Format("Die Tabelle {0} hat keinen Primärschlüssel!", Name.Highlight()))
                        If PrimaryKeyColumns.Count > 1 Then Throw New NotSupportedException("Zusammengesetzte Primärschlüssel werden nicht unterstützt!")
                        _primaryKeyName = PrimaryKeyColumns.First().Name
                    End If
                    Return _primaryKeyName
                End Get
            End Property

            Private ReadOnly Property DbDataGis As Data
                Get
                    Return CType(DataGis, Data)
                End Get
            End Property

            Private Function HandleColumnName(ByVal val As String) As String
                Return val
            End Function

            Public Overrides Function HandleQuotes(ByVal val As String) As String
                Return DbDataGis.HandleQuotes(val)
            End Function

            ''' <summary>
            ''' Every double quote becomes a single quote. For example, a = "x" becomes a = 'x'.
            ''' </summary>
            Public Overrides Function ReplaceQuotes(ByVal sql As String) As String
                Return sql.Replace(""""c, "'"c)
            End Function

            Public Overrides Function GetExpression(ByVal expression As DbExpression, ByVal ParamArray arguments() As String) As String
                Return DbDataGis.GetExpression(expression, arguments)
            End Function

#Region " - - - - -  ColumnInfo - - - - - "

            ''' <summary>
            ''' Column metadata and column-wide updates. Most properties query the Oracle dictionary
            ''' or the catalog on every read without caching, and size and scale are read from the
            ''' base table, not from this view.
            ''' </summary>
            Private Class ColumnInfo
                Inherits BaseDataGis.BaseTableInfo.BaseColumnInfo

                Private _name As String

                ''' <summary>
                ''' A view with this name is rebuilt by CreateTmpPrepareTable for each
                ''' PrepareFunctionValue call.
                ''' </summary>
                Private ReadOnly Property TmpPrepareTableName As String
                    Get
                        Return String.Format("tmpGetFunctionValue_{0}", DbDataGis.SessionId)
                    End Get
                End Property

                Public Overrides ReadOnly Property Caption As String
                    Get
                        Throw New NotImplementedException("ColumnInfo Caption")
                    End Get
                End Property

                Public Overrides ReadOnly Property DataTyp As gidt
                    Get
                        ' The type is looked up in the database on every read and mapped to the
                        ' column type enum.
                        Dim dataType As String = DbDataGis.DbObject.GetColumnDataType(Table.UserTableName, Name, Table.Schema)
                        Return GetColDataTypeMapping(dataType)
                    End Get
                End Property

                Public Overrides ReadOnly Property DecPlaces As Integer
                    Get
                        Dim places As Integer = 0
                        ' Only Decimal columns query the scale; other types return 0, and a NULL
                        ' or unconvertible scale returns -1.
                        If DataTyp = gidt.Decimal Then
                            Dim baseTabO As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
                            Dim sqlStmt As String = String.Format("SELECT DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = '{0}' AND OWNER = '{1}' AND COLUMN_NAME = '{2}'", baseTabO.UserTableName, baseTabO.Schema, Name)
                            places = ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sqlStmt), -1)
                        End If
                        Return places
                    End Get
                End Property

                Public Overrides ReadOnly Property Exists As Boolean
                    Get
                        Dim tblInfo As ITableInfo = DbDataGis.DbObject.GetTableInfo(Table.UserTableName, Table.Schema)
                        ' The column name is matched without regard to case against the table's
                        ' current column list.
                        Return tblInfo.ColumnInfos.Any(Function(colInfo) colInfo.ColumnName.IsEqual(Name, True))
                    End Get
                End Property

                Public Overrides ReadOnly Property Index As Integer

                Public Overrides ReadOnly Property IsIndexed As Boolean
                    Get
                        Throw New NotImplementedException("ColumnInfo Index")
                    End Get
                End Property

                Public Overrides ReadOnly Property Name As String
                    Get
                        If _name.IsNull() Then
                            ' For columns built by index, the name comes from the schema table row
                            ' at that index, and it is uppercased on each read.
                            _name = DataTools.GetTrimmedRecValueS(DbTableInfo.SchemaTable.Rows(Index), "ColumnName")
                        End If
                        Return _name.ToUpper()
                    End Get
                End Property

                Public Overrides ReadOnly Property NameSql As String
                    Get
                        Return DbDataGis.HandleColumnName(Name)
                    End Get
                End Property

                Public Overrides ReadOnly Property FullNameSql As String
                    Get
                        ' Qualifies the column with the table name, for use in joins where the
                        ' same column name appears on both sides.
                        Return String.Format("{0}.{1}", Table.NameSql, NameSql)
                    End Get
                End Property

                Public Overrides ReadOnly Property Width As Integer
                    Get
                        Dim lengthCol As String
                        ' Text columns report DATA_LENGTH and all others DATA_PRECISION, both read
                        ' from the base table; a NULL value yields -1.
                        Select Case DataTyp
                            Case gidt.Text
                                lengthCol = "DATA_LENGTH"
                            Case Else
                                lengthCol = "DATA_PRECISION"
                        End Select
                        Dim baseTabO As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
                        Dim sqlStmt As String = String.Format("SELECT {0} FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = '{1}' AND OWNER = '{2}' AND COLUMN_NAME = '{3}'", lengthCol, baseTabO.UserTableName, baseTabO.Schema, Name)
                        Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(sqlStmt), -1)
                    End Get
                End Property

                Private ReadOnly Property DbDataGis As Data
                    Get
                        Return CType(Me.BaseDataGis, Data)
                    End Get
                End Property

                Private ReadOnly Property DbTableInfo As TableInfo
                    Get
                        Return CType(BaseTableInfo, TableInfo)
                    End Get
                End Property

                Public Sub New(ByVal table As TableInfo, ByVal dataGis As Data)
                    MyBase.New(table, dataGis)
                End Sub

                Public Sub New(ByVal table As TableInfo, ByVal name As String, ByVal dataGis As Data)
                    MyBase.New(table, dataGis)
                    _name = name
                    ' Index -1 marks a column built by name, which Column(index) uses to tell the
                    ' cached instance apart.
                    _Index = -1
                End Sub

                Public Sub New(ByVal table As TableInfo, ByVal index As Integer, ByVal dataGis As Data)
                    MyBase.New(table, dataGis)
                    _Index = index
                End Sub

                Public Overrides Function ExecuteScalarAggregateDouble(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Double
                    ' The result is parsed from its string form in the current culture, so a NULL
                    ' aggregate, as over an empty table, makes Parse throw.
                    Return Double.Parse(ExecuteScalarAggregateObject(funktion).ToString())
                End Function

                Public Overrides Function ExecuteScalarAggregateInteger(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Integer
                    Return Integer.Parse(ExecuteScalarAggregateObject(funktion).ToString())
                End Function

                Public Overrides Function ExecuteScalarAggregateLong(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Long
                    Return Long.Parse(ExecuteScalarAggregateObject(funktion).ToString())
                End Function

                Public Overrides Function ExecuteScalarAggregateString(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As String
                    Return ExecuteScalarAggregateObject(funktion).ToString()
                End Function

                Private Function ExecuteScalarAggregateObject(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Object
                    ' The enum member's name is placed directly as the SQL function name around
                    ' this column.
                    Return DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT {0}({1}) FROM {2}", funktion.ToString(), NameSql, Table.NameSql))
                End Function

                Private Function CreateTmpPrepareTable() As IGisData.ITable
                    Return CreateTmpPrepareTable(Table.UserTableName)
                End Function

                Private Function CreateTmpPrepareTable(ByVal tblName As String) As IGisData.ITable
                    Dim tmpTabO As IGisData.ITable = DbDataGis.Table(TmpPrepareTableName)
                    Dim srcTabO As IGisData.ITable = DbDataGis.Table(tblName)
                    ' Creates a view over the given table under the session-specific prepare name,
                    ' so value preparation never touches the source name itself.
                    DbDataGis.DbObject.CreateView(New DataTools.ViewInfo() With {
                                                      .ViewName = tmpTabO.UserTableName,
                                                      .ViewSchema = tmpTabO.Schema,
                                                      .ViewSQL = String.Format("SELECT * FROM {0}", srcTabO.NameSql)
                                                  })
                    Return tmpTabO
                End Function

                Public Overrides Function PrepareFunctionValue(ByVal fkt As String) As String
                    Dim tmpTabO As IGisData.ITable = CreateTmpPrepareTable()
                    ' Sets this column to fkt for all rows of the prepare view. Which rows of the
                    ' underlying table change follows Oracle's rules for updatable views.
                    DbDataGis.Execute(String.Format("UPDATE {0} SET {1} = {2}", tmpTabO.NameSql, NameSql, fkt), True)
                    Return tmpTabO.Name
                End Function

                Public Overrides Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As LinkInfo) As String
                    Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
                End Function

                Public Overrides Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As LinkInfo, ByVal dynamic As Boolean) As String
                    ' The scalar subquery must return at most one row, or Oracle raises an error.
                    ' The prepare view is closed afterwards, and Close drops it because its name
                    ' carries the session suffix.
                    Dim tmpTabO As IGisData.ITable = CreateTmpPrepareTable(GetTableName(fromTableName))
                    DbDataGis.Execute(String.Format("UPDATE {0} SET {1} = (SELECT {2} FROM {3})", Table.NameSql, NameSql, fkt, tmpTabO.NameSql), True)
                    tmpTabO.Close()
                    Return Table.Name
                End Function

                Public Overrides Sub UpdateWithFunction(ByVal fkt As String)
                    Dim baseTabO As IGisData.ITable = DbDataGis.TableManager.GetBaseTable(Table.Name, True)
                    Dim pkColO As IGisData.ITable.IColumn = Table.Column(DbTableInfo.PrimaryKeyName)
                    ' Writes to the base table, restricted to the rows whose single primary key
                    ' appears in this table, so a view or temporary table can be used to update
                    ' its base.
                    Dim sqlStmt As String = String.Format("UPDATE {0} SET {1} = {2} WHERE {3} IN (SELECT {4} FROM {5})", baseTabO.NameSql, NameSql, fkt, pkColO.NameSql, pkColO.NameSql, Table.NameSql)
                    DbDataGis.Execute(sqlStmt, True)
                End Sub

                Public Overrides Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As LinkInfo)
                    ' Names are compared exactly, and only an identical name uses the
                    ' key-restricted update on the base table.
                    If fromTableName = Table.Name Then
                        UpdateWithFunction(fkt)
                    Else
                        UpdateWithFunction(fkt, fromTableName, linkInfos, False)
                    End If
                End Sub

                Public Overrides Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As LinkInfo, ByVal dynamic As Boolean)
                    Dim fromTabO As IGisData.ITable = DbDataGis.Table(fromTableName)
                    ' All rows of this table receive the single value of the subquery over
                    ' fromTableName.
                    Dim sqlStmt As String = String.Format("UPDATE {0} SET {1} = (SELECT {2} FROM {3})", Table.NameSql, NameSql, fkt, fromTabO.NameSql)
                    DbDataGis.Execute(sqlStmt, True)
                End Sub

                Public Overrides Sub UpdateWithValue(ByVal value As String)
                    ' Dates become NULL when empty and are quoted otherwise; Text is always
                    ' quoted; Float and Decimal are written with the invariant culture, so 2.5
                    ' becomes "2.5". Any other type is used unchanged as SQL.
                    Select Case DataTyp
                        Case gidt.Date
                            If value.IsEmpty Then
                                value = "NULL"
                            Else
                                value = DbDataGis.DbObject.Hq(value)
                            End If
                        Case gidt.Text
                            value = DbDataGis.DbObject.Hq(value)
                        Case gidt.Float
                            value = ObjectExtensions.ConvertTo(Of Double)(value).ToString("G", Globalization.NumberFormatInfo.InvariantInfo)
                        Case gidt.Decimal
                            value = ObjectExtensions.ConvertTo(Of Decimal)(value).ToString("G", Globalization.NumberFormatInfo.InvariantInfo)
                    End Select
                    DbDataGis.Execute(String.Format("UPDATE {0} SET {1} = {2}", Table.NameSql, NameSql, value), True)
                End Sub

                Public Overrides Sub UpdateWithTableColumn(ByVal fromSelTableName As String, ByVal linkInfos() As LinkInfo)
                    Throw New NotImplementedException("UpdateWithTableColumn ist für Oracle nicht implementiert")
                End Sub

                Public Overrides Function GetAutoValue() As String
                    Try
                        ' Returns MAX plus one, so a maximum of 41 gives "42". A NULL or
                        ' unconvertible maximum counts as 0 and gives "1". A failing query gives
                        ' "1" for numeric types and "" otherwise.
                        Return (ObjectExtensions.ConvertToInt(DbDataGis.ExecuteScalar(GetAggregateSql(DbExpression.Max), True), 0) + 1).ToString()
                    Catch ex As Exception
                        Select Case DataTyp
                            Case gidt.SmallInt, gidt.Integer, gidt.Float
                                Return "1"
                            Case Else
                                Return ""
                        End Select
                    End Try
                End Function

                Public Overrides Function GetValueList() As ArrayList
                    Dim valueList As ArrayList
                    ' Distinct non-null values are returned sorted. An empty result returns
                    ' Nothing, not an empty list.
                    Dim dt As DataTable = DbDataGis.DbObject.GetDataTable(Table.UserTableName, String.Format("SELECT DISTINCT {0} FROM {1} WHERE NOT {2} IS NULL", NameSql, Table.NameSql, NameSql), True)
                    Dim rowCount As Integer = dt.Rows.Count

                    If rowCount > 0 Then
                        valueList = New ArrayList(rowCount - 1)
                        For Each dr In dt.AsEnumerable()
                            valueList.Add(dr(0))
                        Next
                        valueList.Sort()
                    Else
                        valueList = Nothing
                    End If

                    Return valueList
                End Function

                Public Overrides Function GetMaxValue() As String
                    Return DbDataGis.ExecuteScalar(GetAggregateSql(DbExpression.Max), True)
                End Function

                Public Overrides Function GetMinValue() As String
                    Return DbDataGis.ExecuteScalar(GetAggregateSql(DbExpression.Min), True)
                End Function

                Private Function GetAggregateSql(ByVal aggregateFunction As DbExpression) As String
                    ' The MIN or MAX expression comes from the table's GetExpression, which is the
                    ' OraDatabase expression builder.
                    Return String.Format("SELECT {0} FROM {1}", Table.GetExpression(aggregateFunction, GetColumnQueryForMinMax()), Table.NameSql)
                End Function

                Private Function GetColumnQueryForMinMax() As String
                    If DataTyp = gidt.Text Then
                        ' Text values are reduced to their digits before the cast. For example,
                        ' "A12": the inner TRANSLATE gives "A ", the outer TRANSLATE gives " 12",
                        ' TRIM gives "12", and the cast gives 12.
                        Return String.Format("CAST(TRIM(TRANSLATE({0},TRANSLATE({1}, '1234567890 ', ' ' ), ' ')) AS INT)", NameSql, NameSql)
                    Else
                        Return NameSql
                    End If
                End Function

                Private Function GetTableName(ByVal tblName As String) As String
                    ' The TableInfo is built without a schema, so the name resolves with the
                    ' session suffix unless it is a registered base table.
                    Dim tabO As New TableInfo(tblName, DbDataGis)
                    Return If(tabO.IsNotNull(), tabO.UserTableName, "")
                End Function

            End Class

#End Region

#Region " - - - - -  ColumnsInfo - - - - - "

            ''' <summary>
            ''' Column listing for one TableInfo, based on that table's cached schema table.
            ''' </summary>
            Protected Class ColumnsInfo
                Inherits BaseDataGis.BaseTableInfo.BaseColumnsInfo

                Private _table As TableInfo

                Public Sub New(ByVal table As TableInfo)
                    _table = table
                End Sub

                Public Overrides ReadOnly Property Count As Integer
                    Get
                        ' The count is the number of rows in the table's schema table, which is
                        ' loaded once per TableInfo.
                        Return _table.SchemaTable.Rows.Count
                    End Get
                End Property

                Public Overrides Sub Add(ByVal colName As String, ByVal dataType As gidt, ByVal width As Integer, ByVal decimalplaces As Integer, ByVal showMsg As Boolean)
                    Throw New NotImplementedException("ColumnInfo Add")
                End Sub

                Public Overrides Function GetList() As List(Of String)
                    Dim colNames As New List(Of String)
                    For i = 0 To Count - 1
                        Dim colO As IGisData.ITable.IColumn = _table.Column(i)
                        ' Hidden columns, matched by lowercase name, and columns typed Object are
                        ' left out. Each index builds a new ColumnInfo whose type is looked up in
                        ' the database, so the list costs one query per column.
                        If Not BaseDataGis.HiddenColumns.Contains(colO.Name.ToLower()) AndAlso Not (colO.DataTyp = gidt.Object) Then
                            colNames.Add(colO.Name)
                        End If
                    Next
                    Return colNames
                End Function
            End Class

#End Region

#Region " - - - - -  RowsInfo - - - - - "

            Protected Class RowsInfo
                Inherits BaseDataGis.BaseTableInfo.BaseRowsInfo

                Public Sub New(ByVal table As TableInfo, ByVal dataGis As Data)
                    _Table = table
                    _DbDataGis = dataGis
                End Sub

                Public Overrides ReadOnly Property Count As Integer
                    Get
                        ' Counts rows live with COUNT(*), and an unconvertible result yields -1.
                        Return ObjectExtensions.ConvertToInt(DbDataGis.DbObject.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0}", Table.NameSql)), -1)
                    End Get
                End Property

                Public Overrides ReadOnly Property Table As IGisData.ITable

                Private ReadOnly Property DbDataGis As Data

                Public Overrides Sub Add(ByVal selectNewRecord As Boolean)
                    Throw New NotImplementedException("Add")
                End Sub
            End Class

#End Region

        End Class

#End Region

    End Class

End Namespace
