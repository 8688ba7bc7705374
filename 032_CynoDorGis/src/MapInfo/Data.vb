' Wraps a MapInfo session as a table and data layer. Almost every operation is built as MapBasic
' command text and sent through the shared Common helper: MiDo runs statements and MiEval
' evaluates expressions. MapInfo query tables hold the intermediate results. Data hands out
' TableInfo wrappers by name, and each TableInfo lazily builds its ColumnsInfo, RowsInfo and one
' cached ColumnInfo. Reading runs from a MapInfo table through GetDataTable into an ADO.NET
' DataTable, and writing runs back through SaveDataTable, which turns row states into UPDATE,
' DELETE and INSERT text before it commits or rolls back. Many methods reuse fixed scratch table
' and variable names such as tmpGT, tmpRowCount and tmpObjectlinkVariable, so such calls must not
' interleave, and each one closes or undims its own scratch objects.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports CynoDor.Contracts.Gis.IGisData
Imports CynoDor.Data
Imports CynoDor.Extensions
Imports CynoDor.Res
Imports System.Globalization
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Data.Oracle
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.Data.SQLite
Imports CynoDor.Data.SQLite.DataTypes
Imports CynoDor.Data.SqlServer
Imports System.Threading
Imports System.IO
Imports CynoDor.Data.Access
Imports CynoDor.Shared.Error
Imports CynoDor.Contracts.Gis

Namespace MapInfo
Partial Public Class Data
    Inherits BaseDataGis

    ''' <summary>
    ''' Used only by GetCentroid and GetSize to turn MiEval text into Double values. It starts from
    ''' the culture-independent NumberFormatInfo defaults and changes only the group separator, so
    ''' the parsing does not depend on the thread's current culture.
    ''' </summary>
    Private ReadOnly _MiNumberFormat As New NumberFormatInfo() With {.NumberGroupSeparator = "."}

    Private ReadOnly Property MiNumberFormat As NumberFormatInfo
        Get
            Return _MiNumberFormat
        End Get
    End Property

    ''' <summary>
    ''' The key column is the RowId pseudo-column. GetDataTable appends it as an Int32 column, and
    ''' the save helpers use it to address rows in their WHERE clauses. It is also why several
    ''' ColumnInfo members special-case this name instead of asking MapInfo.
    ''' </summary>
    Public Overrides ReadOnly Property KeyColName() As String
        Get
            KeyColName = RowId
        End Get
    End Property

    ''' <summary>
    ''' Created on first access and then kept, so every caller shares one SelectionInfo bound to
    ''' this Data instance.
    ''' </summary>
    Public Overrides ReadOnly Property Selection() As ISelection
        Get
            If _selInfo Is Nothing Then _selInfo = New SelectionInfo(Me)
            Return _selInfo
        End Get
    End Property

    ''' <summary>
    ''' Each name goes through Table(s), which replaces the cached TableInfo whenever the name
    ''' changes. GetDataTable() then reads all rows of that table, and the tool adds each result to
    ''' the new DataSet.
    ''' </summary>
    Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet
        Dim dstRes = New DataSet()
        For Each dt In From s As String In lstTables Select Table(s).GetDataTable()
            Global.CynoDor.Data.ADO.Tools.AddDataTable(dt, dstRes)
        Next
        GetDataSet = dstRes
    End Function

    ''' <summary>
    ''' The numeric value of the GisType enum member, so it always matches GisType.
    ''' </summary>
    Public Overrides ReadOnly Property GisId As Integer
        Get
            Return CInt(GisType)
        End Get
    End Property

    Public Overrides ReadOnly Property GisType As IGis.GisType
        Get
            Return IGis.GisType.MapInfo
        End Get
    End Property

    Private ReadOnly Property MiCommonGis() As Common
        Get
            Return _MiCommonGis
        End Get
    End Property

    ''' <summary>
    ''' The single Common instance behind MiDo, MiEval, Execute and the error properties.
    ''' LastErrorCode and LastErrorMessage therefore reflect the most recent command sent by any
    ''' method of this instance.
    ''' </summary>
    Private ReadOnly _MiCommonGis As New Common

    Public ReadOnly Property LastErrorCode As Integer
        Get
            LastErrorCode = MiCommonGis.LastErrorCode
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage As String
        Get
            LastErrorMessage = MiCommonGis.LastErrorMessage
        End Get
    End Property

    Public Function GetLastException(cmd As String, ex As Exception) As Exception
        Return MiCommonGis.GetLastException(cmd, ex)
    End Function

    ''' <summary>
    ''' The one-argument overload passes True, so a failing command shows its message through
    ''' Common. Pass showMsg False for best-effort commands such as Undim or Close of a table that
    ''' may not exist.
    ''' </summary>
    Public Function MiDo(ByVal kom As String) As Boolean
        Return MiCommonGis.MiDo(kom, True)
    End Function

    Public Function MiDo(ByVal kom As String, showMsg As Boolean) As Boolean
        Return MiCommonGis.MiDo(kom, showMsg)
    End Function

    ''' <summary>
    ''' Used after SELECTs that read from Selection, so the query table MapInfo keeps for the
    ''' selection does not linger.
    ''' </summary>
    Private Sub CloseQueryTab()
        MiCommonGis.CloseQueryTab()
    End Sub

    ''' <summary>
    ''' Returns the evaluated MapBasic expression as text. Callers convert it themselves (ConvertTo,
    ''' CInt, Integer.Parse), so numbers arrive in MapInfo's own format.
    ''' </summary>
    Public Function MiEval(ByVal kom As String) As String
        Return MiCommonGis.MiEval(kom, True)
    End Function

    Public Function MiEval(ByVal kom As String, showErrMsg As Boolean) As String
        Return MiCommonGis.MiEval(kom, showErrMsg)
    End Function

    ''' <summary>
    ''' Gives direct COM access to tables, fields and rows, bypassing command text. Open,
    ''' CreateDataTable and GetRawValue use it for metadata and values that are awkward to get
    ''' through MiEval.
    ''' </summary>
    Private Function MiMapGen() As Global.MapInfo.Interop.DMIMapGen
        Return CType(MiCommonGis.GetMI.MIMapGen, Global.MapInfo.Interop.DMIMapGen)
    End Function

    ''' <summary>
    ''' Read straight from the MapInfo object rather than from Common. RunUpdateCommand subtracts
    ''' 1000 from this value before matching its retry and error codes.
    ''' </summary>
    Private Function MiLastErrorCode() As Integer
        Return MiCommonGis.GetMI.LastErrorCode
    End Function

#Region "Common"
    ''' <summary>
    ''' Delegates to Common. TableInfo.Execute routes back here, so commands from both levels share
    ''' the same error state.
    ''' </summary>
    Public Overrides Function Execute(ByVal command As String, Optional showErrMsg As Boolean = True) As Boolean
        Execute = MiCommonGis.Execute(command, showErrMsg)
    End Function

    Public Overrides Function ExecuteScalar(ByVal command As String, Optional showErrMsg As Boolean = True) As String
        ExecuteScalar = MiCommonGis.ExecuteScalar(command, showErrMsg)
    End Function

    ''' <summary>
    ''' Every string literal or file path embedded in the command text in this class goes through
    ''' here. Values built without it, such as numbers or column names, are inserted verbatim.
    ''' </summary>
    Public Overrides Function HandleQuotes(ByVal val As String) As String
        HandleQuotes = MiCommonGis.HandleQuotes(val)
    End Function
#End Region

#Region "Table Functions"
    ''' <summary>
    ''' Caches only the most recent TableInfo. A request for a different name, compared
    ''' case-sensitively, builds a new wrapper and drops the old one together with its column and
    ''' row caches. Repeated calls with the same name return the same object, so its cached
    ''' ColumnInfo is shared between callers.
    ''' </summary>
    Public Overrides Function Table(name As String) As ITable
        If _tblInfo Is Nothing OrElse _tblInfo.Name <> name Then
            _tblInfo = New TableInfo(name, Me)
        End If
        Return _tblInfo
    End Function

    ''' <summary>
    ''' MapInfo tables have no schema, so the schema argument plays no part and the lookup is by
    ''' name alone.
    ''' </summary>
    Public Overrides Function Table(name As String, schema As String) As ITable
        Return Table(name)
    End Function

    ''' <summary>
    ''' Convenience for callers that need TableInfo-only members such as TabType or
    ''' RunUpdateCommand.
    ''' </summary>
    Public Function TableMi(tblName As String) As TableInfo
        TableMi = Table(tblName).ToMiTable
    End Function

    ''' <summary>
    ''' Erzeugt eine neu TAB-Relation.
    ''' </summary>
    ''' <param name="dt">Das Datatable-Objekt für die Tabellenstruktur und die Daten</param>
    ''' <param name="tableParams">Optionale Parameter zum Öffnen der Tabelle</param>
    Public Sub AddTable(dt As DataTable, Optional tableParams As ITable.TableParams = Nothing)
        ' A DataTable that is Nothing or has no columns is ignored without error. Without an
        ' explicit path, the file goes to TempPath as <TableName>.tab and an existing file there
        ' is overwritten by Create Table.
        If dt IsNot Nothing AndAlso dt.Columns.Count <> 0 Then
            Dim tableName = dt.TableName
            Dim tabPath As String = If(tableParams.Path.IsNotEmpty(), tableParams.Path, Path.Combine(TempPath, $"{tableName}.tab"))
            Dim createCols = New List(Of String)()
            For Each col As DataColumn In dt.Columns
                Dim colCreate As String

                ' Maps .NET column types to MapInfo column types. A String column keeps its
                ' MaxLength when positive, otherwise it gets Char(30), so MaxLength -1 gives
                ' Char(30) and MaxLength 50 gives Char(50). Any type not listed, such as Decimal,
                ' Short or Long, also becomes Char(30).
                If col.DataType Is GetType(String) Then
                    colCreate = $"{"Char"}({If(col.MaxLength > 0, col.MaxLength, 30)})"
                ElseIf col.DataType Is GetType(Integer) Then
                    colCreate = "Integer"
                ElseIf col.DataType Is GetType(Double) Then
                    colCreate = "Float"
                ElseIf col.DataType Is GetType(Boolean) Then
                    colCreate = "Logical"
                ElseIf col.DataType Is GetType(Date) Then
                    colCreate = "Date"
                Else
                    colCreate = $"{"Char"}(30)"
                End If

                createCols.Add($"{col.ColumnName} {colCreate}")
            Next

            ' Closes any open table with this name first, so that Create Table and the later Open
            ' Table under the same alias do not clash with it.
            Table(tableName).Close()
            Execute($"Create Table {tableName} ({createCols.Join(", ")}) File {HandleQuotes(tabPath)}")
            ' Clone copies only the structure. Each surviving row is added again from its
            ' ItemArray, so every row ends up in state Added and SaveDataTable turns all of them
            ' into INSERTs. Deleted rows are skipped because reading ItemArray of a deleted row
            ' throws.
            Dim dtRows As DataTable = dt.Clone()
            For Each dr As DataRow In dt.Rows
                If dr.RowState <> DataRowState.Deleted Then dtRows.Rows.Add(dr.ItemArray)
            Next
            ' SaveDataTable needs the table to be open and writable. Create Table has just left it
            ' open under tableName.
            Table(tableName).SaveDataTable(dtRows)
            ' Marks the caller's table as saved, so its pending changes are not sent again by a
            ' later SaveDataTable.
            dt.AcceptChanges()
            Table(tableName).Close()

            'Tabelle wieder öffnen
            Dim readonly_ As String = ""
            Dim hide_ As String = ""
            ' A DataTable whose DefaultView forbids editing, which GetDataTable sets up for
            ' read-only sources, is reopened ReadOnly even when tableParams does not ask for it.
            If Not dt.DefaultView.AllowEdit OrElse tableParams.ReadOnly Then readonly_ = "ReadOnly"
            If tableParams.Hide Then hide_ = "Hide"
            Execute($"Open Table {HandleQuotes(tabPath)} As {tableName} {hide_} {readonly_}")
        End If
    End Sub

    ''' <summary>
    ''' Records a table name and group in the gmTempTable registry table, but only while that table
    ''' is open. Otherwise nothing is recorded and no error is raised.
    ''' </summary>
    Private Sub AddToTempTabListe(tableName As String, Optional groupName As String = "")
        If tableName = "gmTempTable" Then Exit Sub 'sonst gibt es Endlosschleifen
        ' Uses a fresh wrapper instead of Table(), so the cached TableInfo of the caller stays in
        ' place.
        Dim dbase = New TableInfo("gmTempTable", Me)
        If dbase.Open Then
            dbase.RunUpdateCommand($"insert into {"gmTempTable"} (TableName, GroupName) values ({HandleQuotes(tableName)}, {HandleQuotes(groupName)})", True)
        End If
    End Sub

    ''' <summary>
    ''' An empty condition falls back to the bare row id. Die_Alle links and
    ''' CreateTempTableFromTable use the same idiom to take every row. The query result is not
    ''' checked, and the wrapper for resultTab is returned either way.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As ITable
        If sqlWhere.IsEmpty Then sqlWhere = RowId
        MiDo($"SELECT * FROM {sourceTab} WHERE {sqlWhere} INTO {resultTab} NOSELECT")
        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Callers pass a zero-based index, while MapInfo row ids start at 1, so index 0 selects
    ''' RowId=1 and index 4 selects RowId=5. Returns Nothing when the SELECT fails.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As ITable
        index += 1 'Man mappt immer +1
        If MiDo($"SELECT * FROM {sourceTab} WHERE {RowId}={index} INTO {resultTab} NOSELECT") Then
            Return Table(resultTab)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Formats keyValue to suit the key column's type before building the WHERE clause. isEqual
    ''' chooses "=" or "&lt;&gt;". Returns Nothing when the SELECT fails.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, keyColumnName As String,
                                              keyValue As String, ByVal isEqual As Boolean) As ITable
        ' Varchar values are quoted. Numeric and Boolean text is converted first, so unparsable
        ' text such as "abc" for an Integer column becomes -1 and then matches rows holding -1.
        ' Types outside this Select, such as dates, are inserted unchanged.
        Select Case Table(sourceTab).Column(keyColumnName).DataTyp
            Case ITable.IColumn.ColDataType.Varchar
                keyValue = HandleQuotes(keyValue)
            Case ITable.IColumn.ColDataType.Integer
                keyValue = keyValue.ConvertTo(-1).ToString()
            Case ITable.IColumn.ColDataType.Float
                keyValue = keyValue.ConvertTo(-1D).ToString()
            Case ITable.IColumn.ColDataType.Smallint
                keyValue = keyValue.ConvertTo(CType(-1, Short)).ToString()
            Case ITable.IColumn.ColDataType.Boolean
                keyValue = keyValue.ConvertTo(False).ToString()
        End Select

        ' Example: sourceTab "Parcels", key column "Nr" of type Integer, keyValue "12", isEqual
        ' True gives "WHERE Parcels.Nr=12".
        Dim exp = If(isEqual, "=", "<>")
        If MiDo($"SELECT * FROM {sourceTab} WHERE {sourceTab}.{keyColumnName}{exp}{keyValue} INTO {resultTab} NOSELECT") Then
            Return Table(resultTab)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Joins two tables on linkCol1 = linkCol2 and filters on one column of the first table. Only a
    ''' Varchar query column gets its value quoted; any other value must already be valid MapBasic
    ''' literal text.
    ''' </summary>
    Public Overloads Function CreateTempTable(sourceTab1 As String, sourceTab2 As String, linkCol1 As String,
                                    linkCol2 As String, queryCol As String, queryVal As String,
                                    resultTab As String) As ITable
        If Table(sourceTab1).Column(queryCol).DataTyp = ITable.IColumn.ColDataType.Varchar Then
            queryVal = HandleQuotes(queryVal)
        End If
        If MiDo($"SELECT * FROM {sourceTab1},{sourceTab2} WHERE {sourceTab1}.{linkCol1}={sourceTab2}.{linkCol2} AND {sourceTab1}.{queryCol}={queryVal} INTO {resultTab} NOSELECT") Then
            Return Table(resultTab)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Projects the given columns into resultTab. The names are joined with ", " and inserted as
    ''' they are, so an expression or "*" can also be passed as an entry.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String,
                                              colList As List(Of String)) As ITable
        If MiDo($"SELECT {colList.ToArray().Join(", ")} FROM {sourceTab} INTO {resultTab} NOSELECT") Then
            Return Table(resultTab)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Example: columns {"A","B"} and where "X &gt; 1" give "SELECT A,B FROM src WHERE X &gt; 1
    ''' INTO res NOSELECT". Trim strips the trailing comma left by the loop. An empty or
    ''' whitespace-only where leaves out the WHERE clause.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As ITable
        Dim strWhere As String = ""
        Dim cols = New StringBuilder()
        For Each col In colList
            cols.Append($"{col},")
        Next
        If where.IsNotEmpty(True) Then strWhere = $" WHERE {where}"
        Dim colsString = cols.ToString().Trim(","c)
        If MiDo($"SELECT {colsString} FROM {sourceTab}{strWhere} INTO {resultTab} NOSELECT") Then
            Return Table(resultTab)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Both short overloads end in the five-argument version, passing Nothing for where and, in
    ''' this one, for orderBy.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo) As ITable
        Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
    End Function

    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, orderBy As String) As ITable
        Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing, orderBy)
    End Function

    ''' <summary>
    ''' Follows a chain of link definitions from sourceTab and leaves the rows reached at the end in
    ''' resultTab. A Regular link keeps the NachTab rows whose key occurs among the VonTabKey values
    ''' of the previous step. Every other kind is spatial: the previous step's objects are merged
    ''' into tmpObjectlinkVariable by PrepareObjectLink, and the link kind's enum name becomes the
    ''' MapBasic operator. The same where and orderBy are added at every level of a regular or
    ''' spatial step.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, where As String, orderBy As String) As ITable
        Dim strSQL As String
        Dim strVon As String
        Dim strNach As String
        Dim tabs As List(Of String)
        Dim iEbene As Integer
        Dim myOrderString As String = ""

        If linkInfos Is Nothing Then
            Throw New NullReferenceException(Global.CynoDor.Resources.Resources.ERR_0065)
        End If

        If sourceTab Is Nothing Then
            Throw New NullReferenceException(Global.CynoDor.Resources.Resources.ERR_0066)
        End If

        ' Order-By extrahieren
        If Not String.IsNullOrEmpty(orderBy) Then
            myOrderString = $" ORDER BY {orderBy}"
        End If

        ' With one link the result goes straight into resultTab, and the MiDo result decides
        ' between the table wrapper and Nothing.
        If linkInfos.Length = 1 Then
            'einfach: nur eine Ebene. Keine Tabelle muss selektiert sein.
            If linkInfos(0).Verbindung = ILink.LinkVerbindung.Regular Then
                'ganz einfach SQL zusammenbauen
                strSQL = $"SELECT * FROM {linkInfos(0).NachTab} WHERE {linkInfos(0).NachTab}.{linkInfos(0).NachTabKey} IN (SELECT {linkInfos(0).VonTabKey} FROM {sourceTab} GROUP BY {linkInfos(0).VonTabKey}) {(If(where.IsNotEmpty(True), $" AND {where}", ""))} {myOrderString} INTO {resultTab} NOSELECT"
                If MiDo(strSQL) Then
                    Return Table(resultTab)
                Else
                    Return Nothing
                End If
            ElseIf linkInfos(0).Verbindung = ILink.LinkVerbindung.Die_Alle Then
                ' Die_Alle ignores NachTab and copies sourceTab itself, filtered only by where.
                strSQL = $"SELECT * FROM {sourceTab} WHERE {RowId} {(If(where.IsNotEmpty(True), $" AND {where}", ""))} {myOrderString} INTO {resultTab} NOSELECT"
                If MiDo(strSQL) Then
                    Return Table(resultTab)
                Else
                    Return Nothing
                End If
            Else
                ' Spatial kinds need the merged source geometry in tmpObjectlinkVariable before
                ' the query can refer to it. The trailing undim in each query releases that
                ' variable once the SELECT has run.
                PrepareObjectLink(sourceTab)
                If linkInfos(0).Verbindung = ILink.LinkVerbindung.Overlaps Then
                    ' Overlaps is written as INTERSECTS plus a minimum shared area of 0.001.
                    ' PrepareObjectLink set the area units to square metres, so the limit is 0.001
                    ' square metres. A WarningException passes through unchanged, and any other
                    ' failure becomes a WarningException that points to non-region objects.
                    Try
                        If Not MiDo(
                            $"SELECT * FROM {linkInfos(0).NachTab} WHERE tmpObjectlinkVariable INTERSECTS {linkInfos(0).NachTab}.obj AND Areaoverlap(tmpObjectlinkVariable, {linkInfos(0).NachTab}.obj) > 0.001 {myOrderString} INTO {resultTab} NOSELECT undim tmpObjectlinkVariable") Then
                            Return Nothing
                        End If
                        Return Table(resultTab)
                    Catch warnEx As WarningException
                        Throw
                    Catch ex As Exception
                        Throw New WarningException(
                            "Die OVERLAPS-Verknüpfung konnte nicht durchgeführt werden. Eventuell befinden sich in einer der Tabellen Objekte, die nicht vom Typ REGION sind.", 0)
                    End Try
                End If
                ' Interpolating the enum writes its member name, so a Within link gives "WHERE
                ' tmpObjectlinkVariable Within NachTab.obj".
                If Not MiDo(
                    $"SELECT * FROM {linkInfos(0).NachTab} WHERE tmpObjectlinkVariable {linkInfos(0).Verbindung} {linkInfos(0).NachTab}.obj {myOrderString} INTO {resultTab} NOSELECT undim tmpObjectlinkVariable") Then
                    Return Nothing
                End If
                Return Table(resultTab)
            End If
        End If

        'mehrstufig: alle temporären Tabellen erzeugen außer die letzte
        tabs = New List(Of String)
        ' Several links form a chain of temporary tables. With three links, level 1 reads
        ' sourceTab into TmpMultiJoin1, level 2 reads TmpMultiJoin1 into TmpMultiJoin2, and level
        ' 3 reads TmpMultiJoin2 into resultTab. An empty linkInfos array runs no query at all and
        ' returns the wrapper for resultTab as it stands.
        iEbene = 0

        'gehe alle Multijoin-Objekte durch
        For Each linkMultijoin In linkInfos
            iEbene += 1
            ' A single link has already returned above, so the first level always feeds a
            ' temporary table here.
            If iEbene = 1 AndAlso linkInfos.Length > 1 Then
                'nur in die temp. Tabelle selektieren, wenn auch noch weitere Verknüpfungen folgen
                strVon = sourceTab
                strNach = TmpMultiJoin & iEbene.ToString
                tabs.Add(strNach)
            ElseIf iEbene < linkInfos.Length Then
                'Zwischenebene
                strVon = TmpMultiJoin & (iEbene - 1).ToString
                strNach = TmpMultiJoin & iEbene.ToString
                tabs.Add(strNach)
            Else
                'letzte Ebene
                strVon = TmpMultiJoin & (iEbene - 1).ToString
                strNach = resultTab
            End If

            ' In the multi-level path the MiDo results are not checked. A failed level leaves its
            ' target table empty or missing, and the next level reads from that.
            If linkMultijoin.Verbindung = ILink.LinkVerbindung.Regular Then
                ' Closes the target first, so a table left over from an earlier run under the same
                ' TmpMultiJoin name does not block SELECT … INTO.
                Table(strNach).Close()
                MiDo(
                    $"SELECT * FROM {linkMultijoin.NachTab} WHERE {linkMultijoin.NachTab}.{linkMultijoin.NachTabKey} IN (SELECT {linkMultijoin.VonTabKey} FROM {strVon} GROUP BY {linkMultijoin.VonTabKey}) {(If(where.IsNotEmpty(True), $" AND {where}", ""))} {myOrderString} INTO {strNach} NOSELECT")
            Else
                PrepareObjectLink(strVon)
                Table(strNach).Close()
                If linkMultijoin.Verbindung = ILink.LinkVerbindung.Overlaps Then
                    Try
                        MiDo(
                            $"SELECT * FROM {linkMultijoin.NachTab} WHERE tmpObjectlinkVariable INTERSECTS {linkMultijoin.NachTab}.obj AND Areaoverlap(tmpObjectlinkVariable, {linkMultijoin.NachTab}.obj) > 0.001 {myOrderString} INTO {strNach} NOSELECT undim tmpObjectlinkVariable")
                    Catch warnEx As WarningException
                        Throw
                    Catch ex As Exception
                        Throw New WarningException(
                            "Die OVERLAPS-Verknüpfung konnte nicht durchgeführt werden. Eventuell befinden sich in einer der Tabellen Objekte, die nicht vom Typ REGION sind.", 0)
                    End Try
                Else
                    MiDo(
                        $"SELECT * FROM {linkMultijoin.NachTab} WHERE tmpObjectlinkVariable {linkMultijoin.Verbindung} {linkMultijoin.NachTab}.obj {myOrderString} INTO {strNach} NOSELECT undim tmpObjectlinkVariable")
                End If
            End If
        Next
        ' Only the intermediate TmpMultiJoin tables are closed here; resultTab stays open for the
        ' caller.
        If tabs IsNot Nothing Then
            For Each tabName In tabs
                Table(tabName).Close()
            Next
        End If
        Return Table(resultTab)
    End Function

    Public Sub SetTableBounds(tblName As String)
        MiCommonGis.SetTableBounds(tblName)
    End Sub

    Public Sub SetDistanceUnit(unit As String)
        MiCommonGis.SetDistanceUnit(unit)
    End Sub

    ''' <summary>
    ''' Merges all objects of sourceTab into the MapBasic variable tmpObjectlinkVariable for the
    ''' spatial link queries. One row with a readable object is used directly. Several rows are
    ''' combined with create Object As union. An empty table, or any of these commands failing,
    ''' falls back to an empty polyline, so the following query still has a variable to refer to.
    ''' </summary>
    Private Sub PrepareObjectLink(sourceTab As String)
        Dim intAnzahlBaseQuerys As Integer
        Dim strSQL As String = ""

        SetTableBounds(sourceTab)
        intAnzahlBaseQuerys = Table(sourceTab).Rows.Count
        ' Setting the area units to square metres here fixes the unit of the Areaoverlap threshold
        ' used for Overlaps links.
        MiDo("dim tmpObjectlinkVariable as object Set Area Units ""sq m""", False)
        ' The row count decides the strategy. For a single row, ObjectInfo is tried inside a
        ' throwaway variable to check that the row really holds an object before it is assigned.
        Select Case intAnzahlBaseQuerys
            Case 1
                If MiDo($"Dim dummyvar As Integer dummyvar = ObjectInfo({sourceTab}.obj,1) UnDim dummyvar", False) Then
                    strSQL = $"tmpObjectlinkVariable = {sourceTab}.obj"
                Else
                    strSQL = "create Pline into variable tmpObjectlinkVariable 0"
                End If
            Case Is > 1
                strSQL = $"create Object As union from {sourceTab} into variable tmpObjectlinkVariable"
        End Select

        ' The empty-polyline fallback is tried quietly first. Only a second failure is repeated
        ' with the error message shown.
        If intAnzahlBaseQuerys = 0 OrElse (Not MiDo(strSQL, False)) Then
            If Not MiDo("create Pline into variable tmpObjectlinkVariable 0", False) Then
                MiDo("create Pline into variable tmpObjectlinkVariable 0")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the single-argument version, which copies every column of the selection.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As IGis.TableType) As ITable
        Return CreateTempTableFromSelection(resultTab)
    End Function

    ''' <summary>
    ''' Copies only the listed columns of the current selection into resultTab. CloseQueryTab then
    ''' closes the query table MapInfo opened for the selection.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As ITable
        MiDo($"Select {colList.ToArray().Join(", ")} FROM {"Selection"} INTO {resultTab} NOSELECT")
        CloseQueryTab()

        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Fetches the first selection row before the SELECT. This is the same Fetch-then-select
    ''' sequence that FirstRowHasObject relies on.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String) As ITable
        MiDo($"FETCH First FROM Selection Select * FROM Selection INTO {resultTab} NOSELECT")
        CloseQueryTab()

        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Copies every row of sourceTab into resultTab, using the bare row id as the always-present
    ''' condition.
    ''' </summary>
    Public Overrides Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As ITable
        MiDo($"Select * FROM {sourceTab} WHERE {RowId} INTO {resultTab} NOSELECT")

        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Each column pair becomes an equality, and the pairs are joined with And. Two pairs give
    ''' "A.x=B.y And A.z=B.w". An empty array leaves an empty WHERE clause.
    ''' </summary>
    Public Overrides Function CreateTempTableLink(sourceTab1 As String, sourceTab2 As String, linkCol() As CreateTempTableLinkCols,
                                                  resultTab As String) As ITable
        Dim cols As String
        cols = linkCol.Select(Function(l As CreateTempTableLinkCols) $"{sourceTab1}.{l.LinkCol1}={sourceTab2}.{l.LinkCol2}").ToArray().Join(" And ")

        MiDo($"Select * FROM {sourceTab1},{sourceTab2} WHERE {cols} INTO {resultTab} NOSELECT")

        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Selects the rows of sourceTab whose object lies partly inside a circle around the given
    ''' coordinate. The numbers are formatted by CastDoubleToString so the command text gets a
    ''' number format MapInfo accepts, and the distance units are set to metres, so the radius is in
    ''' metres.
    ''' </summary>
    Public Function CreateTempTableByCircle(sourceTab As String, resultTab As String, rechtswert As Double, hochwert As Double, radius As Double) As ITable
        Dim strR As String
        Dim strH As String
        Dim strRadius As String
        strR = MiCommonGis.CastDoubleToString(rechtswert)
        strH = MiCommonGis.CastDoubleToString(hochwert)
        strRadius = MiCommonGis.CastDoubleToString(radius)

        ' A quiet Undim first clears a variable left over from an earlier call, because a second
        ' Dim of the same name would fail.
        MiDo("Undim TmpDotNetPoint", False)
        'Punkt erzeugen
        MiDo($"Dim TmpDotNetPoint As Object Set Distance Units ""m"" TmpDotNetPoint=CreateCircle({strR},{strH},{strRadius})")
        ' Closes the result name first so SELECT … INTO can reuse it.
        Table(resultTab).Close()
        MiDo($"Select * from {sourceTab} where TmpDotNetPoint contains part obj into {HandleQuotes(resultTab)} noselect")
        MiDo("Undim TmpDotNetPoint", False)
        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Same pattern as CreateTempTableByCircle, with a rectangle given by two corner coordinates.
    ''' The corners are formatted the same way, and rows whose object lies partly inside are kept.
    ''' </summary>
    Public Function CreateTempTableByRectangle(sourceTab As String, resultTab As String, rechtswert1 As Double, hochwert1 As Double,
                                               rechtswert2 As Double, hochwert2 As Double) As ITable
        Dim strRw1 As String
        Dim strHw1 As String
        Dim strRw2 As String
        Dim strHw2 As String
        Dim strMapinfoBefehl As String
        strRw1 = MiCommonGis.CastDoubleToString(rechtswert1)
        strHw1 = MiCommonGis.CastDoubleToString(hochwert1)
        strRw2 = MiCommonGis.CastDoubleToString(rechtswert2)
        strHw2 = MiCommonGis.CastDoubleToString(hochwert2)

        MiDo("Undim TmpDotNetRect", False)

        'Rechteck erzeugen
        strMapinfoBefehl =
            $"Dim TmpDotNetRect As Object Set Distance Units ""m"" Create Rect INTO Variable TmpDotNetRect ({strRw1},{strHw1}) ({strRw2},{strHw2})"
        MiDo(strMapinfoBefehl)
        Table(resultTab).Close()
        MiDo($"Select * from {sourceTab} where TmpDotNetRect contains part obj into {HandleQuotes(resultTab)} noselect")
        MiDo("Undim TmpDotNetRect", False)
        Return Table(resultTab)
    End Function

    Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String,
                                                           keyValue As Object, isEqual As Boolean) As ITable
        Return CreateTempTableFromNewRecord(sourceTab, resultTab,
            New KeyValuePair(Of String, Object)(valKeyColName, keyValue))
    End Function

    ''' <summary>
    ''' Appends one record with the given column values, saves it, and returns a query holding only
    ''' that record.
    ''' </summary>
    Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String,
                                                           ParamArray keyValues As KeyValuePair(Of String, Object)()) As ITable
        Dim maxRowId As String
        ' Start row -1 makes GetDataTable skip reading rows, so dt holds only the structure, with
        ' the key column's AutoIncrementSeed set to 1.
        Dim dt = Table(sourceTab).GetDataTable(-1, -1)
        Dim newRow As DataRow = dt.NewRow()
        For Each valKey In keyValues
            newRow(valKey.Key) = valKey.Value
        Next
        dt.Rows.Add(newRow)
        Table(sourceTab).SaveDataTable(dt)
        ' Treats the new record as the last row. With 4 rows before the insert, the count is 5 and
        ' the query filters on RowID = 5. This holds only while the row ids run without gaps.
        maxRowId = CStr(Table(sourceTab).Rows.Count)
        Return CreateTempTable(sourceTab, resultTab, KeyColName, maxRowId, True)
    End Function

    ''' <summary>
    ''' Without INTO, the SELECT makes all rows of tblName the current MapInfo selection.
    ''' </summary>
    Public Overrides Function CreateSelectionFromTable(tblName As String, baseTable As String) As Boolean
        Return MiDo($"Select * FROM {tblName}")
    End Function

    ''' <summary>
    ''' Builds an OR chain from the list and selects the matching rows. Keys {"a","b"} on a Varchar
    ''' column give " Or Nr='a' Or Nr='b'", and Remove(0, 4) then cuts the leading " Or ". An empty
    ''' list runs no query and returns False. Values for the RowId column are never quoted.
    ''' </summary>
    Public Overrides Function CreateSelectionFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean
        Dim res As Boolean = False
        Dim Where As String = Nothing
        If Not Table(tblName).Open Then _
            Throw New Exception(String.Format(Global.CynoDor.Resources.Resources.DLG_0120, tblName))
        For Each obj As String In indList
            If keyCol <> KeyColName Then
                If Table(tblName).Column(keyCol).DataTyp = ITable.IColumn.ColDataType.Varchar Then
                    obj = HandleQuotes(obj)
                End If
            End If
            Where &= $" Or {keyCol}={obj}"
        Next

        ' Where starts as Nothing, and the loop's concatenation turns it into a string. After an
        ' empty loop it compares equal to "" in VB, so no query is run.
        If Where <> "" Then
            Where = Where.Remove(0, 4)
            Dim strSQL As String = String.Format("Select * FROM {0} WHERE {1}", tblName, Where)
            res = MiDo(strSQL)
        End If

        Return res
    End Function

    Public Overrides Function CreateSelectionMiFromTable(tblName As String, baseTable As String) As Boolean
        Return CreateSelectionFromTable(tblName, baseTable)
    End Function

    Public Overrides Function CreateSelectionMiFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean
        Return CreateSelectionFromTable(tblName, keyCol, indList)
    End Function

    ''' <summary>
    ''' Joins tblName and the base table on a column of the same name. Without resultTab the result
    ''' becomes the current selection; with it, it becomes a named query. Only tblName is checked
    ''' for being open.
    ''' </summary>
    Public Overloads Function CreateSelectionFromTable(tblName As String, baseTableName As String, keyCol As String,
                                             resultTab As String) As Boolean
        If Not Table(tblName).Open Then _
            Throw New Exception(String.Format(Global.CynoDor.Resources.Resources.DLG_0120, tblName))
        Dim strSQL As String = $"Select * FROM {tblName},{baseTableName} WHERE {tblName}.{keyCol} = {baseTableName}.{keyCol}"
        If resultTab.IsNotEmpty() Then
            strSQL = $"{strSQL} Into {resultTab}"
        End If
        Return MiDo(strSQL)
    End Function

    ''' <summary>
    ''' Selects the rows of the base table that lie within 0.1 m of the centroid of any object in
    ''' tableName. An empty source only selects the empty copy and returns True. A source with any
    ''' row lacking an object raises InfoException, which is rethrown when showError is set and
    ''' otherwise turns into a False result. Any other exception only triggers quiet cleanup, and rc
    ''' then stays False.
    ''' </summary>
    Public Function CreateSelectionFromTableGraphical(tableName As String, baseTableName As String, resultTab As String, showError As Boolean) As Boolean
        Dim rc As Boolean
        Dim strSQL As String
        Dim strTabName = "tmpSelFromTblGraph"
        Dim tempTabFile As String = Path.Combine(TempPath, $"{strTabName}.TAB")
        Try
            If Not Table(baseTableName).Open Then _
                Throw New Exception(String.Format(Global.CynoDor.Resources.Resources.DLG_0120, baseTableName))
            Dim tabl = Table(tableName)
            If Not tabl.Open Then _
                Throw New Exception(String.Format(Global.CynoDor.Resources.Resources.DLG_0120, tabl.Name))
            ' Redraw and progress bars are switched off for the batch; the Finally block switches
            ' them back on on every exit path, including the early Return True.
            MiDo("Set Map Redraw Off Set Progressbars Off")

            MiDo($"Select * From {tableName} Into {strTabName} Noselect ")
            CloseQueryTab()

            ' Copying into tmpSelFromTblGraph gives a query table that the row checks and the
            ' later Commit can work on without touching tableName.
            If CInt(MiEval($"TableInfo({strTabName}, {8})")) = 0 Then
                MiDo($"Select * from {strTabName}")
                MiDo($"Close Table {strTabName} ")
                Return True
            Else
                'Test ob alle Objekte keinGraph. Obj. vorhanden sind. Dann Abbruch der WERK-Method
                strSQL = $"Select * From {strTabName} Where Not obj Into {strTabName}NotObject Noselect"
                MiDo(strSQL)
                Dim iAnz As Integer = CInt(MiEval($"TableInfo({strTabName}NotObject, {8})"))
                MiDo($"Close Table {strTabName}NotObject ")
                If iAnz > 0 Then
                    MiDo($"Close Table {strTabName} ")
                    Throw New InfoException("Die aktuelle Auswahl ist nicht komplett grafisch!", 0)
                End If
            End If

            'Punkte mit Bounding Rechteck
            strSQL = $"Commit Table {strTabName} As {HandleQuotes(tempTabFile)} TYPE NATIVE Charset {HandleQuotes("WindowsLatin1")} Interactive "
            ' The remaining steps are joined into a single MiDo call. The query is committed as a
            ' native file and reopened, so its objects can be rewritten without changing
            ' tableName.
            strSQL &= $"Close Table {strTabName} "
            strSQL &= $"Open Table {HandleQuotes(tempTabFile)} As {strTabName} "
            ' Runs a "Set" command built from the base table's coordinate system string, the same
            ' TableInfo value that CoordSysString reads. The centroids and the buffer are
            ' therefore computed in the base table's system.
            strSQL &= $"Run Command {ControlChars.Quote}Set {ControlChars.Quote}+TableInfo({HandleQuotes(baseTableName)},{29}) "
            strSQL &= $"Set Distance Units {HandleQuotes("m")} "
            ' Every object is replaced by a point at its centroid. The points are then merged into
            ' one 0.1 m buffer, and the base-table rows whose object lies within it are selected.
            strSQL &= $"Update {strTabName} Set obj=CreatePoint(CentroidX(obj),CentroidY(obj)) "
            strSQL &= $"Dim myobj As Object Create Object As buffer From {strTabName} Into Variable myobj width 0.1 units ""m"" type cartesian resolution 3 "
            strSQL &= $"Select * From {baseTableName} Where obj Within myobj "
            If resultTab.IsNotEmpty() Then
                strSQL &= $"Into {resultTab} "
            End If
            strSQL &= $"Close Table {strTabName} "
            strSQL &= "UnDim myobj "

            ' The Boolean result of the combined command is the method's result. The working table
            ' and myobj are released inside the same command.
            rc = MiDo(strSQL)

        Catch iEx As InfoException
            If showError Then
                Throw
            Else
                Return False
            End If
        Catch ex As Exception
            ' Quiet cleanup of every scratch object that may exist at this point, so a failure
            ' part-way through leaves nothing open.
            MiDo("UnDim myobj ", False)
            MiDo($"Close Table {strTabName}NotObject ", False)
            MiDo($"Close Table {strTabName} ", False)
        Finally
            MiDo("Set Map Redraw On Set Progressbars On")
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Selects the row whose RowId equals the current row count, so with 3 rows it selects RowId =
    ''' 3. The result is the last record only while row ids have no gaps.
    ''' </summary>
    Private Function CreateSelectionFromLastRecInTable(tabName As String) As Boolean
        Dim intInd As Integer
        intInd = Table(tabName).Rows.Count
        Return MiDo($"Select * FROM {tabName} WHERE {RowId} = {intInd}")
    End Function

    ''' <summary>
    ''' Guards the column-function helpers: the table must be a query (TabInfoType.Result) with
    ''' exactly one row, since they read row 0 as the single result.
    ''' </summary>
    Private Sub CheckColumnFromTableFunction(selTableName As String)
        Dim selTable = New TableInfo(selTableName, Me)
        If selTable.TabType <> TableInfo.TabInfoType.Result Then _
            Throw New NotSupportedException(String.Format(Global.CynoDor.Resources.Resources.ERR_0069, selTableName))
        If selTable.Rows.Count <> 1 Then _
            Throw New NotSupportedException(String.Format(Global.CynoDor.Resources.Resources.ERR_0070, selTableName))
    End Sub

    ''' <summary>
    ''' Returns the value that a linked column function produces for a single-row query. If the
    ''' column does not exist yet, it is first created as a dynamic column through
    ''' UpdateWithFunction. Numeric text is returned as Double, since ParseToObject code 8 maps to
    ''' Double. Other text is returned as is, and "NoValue!" is returned when the column still does
    ''' not exist.
    ''' </summary>
    Public Overrides Function GetColumnFromTableFunctionTempValue(selTableName As String, baseTableName As String,
                                                                  fromSelTableName As String,
                                                                  fromBaseTableName As String, columnName As String,
                                                                  fkt As String,
                                                                  linkInfos() As ILink.LinkInfo) As Object
        Dim strTmp As String
        CheckColumnFromTableFunction(selTableName)
        If Not Table(selTableName).Column(columnName).Exists Then
            'Spaltenverlinkung:
            Table(selTableName).Column(columnName).UpdateWithFunction(fkt, fromSelTableName, linkInfos, True)
        End If
        If Table(selTableName).Column(columnName).Exists Then
            strTmp = CStr(Table(selTableName).GetRawValue(columnName, 0))
            If strTmp.IsNotNull() AndAlso strTmp.IsNumeric Then
                GetColumnFromTableFunctionTempValue = ParseToObject(8, strTmp)
            Else
                GetColumnFromTableFunctionTempValue = strTmp
            End If
        Else
            GetColumnFromTableFunctionTempValue = "NoValue!"
        End If
    End Function

    ''' <summary>
    ''' Same contract without a link. An existing column is read from row 0; otherwise the function
    ''' is evaluated with a scalar SELECT over the table. Numeric text is turned into a Double.
    ''' </summary>
    Public Overrides Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String,
                                                         fkt As String) As Object
        Dim strTmp As String
        CheckColumnFromTableFunction(selTableName)
        If Table(selTableName).Column(columnName).Exists Then
            strTmp = CStr(Table(selTableName).GetRawValue(columnName, 0))
        Else
            strTmp = ExecuteScalar($"Select {fkt} from {selTableName}")
        End If
        If strTmp.IsNotNull() AndAlso strTmp.IsNumeric Then
            GetColumnFunctionTempValue = ParseToObject(8, strTmp)
        Else
            GetColumnFunctionTempValue = strTmp
        End If
    End Function

    ''' <summary>
    ''' An iterator, so nothing runs until the caller enumerates it. The SQLite export of all tables
    ''' happens on the first MoveNext, and the database stays open until enumeration ends or the
    ''' enumerator is disposed. A null or empty list yields nothing.
    ''' </summary>
    Public Overrides Iterator Function ExportData(tableNames As List(Of String)) As IEnumerable(Of DataTable)
        If tableNames.IsNull() OrElse tableNames.Count = 0 Then Return
        ' Each table is copied into a single SQLite file and read back. The SQLite provider
        ' supplies typed DataTables that the MapInfo path does not.
        Dim sqlitePath As String = SaveTablesAsSqLiteDatabase(tableNames, "ExportTmp")
        Using dbFrom As New SqliDatabase(New SqliSettings(sqlitePath, Nothing))
            For Each tblName In tableNames
                Dim tableData = dbFrom.GetDataTable(tblName)
                'Geometry-Spalte entfernen
                If tableData.Columns("Geometry").IsNotNull() Then tableData.Columns.Remove("Geometry")
                ' Starts at column 1 and maps DataTable column i to MapInfo column i - 1, which
                ' relies on the exported table having one extra leading column. Date and time
                ' columns get a "Pattern" extended property built from the installed UI culture,
                ' matching the MapInfo column type.
                For i = 1 To tableData.Columns.Count - 1
                    Dim col = tableData.Columns(i)
                    If col.DataType Is GetType(DateTime) Then
                        'Format für Datums- bzw. Zeitspalten berücksichtigen
                        Select Case Table(tblName).Column(i - 1).DataTyp
                            Case ITable.IColumn.ColDataType.Date
                                col.ExtendedProperties.Add("Pattern", CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern)
                            Case ITable.IColumn.ColDataType.DateTime
                                col.ExtendedProperties.Add("Pattern",
                                    $"{CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern} {CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern}")
                            Case ITable.IColumn.ColDataType.Time
                                col.ExtendedProperties.Add("Pattern", CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern)
                        End Select
                    End If
                Next
                ' Hidden columns are removed before each table is handed to the caller.
                Yield RemoveHiddenColumns(tableData, True)
            Next
        End Using
    End Function

    ''' <summary>
    ''' Writes every listed table into one SQLite file under TempPath and returns its path. Each
    ''' table is first projected into a query named after fileName, leaving out ColMapinfoId, and
    ''' that query is then committed into SQLite under the source table's name. The query is closed
    ''' after each table, so the next one can reuse the name.
    ''' </summary>
    Private Function SaveTablesAsSqLiteDatabase(tableNames As IEnumerable(Of String), fileName As String) As String
        Dim exportFileName As String
        Dim exportTempTableName As String
        Dim firstTimeNameList As List(Of String)
        Dim sourceName As String
        Dim sqlitePath As String
        Dim serr As String
        'SQLiteFile
        exportFileName = $"{fileName}"
        sqlitePath = Path.Combine(TempPath, $"{exportFileName}.sqlite")
        ' If the old export file cannot be deleted, for instance while it is still in use, the
        ' next free numbered file name is used instead.
        Try
            Global.CynoDor.Shared.Tools.InOut.DeleteFile(sqlitePath)
        Catch ex As Exception
            sqlitePath = Global.CynoDor.Shared.Tools.InOut.GetNextFreeFileName(Path.Combine(TempPath, exportFileName), ".sqlite", False)
        End Try
        For Each sourceName In tableNames
            exportTempTableName = Path.Combine(TempPath, $"{exportFileName}.tab")
            Global.CynoDor.Shared.Tools.InOut.DeleteFile(exportTempTableName)
            ' The column list decides the projection. If ColMapinfoId is present, it is removed
            ' and the other columns are named explicitly; if it is absent, "*" copies everything.
            firstTimeNameList = Table(sourceName).Columns.GetList()
            serr = ""
            Dim param = New ITable.TableParams() With {
                .TableType = IGis.TableType.SQLite,
                .DbmsConnSettings = New SqliSettings(sqlitePath, Nothing),
                .Name = exportFileName,
                .DbmsTable = sourceName,
                .Path = exportTempTableName,
                .NoAddToBaseTableList = True
            }
            'ColMapinfoId löschen
            If firstTimeNameList.Contains(ColMapinfoId) Then
                firstTimeNameList.RemoveAll(Function(i) i.IsEqual(ColMapinfoId, True))
            Else
                'Wildcard hinzufügen
                firstTimeNameList = New List(Of String) From {"*"}
            End If
            Dim t = CreateTempTable(sourceName, exportFileName, firstTimeNameList)
            ' A source that is itself a query is first committed to a native file and reopened, so
            ' the export works on a real table.
            If TableMi(sourceName).TabType = TableInfo.TabInfoType.Result Then
                t = CommitAsNativeCloseAndOpen(t, True)
                param.Name = t.Name
            End If
            ' Only specific MapInfo errors are handled. If the inner exception is not a
            ' WarningException, code is Nothing, none of the comparisons is True, and the
            ' exception is rethrown. For 1959 and 1962 the export is retried from a native copy.
            ' For 1812 the native copy first gets a TmpExportId column filled from RowID.
            Try
                t.SaveAsDbmsTable(param, serr) 'Export
            Catch ex As Exception
                Dim code = TryCast(ex.InnerException, WarningException)?.ErrorNumber
                If code = 1959 OrElse code = 1962 Then
                    'sHeader war leer, die Tabelle war leer
                    t = CommitAsNativeCloseAndOpen(t, True)
                    param.Name = t.Name
                    t.SaveAsDbmsTable(param, serr)
                ElseIf code = 1812 Then
                    'Duplizierte Schlüssel  Z.B. mappable
                    t = CommitAsNativeCloseAndOpen(t, True)
                    ' TmpExportId is filled from RowID, which gives the exported rows a distinct
                    ' value per row.
                    t.RunUpdateCommand($"ALTER TABLE {t.Name} (ADD TmpExportId INTEGER ORDER TmpExportId)", True)
                    t.RunUpdateCommand($"Update {t.Name} Set TmpExportId = RowID", True)
                    param.Name = t.Name
                    t.SaveAsDbmsTable(param, serr)
                Else
                    Throw
                End If

            Finally
                t.Close()
            End Try
        Next
        Return sqlitePath
    End Function

    ''' <summary>
    ''' Commits tbl to &lt;name&gt;2.tab in TempPath, closes tbl, and reopens the file under the
    ''' name &lt;name&gt;2. Any table already open under that name is dropped first. With
    ''' removeMappable, Drop Map removes the object column of the copy.
    ''' </summary>
    Private Function CommitAsNativeCloseAndOpen(tbl As ITable, removeMappable As Boolean) As ITable
        Dim tabName = $"{tbl.Name}2"
        Dim tabPath = Path.Combine(TempPath, $"{tabName}.tab")
        Table(tabName).Drop()
        tbl.Commit(tabPath)
        tbl.Close()
        Table(tabName).OpenTable(tabPath, False, False)
        If removeMappable Then MiDo($"Drop Map {tabName}")
        Return Table(tabName)
    End Function

    ''' <summary>
    ''' Appends the listed columns of sourceTab to resultTab with INSERT … SELECT. Nothing happens
    ''' when sourceTab has no rows or the list is empty. Columns {"A","B"} give "INSERT INTO r (A ,
    ''' B) Select A , B FROM s".
    ''' </summary>
    Public Sub InsertIntoTable(resultTab As String, sourceTab As String, colList As List(Of String))
        Dim strSQL As String
        Dim cols As String
        cols = ""
        If Table(sourceTab).Rows.Count > 0 Then
            For Each c In colList
                ' Each name is first undimmed quietly, so no MapBasic variable with that name is
                ' still defined when the INSERT refers to the column.
                MiDo($"undim {c}", False)
                If cols.Length > 0 Then cols &= " , "
                cols &= c
            Next c
            If cols <> "" Then
                strSQL = $"INSERT INTO {resultTab} ({cols}) Select {cols} FROM {sourceTab}"
                TableMi(resultTab).RunUpdateCommand(strSQL, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delegates to Common, which closes the query tables that MapInfo holds open.
    ''' </summary>
    Public Overrides Sub CloseTempTables()
        MiCommonGis.CloseQuerys()
    End Sub

    ''' <summary>
    ''' Gives the connection number of a server-linked table. Non-numeric or empty output, for
    ''' example for a plain native table, becomes 0.
    ''' </summary>
    Public Function GetDbmsConnId(tableName As String) As Integer
        Dim result = MiEval($"TableConnectionInfo({tableName}, 1, 1)", False)
        Return result.ConvertTo(0)
    End Function

    ''' <summary>
    ''' Turns MapInfo text into a .NET value by field type code, using the same codes that
    ''' CreateDataTable maps: 1 text, 2 Decimal, 3 Integer, 4 Short, 5 date, 6 Boolean, 8 Double, 37
    ''' time, 38 date-time. Unknown codes return the text unchanged. Numbers are parsed with
    ''' CultureInfoEn, so the decimal point must be ".".
    ''' </summary>
    Private Function ParseToObject(ByRef miFieldType As Integer, ByVal value As String) As Object
        Select Case miFieldType
            Case 1
                ParseToObject = value
            Case 3
                ParseToObject = Integer.Parse(value)
            Case 8
                ParseToObject = [Double].Parse(value, Globals.CultureInfoEn)
            Case 5
                ' A date must arrive as 8 digits, split 4+2+2 into year, month and day. Any other
                ' length, such as an empty value, gives DBNull.
                If value.Length = 8 Then
                    ParseToObject =
                        New Date(CInt(value.Substring(0, 4)), CInt(value.Substring(4, 2)), CInt(value.Substring(6, 2)))
                Else
                    ParseToObject = DBNull.Value
                End If
            Case 37
                ' Time text must be 9 characters, of which the first six are read as hour, minute
                ' and second. They are placed on the fixed day the code uses, since DataTable has
                ' no time-only type.
                If value.Length = 9 Then
                    ParseToObject =
                        New Date(1970, 1, 1, CInt(value.Substring(0, 2)), CInt(value.Substring(2, 2)),
                                 CInt(value.Substring(4, 2)))
                Else
                    ParseToObject = DBNull.Value
                End If
            Case 38
                ' Date-time text must be 17 characters. The first 14 digits are read as year,
                ' month, day, hour, minute and second, and the rest is ignored.
                If value.Length = 17 Then
                    ParseToObject =
                        New Date(CInt(value.Substring(0, 4)), CInt(value.Substring(4, 2)), CInt(value.Substring(6, 2)),
                                 CInt(value.Substring(8, 2)), CInt(value.Substring(10, 2)),
                                 CInt(value.Substring(12, 2)))
                Else
                    ParseToObject = DBNull.Value
                End If
            Case 6
                ParseToObject = value.ToBool()
            Case 4
                ParseToObject = Short.Parse(value)
            Case 2
                ParseToObject = [Decimal].Parse(value, Globals.CultureInfoEn)
            Case Else
                ParseToObject = value
        End Select
    End Function

#End Region

#Region "SelectionInfo"
    ''' <summary>
    ''' Exposes the current MapInfo selection through the BaseSelectionInfo interface. Its
    ''' properties query MapBasic SelectionInfo() or copy the selection into scratch tables, so each
    ''' read sees the selection as it is at that moment.
    ''' </summary>
    Private Class SelectionInfo
        Inherits BaseDataGis.BaseSelectionInfo

        Private ReadOnly _MiDataGis As Data

        Public Sub New(dataGis As Data)
            _MiDataGis = dataGis
        End Sub

        Private ReadOnly Property MiDataGis As Data
            Get
                Return _MiDataGis
            End Get
        End Property

        ''' <summary>
        ''' Name, BaseTableName and RowCount each evaluate SelectionInfo with a different parameter.
        ''' RowCount gives -1 when the result is not an integer.
        ''' </summary>
        Public Overrides ReadOnly Property BaseTableName As String
            Get
                Return MiSelectionInfo(1)
            End Get
        End Property

        Public Overrides ReadOnly Property BaseTableType As IGis.TableType
            Get
                Return IGis.TableType.Tab
            End Get
        End Property

        ''' <summary>
        ''' Copies the selection, keeps its first row in tmpSelection1, and checks whether str$ of
        ''' its object is non-empty. Both scratch tables are closed in Finally, even when a step
        ''' throws.
        ''' </summary>
        Public Overrides ReadOnly Property FirstRowHasObject As Boolean
            Get
                Dim objString As String
                Try
                    ' CreateTempTableFromSelection also closes the selection's query table through
                    ' CloseQueryTab.
                    MiDataGis.CreateTempTableFromSelection("tmpSelection")
                    MiDataGis.CreateTempTable("tmpSelection", "tmpSelection1", "rowid = 1")
                    MiDataGis.MiDo("Fetch First From tmpSelection1", False)
                    objString = MiDataGis.MiEval("str$(tmpSelection1.obj)", False)
                Finally
                    MiDataGis.Table("tmpSelection1").Close()
                    MiDataGis.Table("tmpSelection").Close()
                End Try
                Return objString <> ""
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return MiSelectionInfo(2)
            End Get
        End Property

        Public Overrides ReadOnly Property RowCount As Integer
            Get
                Return MiSelectionInfo(3).ConvertToInt(-1)
            End Get
        End Property

        ''' <summary>
        ''' Copies the whole selection into a scratch table, reads it with GetDataTable, and drops
        ''' the scratch table. The result is typed like any GetDataTable result, with the RowId
        ''' column last.
        ''' </summary>
        Public Overrides ReadOnly Property Data As DataTable
            Get
                MiDataGis.CreateTempTableFromSelection("tempSelection")
                Dim dt As DataTable = MiDataGis.Table("tempSelection").GetDataTable()
                MiDataGis.Table("tempSelection").Drop()
                Return dt
            End Get
        End Property

        ''' <summary>
        ''' Takes the CSV-based ToDataTable path instead, so every column comes back as String, not
        ''' as its MapInfo type.
        ''' </summary>
        Public Overrides ReadOnly Property Data(colList As List(Of String)) As DataTable
            Get
                MiDataGis.CreateTempTableFromSelection("tempSelection", colList)
                Dim dt As DataTable = MiDataGis.Table("tempSelection").ToDataTable(Nothing)
                MiDataGis.Table("tempSelection").Drop()
                Return dt
            End Get
        End Property

        ''' <summary>
        ''' Adds a new row to tableName whose object is the first object of the current selection.
        ''' InfoException is raised when the selection's first row has no object. The row is
        ''' committed, and it is selected afterwards on request.
        ''' </summary>
        Public Overrides Sub CopyObjectIntoTable(tableName As String, selectNewRecord As Boolean)
            If Not FirstRowHasObject Then
                Throw New InfoException(Global.CynoDor.Resources.Resources.WRN_0021, 0)
            End If
            ' Copies the object into a MapBasic variable before the query table is closed, because
            ' the INSERT runs only after the selection is gone.
            MiDataGis.MiDo("Dim tmpOBJ1 As Object", False)
            MiDataGis.MiDo("tmpOBJ1=selection.obj", False)
            Try
                ' Closing the query table is best effort; any failure here does not stop the
                ' insert.
                MiDataGis.CloseQueryTab()
            Catch ex As Exception
            End Try
            MiDataGis.TableMi(tableName).RunUpdateCommand($"insert into {tableName} (obj) values (tmpOBJ1)", True)
            MiDataGis.MiDo("Undim tmpOBJ1", False)
            If selectNewRecord Then
                MiDataGis.CreateSelectionFromLastRecInTable(tableName)
            End If
        End Sub

        ''' <summary>
        ''' Closes the default selection table under DefaultSelectionTableName, not a table named by
        ''' this wrapper.
        ''' </summary>
        Public Overrides Sub Close()
            MiDataGis.MiDo($"Close Table {MiDataGis.DefaultSelectionTableName} Interactive")
        End Sub

        Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String)
        End Sub

        Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String, selectionName As String)
        End Sub

        ''' <summary>
        ''' Error messages are shown (showErrMsg True), unlike most TableInfo lookups.
        ''' </summary>
        Private Function MiSelectionInfo(infoParameter As Integer) As String
            Return MiDataGis.MiEval($"SelectionInfo({infoParameter})")
        End Function
    End Class
#End Region

#Region "TableInfo"
    Partial Public Class TableInfo
        Inherits BaseDataGis.BaseTableInfo

        ''' <summary>
        ''' Fixed at construction. Data.Table compares it to decide whether the cached wrapper can
        ''' be reused.
        ''' </summary>
        Private ReadOnly _Name As String
        ''' <summary>
        ''' Lazily created on first use and then kept for the life of this wrapper.
        ''' </summary>
        Private _colsInfo As ColumnsInfo
        Private _rowsInfo As RowsInfo
        ''' <summary>
        ''' A single cached column wrapper. Column(name) or Column(index) replaces it whenever a
        ''' different column is asked for.
        ''' </summary>
        Private _colInfo As ColumnInfo

        Private ReadOnly Property MiDataGis As Data
            Get
                Return CType(DataGis, Data)
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>
        ''' Read quietly (no error message), so a table without this information gives whatever
        ''' MiEval returns on failure rather than a dialog.
        ''' </summary>
        Public ReadOnly Property BaseTableName As String
            Get
                Return MiTableInfo(59, False)
            End Get
        End Property

        Public Overrides ReadOnly Property Columns As ITable.IColumns
            Get
                If _colsInfo Is Nothing Then _colsInfo = New ColumnsInfo(Me, MiDataGis)
                Return _colsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSysString As String
            Get
                Return MiTableInfo(29, False)
            End Get
        End Property

        ''' <summary>
        ''' The EPSG code is looked up only for mappable tables; non-mappable tables give 0, and so
        ''' does text that cannot be converted.
        ''' </summary>
        Public Overrides ReadOnly Property CoordSysEpsgCode As Integer
            Get
                If Mappable Then
                    Return MiDataGis.MiEval($"CoordSysStringToEPSG(TableInfo({HandleQuotes(Name)}, {29}))").ConvertTo(0)
                Else
                    Return 0
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Rows As ITable.IRows
            Get
                If _rowsInfo Is Nothing Then _rowsInfo = New RowsInfo(Me, MiDataGis)
                Return _rowsInfo
            End Get
        End Property

        ''' <summary>
        ''' Compares the size of a query over RowId &gt; 0 with Rows.Count, which selects every row.
        ''' A difference is reported as deleted rows. Each failure is logged and retried after 25
        ''' ms. Attempts 1–10 retry, and the 11th failure is rethrown. Finally closes
        ''' tmpTableChecker on every attempt, including the one that returns.
        ''' </summary>
        Public Overrides ReadOnly Property HasDeletedRows As Boolean
            Get
                Dim cmd As String = ""
                Dim retry As Boolean = True
                Dim tries As Integer = 0
                While retry
                    tries += 1
                    If tries > 10 Then retry = False
                    Try
                        MiDataGis.MiDo($"Select * from {Name} where {DataGis.RowId} > 0 into tmpTableChecker noselect")
                        cmd = $"TableInfo(tmpTableChecker, {8})"
                        Dim selCount As Integer = Integer.Parse(MiDataGis.MiEval(cmd, False))
                        Dim allCount As Integer = Rows.Count
                        Return Not (selCount = allCount)
                    Catch ex As Exception
                        Global.CynoDor.Project.Contracts.Globals.Info.Protocol.Write(New Exception(cmd, ex))
                        If retry Then
                            Thread.Sleep(25)
                        Else
                            Throw
                        End If
                    Finally
                        MiDataGis.Table("tmpTableChecker").Close()
                    End Try
                End While
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Mappable, MappableTable, Temporary and HasChanged read TableInfo quietly. Mappable and
        ''' the other flags go through ToBool.
        ''' </summary>
        Public Overrides ReadOnly Property Mappable As Boolean
            Get
                Return MiTableInfo(5, False).ToBool()
            End Get
        End Property

        Public ReadOnly Property MappableTable As String
            Get
                Return MiTableInfo(12, False)
            End Get
        End Property

        Public Overrides ReadOnly Property UserTableName As String
            Get
                Return Name
            End Get
        End Property

        Public Overrides ReadOnly Property TableType As IGis.TableType
            Get
                Return IGis.TableType.Tab
            End Get
        End Property

        ''' <summary>
        ''' Integer.Parse throws when TableInfo returns non-numeric text, for example when the table
        ''' is not open. Several callers compare the result with TabInfoType.Result to recognise
        ''' query tables.
        ''' </summary>
        Public ReadOnly Property TabType As TabInfoType
            Get
                Return CType(Integer.Parse(MiTableInfo(3, True)), TabInfoType)
            End Get
        End Property

        ''' <summary>
        ''' Asks the MapInfo COM object for the table instead of running a command, so the check
        ''' shows no error dialog. Nothing, or a name longer than MaxTableNameLength, is reported as
        ''' not open without asking. Any COM exception also counts as not open.
        ''' </summary>
        Public Overrides ReadOnly Property Open As Boolean
            Get
                If Name Is Nothing OrElse Name.Length > MaxTableNameLength Then Return False
                Dim tbl As Object = Nothing
                Try
                    tbl = MiDataGis.MiMapGen().GetTable(Name)
                Catch ex As Exception
                End Try
                Return tbl IsNot Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property [ReadOnly] As Boolean
            Get
                Return MiTableInfo(6, True).ToBool()
            End Get
        End Property

        Public Overrides ReadOnly Property FilePath As String
            Get
                Return MiTableInfo(19, True)
            End Get
        End Property

        Public Overrides ReadOnly Property FileName As String
            Get
                Return $"{Name}.Tab"
            End Get
        End Property

        Public Overrides ReadOnly Property Temporary As Boolean
            Get
                Return MiTableInfo(7, False).ToBool()
            End Get
        End Property

        Public Overrides ReadOnly Property HasChanged As Boolean
            Get
                Return MiTableInfo(9, False).ToBool()
            End Get
        End Property

        ''' <summary>
        ''' Always a one-element list holding a wrapper for the RowId column; MapInfo tables here
        ''' have no other key.
        ''' </summary>
        Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of ITable.IColumn)
            Get
                Return (New List(Of String) From {MiDataGis.KeyColName}).Select(Function(pk) New ColumnInfo(Me, pk, MiDataGis)).Cast(Of ITable.IColumn)().ToList()
            End Get
        End Property

        ''' <summary>
        ''' Gives "" when no key column is found; otherwise the name of the first key column.
        ''' </summary>
        Public Overrides ReadOnly Property PrimaryKeyColumn As String
            Get
                Dim pkCol As ITable.IColumn = PrimaryKeyColumns.FirstOrDefault()
                If Not pkCol.IsNotNull() Then Return ""
                Return pkCol.Name
            End Get
        End Property

        Public Sub New(name As String, dataGis As Data)
            MyBase.New(dataGis)
            _Name = name
        End Sub

        ''' <summary>
        ''' Returns the cached wrapper when it already stands for colName; otherwise a new one
        ''' replaces it. A reference obtained earlier keeps pointing at the column it was built for.
        ''' </summary>
        Public Overrides Function Column(colName As String) As ITable.IColumn
            If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then
                _colInfo = New ColumnInfo(Me, colName, MiDataGis)
            End If
            Return _colInfo
        End Function

        ''' <summary>
        ''' Comparing Index on a wrapper built by name can cost a ColumnInfo lookup in MapInfo.
        ''' </summary>
        Public Overrides Function Column(index As Integer) As ITable.IColumn
            If _colInfo Is Nothing OrElse _colInfo.Index <> index Then
                _colInfo = New ColumnInfo(Me, index, MiDataGis)
            End If
            Return _colInfo
        End Function

        ''' <summary>
        ''' -2 as start and end means "all rows". -1 as start means "structure only", which
        ''' CreateTempTableFromNewRecord uses.
        ''' </summary>
        Public Overrides Function GetDataTable() As DataTable
            Return GetDataTable(-2, -2)
        End Function

        Public Overrides Function GetDataTable(colList As List(Of String)) As DataTable
            Return GetDataTable(-2, -2, colList)
        End Function

        Public Overrides Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
            Return GetDataTable(-2, -2, colList, sqlWhere)
        End Function

        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
            Return GetDataTable(startRowId, endRowId, New List(Of String)())
        End Function

        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
            Return GetDataTable(startRowId, endRowId, colList, "")
        End Function

        ''' <summary>
        ''' Reads rows of this table into a DataTable built by CreateDataTable, one MapInfo fetch
        ''' per row. A where condition is rejected. Nothing is returned when the table is not open.
        ''' The RowId column is filled with the fetched record number and set to auto-increment, so
        ''' rows added later get the next ids.
        ''' </summary>
        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable
            If sqlWhere.IsNotEmpty() Then
                Throw New NotImplementedException("Where-Bedingung ist in Mapinfo.Data.TableInfo.GetDatatable nicht implementiert")
            End If
            Dim miCols As List(Of MiColDef) = Nothing
            Dim rowCount As Integer = 0
            ' Also fills miCols with one entry per chosen MapInfo column, in the order of the
            ' DataTable columns.
            Dim dt As DataTable = CreateDataTable(colList, miCols)
            If dt.IsNull() Then Return Nothing

            Dim blockSize As Integer = 50
            ' All rows with RowId > 0 are first copied into tmpGT, which gives a query whose
            ' records can be fetched by number. For -2, the range becomes 1 to that count, and the
            ' call fails when the count differs from Rows.Count.
            If startRowId <> -1 Then
                MiDataGis.CreateTempTable(Name, "tmpGT", $"{DataGis.RowId} > 0")
                Dim tmpRowCount As Integer = MiDataGis.Table("tmpGT").Rows.Count
                If startRowId = -2 Then
                    startRowId = 1
                    endRowId = tmpRowCount
                    If endRowId <> Rows.Count Then
                        Throw New Exception("GetDataTable benötigt Selektionen ohne gelöschte Zeilen!")
                    End If
                End If
                rowCount = tmpRowCount
                If rowCount > 0 Then
                    Dim expressions As New List(Of String)
                    ' A start or end of 0 is treated as record 1.
                    If startRowId = 0 Then startRowId += 1
                    If endRowId = 0 Then endRowId += 1
                    Dim colCount As Integer = miCols.Count
                    ' One slot more than there are columns; the last slot, values(colCount), holds
                    ' the record number for the RowId column.
                    Dim values(colCount) As Object
                    Dim block As Integer = 0
                    Dim blockEnd As Integer = 0
                    Dim colIndex As Integer = 0
                    ' Groups columns into blocks of 50 per MiEval expression. With 120 columns,
                    ' three expressions cover columns 0–49, 50–99 and 100–119. Within a block,
                    ' values are joined with the marker "@³" so that one evaluation returns a
                    ' whole block.
                    While blockEnd < colCount
                        blockEnd = (block + 1) * blockSize
                        If blockEnd > colCount Then blockEnd = colCount
                        Dim colExpressions As New List(Of String)
                        For i = colIndex To blockEnd - 1
                            ' Decimal (2) and Float (8) columns go through Format$ with an empty
                            ' format string, so they reach ParseToObject as text in a known
                            ' format. Other types use the plain column reference.
                            If New Integer() {2, 8}.Contains(miCols(i).ColType) Then
                                colExpressions.Add($"Format$(tmpGT.col{miCols(i).Index},{HandleQuotes("")})")
                            Else
                                colExpressions.Add($"tmpGT.col{miCols(i).Index}")
                            End If
                        Next
                        expressions.Add(colExpressions.Join($" & {HandleQuotes("@³")} & "))
                        colIndex = blockEnd
                        block += 1
                    End While
                    ' For each record, fetches it, evaluates every block, splits at the marker,
                    ' and parses each piece by its column type. colIndex runs across all blocks,
                    ' so the pieces line up with miCols.
                    For recNo = startRowId To endRowId
                        MiDataGis.MiDo($"fetch rec {recNo} from tmpGT")
                        colIndex = -1
                        For Each expression In expressions
                            Dim fieldValues As String() = Split(MiDataGis.MiEval(expression), "@³")
                            For k = 0 To UBound(fieldValues)
                                colIndex += 1
                                values(colIndex) = MiDataGis.ParseToObject(miCols(colIndex).ColType, fieldValues(k))
                            Next
                        Next
                        values(colCount) = recNo
                        dt.Rows.Add(values)
                    Next
                End If
                MiDataGis.Table("tmpGT").Close()
            End If
            ' The key column continues after the rows read. With 10 rows, rows added by the caller
            ' get 11, 12 and so on. ReadOnly stops callers from editing the ids that SaveDataTable
            ' uses to address rows.
            Dim keyCol As DataColumn = dt.Columns(MiDataGis.KeyColName)
            keyCol.DefaultValue = Nothing
            keyCol.AutoIncrement = True
            keyCol.AutoIncrementSeed = rowCount + 1
            keyCol.AutoIncrementStep = 1
            keyCol.ReadOnly = True
            ' AcceptChanges makes the loaded rows Unchanged, so a later SaveDataTable sends only
            ' the caller's own edits.
            dt.AcceptChanges()
            ' For read-only tables, the default view is locked. AddTable reads
            ' DefaultView.AllowEdit to decide whether to reopen a table ReadOnly.
            If Me.ReadOnly Then
                dt.DefaultView.AllowNew = False
                dt.DefaultView.AllowEdit = False
                dt.DefaultView.AllowDelete = False
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Writes the DataTable's pending changes back to the open MapInfo table named
        ''' dt.TableName. All command text is built before anything runs. Updates run first, then
        ''' deletes, then inserts, without per-command commits. On success the table is committed
        ''' and the DataTable accepts its changes. On any exception the table is rolled back, and
        ''' the exception still reaches the caller.
        ''' </summary>
        Public Overrides Sub SaveDataTable(dt As DataTable)
            Dim colArr As New ArrayList()
            If Not MiDataGis.Table(dt.TableName).Open Then
                Throw New Exception($"Tabelle {dt.TableName.Highlight()} ist nicht geöffnet!")
            End If
            If MiDataGis.Table(dt.TableName).ReadOnly Then
                Throw New Exception($"Tabelle {dt.TableName.Highlight()} ist schreibgeschützt!")
            End If
            Dim dv As New DataView(dt)
            Dim updateCmd As String
            Dim deleteCmd As String
            Dim insertCmd As String
            Dim success As Boolean
            ' Only columns present both in MapInfo and in dt are written, in MapInfo column order.
            For i = 0 To MiDataGis.Table(dt.TableName).Columns.Count - 1
                Dim colName As String = MiDataGis.Table(dt.TableName).Column(i).Name
                If dt.Columns(colName) IsNot Nothing Then
                    colArr.Add(colName)
                End If
            Next
            updateCmd = GetUpdateCommand(dt, colArr)
            deleteCmd = GetDeleteCommand(dv)
            insertCmd = GetInsertCommand(dv, colArr)
            success = False
            Try
                If updateCmd <> "" Then RunUpdateCommand(updateCmd, False)
                If deleteCmd <> "" Then RunUpdateCommand(deleteCmd, False)
                If insertCmd <> "" Then RunUpdateCommand(insertCmd, False)
                success = True
            Finally
                If success Then
                    ' Commit and Rollback act on this wrapper's Name. Callers reach this method
                    ' through Table(dt.TableName), so that name matches.
                    Commit()
                    dt.AcceptChanges()
                Else
                    Rollback()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' For each modified row, finds its original version by key value and compares the rendered
        ''' ", col=value" fragments column by column. Each differing column gives its own UPDATE
        ''' line. If row 7 changed Name and Count, two lines result, both ending in "WHERE &lt;row
        ''' id&gt;=7".
        ''' </summary>
        Private Function GetUpdateCommand(dt As DataTable, colArr As ArrayList) As String
            Dim result As String = ""
            Dim keyCol As String = MiDataGis.KeyColName
            Dim modifiedView As New DataView(dt, "", "", DataViewRowState.ModifiedCurrent)
            For Each drv As DataRowView In modifiedView
                Dim keyValue As String = drv(keyCol).ToString()
                ' OriginalRows with a filter on the key value finds the pre-edit version of this
                ' same row. The key column is read-only, so its value cannot have changed.
                Dim originalView As New DataView(dt, $"{keyCol}={keyValue}", Nothing, DataViewRowState.OriginalRows)
                Dim originalRow As DataRowView = originalView(0)
                Dim originalValues As ArrayList = GetValues(originalRow, colArr)
                Dim currentValues As ArrayList = GetValues(drv, colArr)
                For i = 0 To currentValues.Count - 1
                    Dim setString As String = ""
                    ' The rendered text is compared, so a change counts only when it changes the
                    ' literal that would be written.
                    If Not originalValues(i).Equals(currentValues(i)) Then
                        setString &= CStr(currentValues(i))
                    End If
                    If setString <> "" Then
                        setString = $"Set {setString.TrimStart(","c)}"
                        result &= $"UPDATE {dt.TableName} {setString} WHERE {DataGis.RowId}={keyValue}{Environment.NewLine}"
                    End If
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' Renders each non-key column as ", col=literal" for GetUpdateCommand. Strings are quoted,
        ''' Booleans become quoted "True" or "False", and dates become digit strings according to
        ''' the MapInfo column type. A null date becomes 0. Other values have "," replaced by ".",
        ''' so 2.5 rendered as "2,5" under a decimal-comma culture is written as 2.5.
        ''' </summary>
        Private Function GetValues(drv As DataRowView, colArr As ArrayList) As ArrayList
            Dim values As New ArrayList()
            For Each colName As String In colArr
                If colName <> MiDataGis.KeyColName Then
                    Dim val As Object = drv(colName)
                    Dim typeName As String = drv.DataView.Table.Columns(colName).DataType.FullName
                    If typeName = GetType(String).FullName Then
                        val = $", {colName}={MiDataGis.HandleQuotes(val.ToString())}"
                    ElseIf typeName = GetType(Boolean).FullName Then
                        val = $", {colName}={MiDataGis.HandleQuotes(ObjectExtensions.ConvertToBoolean(val, False).ToString())}"
                    ElseIf typeName = GetType(Date).FullName Then
                        ' Date shapes: a Date column gets yyyymmdd, a DateTime column gets
                        ' yyyymmddhhmmss followed by 000, and a Time column gets hhmmss followed
                        ' by 000.
                        If ObjectExtensions.IsDbNull(val) Then
                            val = $", {colName}=0"
                        Else
                            Dim dateVal As Date = CDate(val)
                            Select Case Column(colName).DataTyp
                                Case ITable.IColumn.ColDataType.Date
                                    val = $", {colName}={Format(dateVal.Year, "0000")}{Format(dateVal.Month, "00")}{Format(dateVal.Day, "00")}"
                                Case ITable.IColumn.ColDataType.DateTime
                                    val = $", {colName}={Format(dateVal.Year, "0000")}{Format(dateVal.Month, "00")}{Format(dateVal.Day, "00")}{Format(dateVal.Hour, "00")}{Format(dateVal.Minute, "00")}{Format(dateVal.Second, "00")}000"
                                Case ITable.IColumn.ColDataType.Time
                                    val = $", {colName}={Format(dateVal.Hour, "00")}{Format(dateVal.Minute, "00")}{Format(dateVal.Second, "00")}000"
                            End Select
                        End If
                    ElseIf typeName = GetType(Integer).FullName Then
                        val = $", {colName}={ObjectExtensions.ConvertToInt(val, 0).ToString().Replace(",", ".")}"
                    Else
                        val = $", {colName}={val.ToString().Replace(",", ".")}"
                    End If
                    values.Add(val)
                End If
            Next
            Return values
        End Function

        ''' <summary>
        ''' Builds one DELETE per deleted row, addressed by RowId. In a view filtered to Deleted
        ''' rows, DataRowView returns the original values, so the key can still be read. The filter
        ''' is reset to None because the same view is then passed to GetInsertCommand.
        ''' </summary>
        Private Function GetDeleteCommand(dv As DataView) As String
            Dim result As String = ""
            dv.RowStateFilter = DataViewRowState.Deleted
            For Each drv As DataRowView In dv
                If drv.Row.HasVersion(DataRowVersion.Original) Then
                    result &= $"DELETE FROM {dv.Table.TableName} WHERE {DataGis.RowId}={drv(MiDataGis.KeyColName)}{Environment.NewLine}"
                End If
            Next
            dv.RowStateFilter = DataViewRowState.None
            Return result
        End Function

        ''' <summary>
        ''' Builds one INSERT per added row, with every column of colArr and literals rendered as in
        ''' GetValues. colArr holds only MapInfo columns, so the auto-increment key is never sent
        ''' and MapInfo assigns the row id. A row with Name "A" and Count 3 gives "INSERT INTO t (
        ''' Name, Count) VALUES ( 'A', 3)", with the quoting supplied by HandleQuotes.
        ''' </summary>
        Private Function GetInsertCommand(dv As DataView, colArr As ArrayList) As String
            Dim result As String = ""
            dv.RowStateFilter = DataViewRowState.Added
            Dim drv As DataRowView
            Dim values As String
            Dim cols As String
            For Each drv In dv
                values = ""
                cols = ""
                For Each colName As String In colArr
                    cols &= $", {colName}"
                    Dim val As Object = drv(colName)
                    Dim typeName As String = dv.Table.Columns(colName).DataType.FullName
                    If typeName = GetType(String).FullName Then
                        values &= $", {MiDataGis.HandleQuotes(val.ToString())}"
                    ElseIf typeName = GetType(Boolean).FullName Then
                        values &= $", {MiDataGis.HandleQuotes(ObjectExtensions.ConvertToBoolean(val, False).ToString())}"
                    ElseIf typeName = GetType(Date).FullName Then
                        If ObjectExtensions.IsDbNull(val) Then
                            values &= ", 0"
                        Else
                            Dim dateVal As Date = CDate(val)
                            Select Case Column(colName).DataTyp
                                Case ITable.IColumn.ColDataType.Date
                                    values &= $", {Format(dateVal.Year, "0000")}{Format(dateVal.Month, "00")}{Format(dateVal.Day, "00")}"
                                Case ITable.IColumn.ColDataType.DateTime
                                    values &= $", {Format(dateVal.Year, "0000")}{Format(dateVal.Month, "00")}{Format(dateVal.Day, "00")}{Format(dateVal.Hour, "00")}{Format(dateVal.Minute, "00")}{Format(dateVal.Second, "00")}000"
                                Case ITable.IColumn.ColDataType.Time
                                    values &= $", {Format(dateVal.Hour, "00")}{Format(dateVal.Minute, "00")}{Format(dateVal.Second, "00")}000"
                            End Select
                        End If
                    ElseIf typeName = GetType(Integer).FullName Then
                        values &= $", {ObjectExtensions.ConvertToInt(val, 0).ToString().Replace(",", ".")}"
                    Else
                        values &= $", {val.ToString().Replace(",", ".")}"
                    End If
                Next
                ' TrimStart removes only the leading comma, so one space remains after "(". The
                ' command text tolerates that.
                cols = cols.TrimStart(","c)
                values = values.TrimStart(","c)
                result &= $"INSERT INTO {dv.Table.TableName} ({cols}) VALUES ({values}){vbCrLf}"
            Next
            dv.RowStateFilter = DataViewRowState.None
            Return result
        End Function

        ''' <summary>
        ''' Builds the empty DataTable for GetDataTable and records, per chosen column, its 1-based
        ''' MapInfo position and field type in miCols. Returns Nothing when the table is not open. A
        ''' null or empty list, or one starting with "*", takes every column. The RowId key column
        ''' is always appended last.
        ''' </summary>
        Private Function CreateDataTable(colList As List(Of String), ByRef miCols As List(Of MiColDef)) As DataTable
            Dim lastIndex As Integer
            Dim fields As Global.MapInfo.Interop.DMIFields
            Dim dt As DataTable
            Dim keyColumn As DataColumn
            If Not Open Then Return Nothing

            miCols = New List(Of MiColDef)
            fields = CType(CType(MiDataGis.MiMapGen().GetTable(Name), Global.MapInfo.Interop.DMITable).Fields, Global.MapInfo.Interop.DMIFields)
            dt = New DataTable(Name)
            If colList.IsNull() OrElse colList.Count = 0 OrElse colList.First() = "*" Then
                lastIndex = Columns.Count - 1
                For i = 0 To lastIndex
                    miCols.Add(New MiColDef() With {.Index = i + 1})
                Next
            Else
                lastIndex = -1
                For i = 0 To colList.Count - 1
                    ' Blank entries and entries starting with a double quote are skipped. Any
                    ' other name is resolved through Column(name).Index, so an unknown name fails
                    ' there.
                    If colList(i) <> "" AndAlso Not colList(i).Trim().StartsWithIC("""") Then
                        lastIndex += 1
                        miCols.Add(New MiColDef() With {.Index = Column(colList(i)).Index + 1})
                    End If
                Next
            End If
            For Each colDef In miCols
                ' COM field positions are zero-based, while miCols keeps MapBasic's 1-based
                ' numbering used in "tmpGT.colN", hence the -1 here and the +1 when the entries
                ' are built.
                Dim field As Global.MapInfo.Interop.DMIField = CType(fields.Item(colDef.Index - 1), Global.MapInfo.Interop.DMIField)
                Dim col As New DataColumn() With {.ColumnName = field.Name(), .Caption = .ColumnName, .AllowDBNull = False}
                colDef.ColType = field.Type()
                ' Maps field type codes to .NET types. Non-date columns are non-nullable with
                ' defaults ("" or 0 or False), so rows added by callers pass validation. Date and
                ' time types and unknown codes allow DBNull. The Decimal case also stores the
                ' field's decimal places in colDef.Length.
                Select Case colDef.ColType
                    Case 1
                        col.DataType = GetType(String)
                        col.DefaultValue = ""
                        col.MaxLength = CInt(field.Width())
                    Case 2
                        col.DataType = GetType(Decimal)
                        col.DefaultValue = 0
                        colDef.Length = field.DecimalPlaces()
                    Case 3
                        col.DataType = GetType(Integer)
                        col.DefaultValue = 0
                    Case 4
                        col.DataType = GetType(Short)
                        col.DefaultValue = 0
                    Case 5
                        col.AllowDBNull = True
                        col.DefaultValue = DBNull.Value
                        col.DataType = GetType(Date)
                        col.ExtendedProperties.Add("DataType", "Date")
                    Case 6
                        col.DataType = GetType(Boolean)
                        col.DefaultValue = False
                    Case 8
                        col.DataType = GetType(Double)
                        col.DefaultValue = 0
                    Case 37
                        col.AllowDBNull = True
                        col.DefaultValue = DBNull.Value
                        col.DataType = GetType(Date)
                    Case 38
                        col.AllowDBNull = True
                        col.DefaultValue = DBNull.Value
                        col.DataType = GetType(Date)
                    Case Else
                        col.AllowDBNull = True
                        col.DefaultValue = DBNull.Value
                        col.DataType = GetType(Object)
                End Select
                dt.Columns.Add(col)
            Next
            ' The key column added here is the one GetDataTable fills with record numbers and sets
            ' to auto-increment.
            keyColumn = New DataColumn() With {.ColumnName = DataGis.RowId, .DataType = Type.GetType("System.Int32"), .Caption = .ColumnName, .AllowDBNull = False}
            dt.Columns.Add(keyColumn)
            Return dt
        End Function

        Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
            Return MiDataGis.Execute(command, showErrMsg)
        End Function

        Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
            Return MiDataGis.ExecuteScalar(command, showErrMsg)
        End Function

        ''' <summary>
        ''' Native .tab files open directly; every other table type goes through the DBMS path.
        ''' </summary>
        Public Overrides Function OpenTable(tableParams As ITable.TableParams) As Boolean
            If tableParams.TableType = IGis.TableType.Tab Then
                Return OpenTabTable(tableParams)
            Else
                Return OpenDbmsTable(tableParams)
            End If
        End Function

        ''' <summary>
        ''' Opens a .tab file and applies the options in tableParams. A blank Name takes the table
        ''' name MapInfo derives from the path and opens without an alias; otherwise the table opens
        ''' as Name. A table already open under that name is closed when CloseIfOpen is set,
        ''' otherwise InfoException is raised. The table is always added to TableManager's base
        ''' table list.
        ''' </summary>
        Private Function OpenTabTable(tableParams As ITable.TableParams) As Boolean
            Dim tabName As String
            Dim withAlias As Boolean
            If Name.Trim() = "" Then
                tabName = MiDataGis.MiEval($"PathToTablename$({HandleQuotes(tableParams.Path)})")
                withAlias = False
            Else
                tabName = Name
                withAlias = True
            End If
            Dim existing As New TableInfo(tabName, MiDataGis)
            If existing.Open Then
                If tableParams.CloseIfOpen Then
                    existing.Close()
                Else
                    Throw New InfoException($"Eine Tabelle mit dem Namen [{tabName}] ist bereits geöffnet.", 0)
                End If
            End If
            ' Hide opens the table hidden; otherwise "interactive" is added to the command.
            Dim cmd As String = $"open table {HandleQuotes(tableParams.Path)}{If(withAlias, $" as {HandleQuotes(Name)}", "")}"
            If tableParams.ReadOnly Then cmd &= " ReadOnly"
            If tableParams.Hide Then
                cmd &= " hide"
            Else
                cmd &= " interactive"
            End If
            MiDataGis.MiDo(cmd)
            ' Each Set Table switch is applied on its own after opening, so any combination of
            ' flags can be used.
            If tableParams.UserEditOff Then MiDataGis.MiDo($"Set Table {tabName} UserEdit Off")
            If tableParams.FastEditOn Then MiDataGis.MiDo($"Set Table {tabName} FastEdit On")
            If tableParams.UndoOff Then MiDataGis.MiDo($"Set Table {tabName} Undo Off")
            If tableParams.UserMapOff Then MiDataGis.MiDo($"Set Table {tabName} UserMap Off")
            If tableParams.UserBrowseOff Then MiDataGis.MiDo($"Set Table {tabName} UserBrowse Off")
            If tableParams.UserCloseOff Then MiDataGis.MiDo($"Set Table {tabName} UserClose Off")
            If tableParams.UserRemoveMapOff Then MiDataGis.MiDo($"Set Table {tabName} UserRemoveMap Off")
            If tableParams.UserDisplayMapOff Then MiDataGis.MiDo($"Set Table {tabName} UserDisplayMap Off")
            If tableParams.AddToTempTabListe Then
                MiDataGis.AddToTempTabListe(tabName, tableParams.GroupName)
            End If
            ' A mappable table is added as a layer to the existing mapper window if
            ' GetMapperWindowId finds one, otherwise a new map is opened. A non-mappable table is
            ' shown in a browser.
            If tableParams.AddMap Then
                If (New TableInfo(tabName, MiDataGis)).Mappable Then
                    Dim app As New Application()
                    cmd = app.GetMapperWindowId()
                    If cmd.IsNotEmpty() Then
                        cmd = $"add map window {cmd} auto layer {tabName}"
                    Else
                        cmd = $"map from {tabName}"
                    End If
                    MiDataGis.MiDo(cmd)
                Else
                    MiDataGis.MiDo($"browse * from {tabName}")
                End If
            End If
            MiDataGis.TableManager.AddBaseTable(New TableManager.TableInfo() With {.Name = tabName, .TableType = IGis.TableType.Tab, .DataGis = DataGis})
            Return True
        End Function

        ''' <summary>
        ''' Opens a database table through MapInfo, either as a live Server Link Table or as a
        ''' registered ODBC/FDO table. With DbmsOpenType Register, only the open-state check runs
        ''' and True is returned without registering anything.
        ''' </summary>
        Private Function OpenDbmsTable(tableParams As ITable.TableParams) As Boolean
            Dim tabName As String
            Dim withAlias As Boolean
            If Name.Trim() = "" Then
                tabName = tableParams.DbmsTable
                withAlias = False
            Else
                tabName = Name
                withAlias = True
            End If
            ' Open checks this wrapper's own Name, so with a blank Name the check concerns the
            ' wrapper, not the DbmsTable name used below.
            If Open Then
                If tableParams.CloseIfOpen Then
                    Close()
                Else
                    If tableParams.DbmsOpenType = ITable.DbmsOpenType.Register Then
                        Throw New InfoException($"Eine Tabelle mit dem Namen {Name.Highlight()} ist bereits registriert.", 0)
                    End If
                    Throw New InfoException($"Eine Tabelle mit dem Namen {Name.Highlight()} ist bereits geöffnet.", 0)
                End If
            End If
            If tableParams.DbmsOpenType = ITable.DbmsOpenType.Register Then
                Return True
            End If

            Dim toolkit As String = ""
            Dim fromStr As String = ""
            Dim connStr As String = GetConnString(tableParams, toolkit, fromStr, True)
            Dim query As String = ""
            Dim colSelect As String = "*"
            ' A DbmsQuery starting with "Select" is used as the whole query. Any other text is
            ' treated as a column list, so "A, B" with table "s"."t" gives "Select A, B From
            ' "s"."t"".
            If tableParams.DbmsQuery.IsNotEmpty() Then
                If tableParams.DbmsQuery.StartsWithIC("Select") Then
                    query = tableParams.DbmsQuery
                Else
                    colSelect = tableParams.DbmsQuery
                End If
            End If
            If query.IsEmpty() Then
                query = $"Select {colSelect} From {fromStr}"
            End If
            Dim tabPath As String = Path.Combine(MiDataGis.TempPath, $"{tabName}.tab")
            If tableParams.Path.IsNotEmpty() Then
                tabPath = tableParams.Path
            End If
            Dim cmd As String
            ' The .tab file defaults to TempPath\<tabName>.tab unless tableParams.Path is given.
            If tableParams.DbmsOpenType = ITable.DbmsOpenType.Link Then
                MiDataGis.MiDo($"Server Link Table {HandleQuotes(query)} Using {HandleQuotes(connStr)} Toolkit {HandleQuotes(toolkit)} Into {tabName} File {HandleQuotes(tabPath)}")
            Else
                ' Cache is On only for DbmsOpenType Cache. Autokey defaults to On when
                ' tableParams.Autokey has no value.
                Dim cacheOnOff As String = (tableParams.DbmsOpenType = ITable.DbmsOpenType.Cache).ToOnOff()
                Dim autokeyOnOff As String = tableParams.Autokey.GetValueOrDefault(True).ToOnOff()
                MiDataGis.MiDo($"Register Table {HandleQuotes(tabName)} TYPE ODBC TABLE {HandleQuotes(query)} CONNECTION {HandleQuotes(connStr)} Toolkit {HandleQuotes(toolkit)} Cache {cacheOnOff} Autokey {autokeyOnOff} Versioned Off Workspace {HandleQuotes("")} ParentWorkspace {HandleQuotes("")} Into {HandleQuotes(tabPath)}")
                MiDataGis.MiDo($"open table {HandleQuotes(tabPath)}{If(withAlias, $" As {HandleQuotes(tabName)}", "")}{If(tableParams.ReadOnly, " ReadOnly", "")}{If(tableParams.Hide, " hide", "")}")
            End If
            If tableParams.AddToTempTabListe Then
                MiDataGis.AddToTempTabListe(tabName, tableParams.GroupName)
            End If
            If tableParams.AddMap Then
                If (New TableInfo(tabName, MiDataGis)).Mappable Then
                    Dim app As New Application()
                    cmd = app.GetMapperWindowId()
                    If cmd.IsNotEmpty() Then
                        cmd = $"add map window {cmd} auto layer {tabName}"
                    Else
                        cmd = $"map from {tabName}"
                    End If
                    MiDataGis.MiDo(cmd)
                Else
                    MiDataGis.MiDo($"browse * from {tabName}")
                End If
            End If
            ' Tables opened with NoAddToBaseTableList, as the SQLite export does, stay out of
            ' TableManager.
            If Not tableParams.NoAddToBaseTableList Then
                MiDataGis.TableManager.AddBaseTable(New TableManager.TableInfo() With {
                    .Name = tabName,
                    .TableType = tableParams.TableType,
                    .Schema = tableParams.DbmsSchema,
                    .DbSettings = tableParams.DbmsConnSettings,
                    .BaseName = tableParams.DbmsTable})
            End If
            Return True
        End Function

        ''' <summary>
        ''' Copies the table named tableParams.Name into a database table through a server
        ''' connection that is opened and closed inside this call. SQL Server gets the spatial
        ''' geometry type and SQLite gets ConvertObjects ON. Any exception is wrapped in one
        ''' carrying the table name and the original message. The result is MiDo's Boolean.
        ''' </summary>
        Public Overrides Function SaveAsDbmsTable(tableParams As ITable.TableParams, ByRef message As String) As Boolean
            Dim result As Boolean
            Try
                Dim toolkit As String = ""
                Dim fromStr As String = ""
                Dim connStr As String = GetConnString(tableParams, toolkit, fromStr, False)
                Dim tabPath As String = Path.Combine(MiDataGis.TempPath, $"{tableParams.DbmsTable}.tab")
                If tableParams.Path.IsNotEmpty() Then
                    tabPath = tableParams.Path
                End If
                ' Server_Connect returns the connection number as text. Non-numeric output becomes
                ' -1, and the Commit then fails, which the outer handler wraps.
                Dim connId As Integer = MiDataGis.MiEval($"Server_Connect( {HandleQuotes(toolkit)}, {HandleQuotes(connStr)} )").ConvertTo(-1)
                Dim spatialType As String = If(tableParams.TableType = IGis.TableType.SqlServer, "Type SQLServerSpatial Geometry", "")
                Dim convertObjects As String = If(tableParams.TableType = IGis.TableType.SQLite, "ConvertObjects ON", "")
                Try
                    result = MiDataGis.MiDo($"Commit Table {tableParams.Name} As {HandleQuotes(tabPath)} Type ODBC Connection {connId} Table {HandleQuotes(fromStr)} {spatialType} ConvertDateTime ON Interactive {convertObjects}")
                Finally
                    ' Disconnects quietly in Finally, so the connection is released even when the
                    ' Commit throws.
                    MiDataGis.MiDo($"Server {connId} Disconnect", False)
                End Try
                If Not tableParams.NoAddToBaseTableList Then
                    MiDataGis.TableManager.AddBaseTable(New TableManager.TableInfo() With {
                        .Name = tableParams.DbmsTable,
                        .TableType = tableParams.TableType,
                        .Schema = tableParams.DbmsSchema,
                        .DbSettings = tableParams.DbmsConnSettings,
                        .BaseName = tableParams.DbmsTable})
                End If
            Catch ex As Exception
                Throw New Exception($"SaveAsDbmsTable: Tabelle {tableParams.Name.Highlight()} konnte nicht in der Datenbank gespeichert werden!  {Environment.NewLine}{ex.Message.Highlight()}", ex)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Builds the connection string, the MapInfo toolkit name and the quoted table reference
        ''' for the database type. Missing connection settings are first loaded from TableManager by
        ''' DbmsId, and tableParams is ByRef, so the caller sees them. Types other than the four
        ''' cases leave all three values empty.
        ''' </summary>
        Private Function GetConnString(ByRef tableParams As ITable.TableParams, ByRef toolkit As String, ByRef fromStr As String, withApp As Boolean) As String
            Dim connStr As String = ""
            If tableParams.DbmsConnSettings.IsNull() Then
                tableParams.DbmsConnSettings = MiDataGis.TableManager.GetDbSettings(tableParams.DbmsId)
            End If
            Select Case tableParams.TableType
                Case IGis.TableType.SqlServer
                    ' Writes the ODBC DSN entries the SQL Server connection string refers to. A
                    ' non-empty return is only logged and does not stop the call.
                    Dim dsnResult As String = New Global.CynoDor.Data.Odbc(tableParams.DbmsConnSettings).CreateDsnEntries()
                    If dsnResult.IsNotEmpty() Then
                        Global.CynoDor.Project.Contracts.Globals.Info.Protocol.Write(New Exception(dsnResult))
                    End If
                    ' Without a user name, the current Windows account is used with a trusted
                    ' connection. APP= is added only when withApp is set, which is the case when
                    ' opening but not when saving.
                    Dim login As String = If(tableParams.DbmsConnSettings.UserName.IsNotEmpty(),
                                             $"UID={tableParams.DbmsConnSettings.UserName};PWD={tableParams.DbmsConnSettings.Password}",
                                             $"UID={Environment.UserName};Trusted_Connection=Yes")
                    connStr = $"DSN={Global.CynoDor.Contracts.Data.Extensions.GetParameter(tableParams.DbmsConnSettings, "dsn", "")};Description=SQLServer;{login};{If(withApp, "APP=CynoDor;", "")}WSID={Environment.MachineName};DATABASE={tableParams.DbmsConnSettings.Database};MARS_Connection=yes;"
                    toolkit = "ODBC"
                    fromStr = $"{tableParams.DbmsConnSettings.Database.Quote("""", """")}.{tableParams.DbmsSchema.Quote("""", """")}.{tableParams.DbmsTable.Quote("""", """")}"
                ' Oracle schema and table names are upper-cased before quoting, and a missing user
                ' name gives "UID=/;".
                Case IGis.TableType.Oracle
                    Dim login As String = If(tableParams.DbmsConnSettings.UserName.IsNotEmpty(),
                                             $"UID={tableParams.DbmsConnSettings.UserName};PWD={tableParams.DbmsConnSettings.Password}",
                                             "UID=/;")
                    connStr = $"SRVR={tableParams.DbmsConnSettings.Server};{login}"
                    toolkit = "ORAINET"
                    fromStr = $"{tableParams.DbmsSchema.ToUpper().Quote("""", """")}.{tableParams.DbmsTable.ToUpper().Quote("""", """")}"
                Case IGis.TableType.PostgreSQL
                    ' The cast throws InvalidCastException if the settings object is not a
                    ' PgSettings.
                    Dim pgSettings As PgSettings = CType(tableParams.DbmsConnSettings, PgSettings)
                    connStr = "Driver={PostgreSQL ANSI};" & $"Server={pgSettings.Server};Port={pgSettings.Port};Database={pgSettings.Database};Uid={pgSettings.UserName};Pwd={pgSettings.Password}"
                    connStr &= ";SSLmode=disable;ReadOnly=0;Protocol=7.4;FakeOidIndex=0;ShowOidColumn=0;RowVersioning=0;ShowSystemTables=0;ConnSettings=;Fetch=100;UnknownSizes=0;MaxVarcharSize=255;MaxLongVarcharSize=8190;Debug=0;CommLog=0;UseDeclareFetch=0;TextAsLongVarchar=1;UnknownsAsLongVarchar=0;BoolsAsChar=1;Parse=0;ExtraSysTablePrefixes=dd_;LFConversion=1;UpdatableCursors=1;TrueIsMinus1=0;BI=0;ByteaAsLongVarBinary=0;UseServerSidePrepare=0;LowerCaseIdentifier=0;GssAuthUseGSS=0;XaOpt=1;"
                    toolkit = "ODBC"
                    fromStr = $"{tableParams.DbmsSchema.Quote("""", """")}.{tableParams.DbmsTable.Quote("""", """")}"
                ' SQLite goes through the FDO toolkit with the database path as File and the
                ' unquoted table name.
                Case IGis.TableType.SQLite
                    connStr = $"File={tableParams.DbmsConnSettings.Database};PROVIDER=OSGeo.SQLite;UseFdoMetadata=TRUE;UseMapCatalog=FALSE;CanCreateDatastore=TRUE"
                    toolkit = "FDO"
                    fromStr = $"{tableParams.DbmsTable}"
            End Select
            Return connStr
        End Function

        ''' <summary>
        ''' Checks only for the file at params.Path; a table open in MapInfo without such a file
        ''' counts as not existing.
        ''' </summary>
        Public Overrides Function TableExists(params As ITable.TableParams) As Boolean
            Return File.Exists(params.Path)
        End Function

        ''' <summary>
        ''' A table that is not open is skipped, so Close can be called on any name without error.
        ''' </summary>
        Public Overrides Sub Close()
            If Open Then
                MiDataGis.MiDo($"Close Table {Name} Interactive")
            End If
        End Sub

        ''' <summary>
        ''' Drop Table removes the files. If it fails quietly, the table is at least closed. A table
        ''' that is not open is left alone.
        ''' </summary>
        Public Overrides Sub Drop()
            If Open AndAlso Not MiDataGis.MiDo($"Drop Table {Name}", False) Then
                Close()
            End If
        End Sub

        Public Overrides Sub Commit()
            MiDataGis.MiDo($"COMMIT Table {Name} Interactive")
        End Sub

        ''' <summary>
        ''' Commit(path) commits as a Native file.
        ''' </summary>
        Public Overrides Sub Commit(path As String)
            Commit(path, "Native")
        End Sub

        ''' <summary>
        ''' The type text is inserted verbatim, so callers can append extra clauses;
        ''' CreateTmpPrepareTable passes a charset and Interactive this way.
        ''' </summary>
        Public Overrides Sub Commit(path As String, [type] As String)
            MiDataGis.MiDo($" COMMIT Table {Name} as {MiDataGis.HandleQuotes(path)} TYPE {[type]}")
        End Sub

        ''' <summary>
        ''' Enum values are interpolated by member name, so their names must match the MapBasic
        ''' keywords.
        ''' </summary>
        Public Overrides Sub Commit(interactive As Boolean, commitAutomatic As ITable.CommitAutomatic, convertObjects As ITable.ConvertObjects)
            MiDataGis.MiDo($"COMMIT Table {Name} {If(interactive, "Interactive", "")} Automatic {commitAutomatic} ConvertObjects {convertObjects}")
        End Sub

        Public Overrides Sub Rollback()
            MiDataGis.MiDo($"ROLLBACK Table {Name}")
        End Sub

        ''' <summary>
        ''' Server Refresh is sent quietly and only for open tables; a non-server table simply gives
        ''' a suppressed error.
        ''' </summary>
        Public Overrides Sub Refresh()
            If Open Then
                MiDataGis.MiDo($"Server Refresh {Name}", False)
            End If
        End Sub

        ''' <summary>
        ''' Writes this table into an Access database table through a temporary copy. Large tables
        ''' (more than 500 rows) with an indexed column go through a DBF export. Otherwise
        ''' ColMapinfoId is removed through a projected copy when present. Finally the temporary
        ''' table is closed and its files are deleted.
        ''' </summary>
        Public Overrides Sub Export2Mdb(filName As String, tblName As String)
            Dim tmpName As String = $"tmpMDBExport_{Path.GetFileNameWithoutExtension(Path.GetRandomFileName())}"
            Dim mdbTabFile As String = Path.Combine(MiDataGis.TempPath, $"{tmpName}MDB.tab")
            Dim mdbAidFile As String = Path.Combine(MiDataGis.TempPath, $"{tmpName}MDB.aid")
            Dim dbfFile As String = Path.Combine(MiDataGis.TempPath, $"{tmpName}.dbf")
            Dim tabFile As String = Path.Combine(MiDataGis.TempPath, $"{tmpName}.tab")
            Dim sourceName As String = Name
            Dim hasIndex As Boolean = False
            Try
                MiDataGis.Table(tmpName).Close()
                ' Column indexes are checked only above 500 rows, so smaller tables always take
                ' the direct path.
                If Rows.Count > 500 Then
                    For i = 0 To Columns.Count - 1
                        If Column(i).IsIndexed Then
                            hasIndex = True
                            Exit For
                        End If
                    Next
                End If
                If hasIndex Then
                    DeleteFile(dbfFile)
                    DeleteFile(tabFile)
                    ' The table is exported to DBF, registered as a .tab and opened. Opened
                    ' without an alias, it takes the name of the .tab file, which is tmpName, so
                    ' Table(tmpName) refers to it.
                    MiDataGis.MiDo($"Export {Name} Into {MiDataGis.HandleQuotes(dbfFile)} Type ""DBF"" CharSet ""WindowsLatin1""")
                    MiDataGis.MiDo($"Register Table {MiDataGis.HandleQuotes(dbfFile)} TYPE ""DBF"" Charset ""WindowsLatin1"" Into {MiDataGis.HandleQuotes(tabFile)}")
                    MiDataGis.MiDo($"Open Table {MiDataGis.HandleQuotes(tabFile)}")
                    ' Any column whose name changed on the way through DBF is renamed back to the
                    ' source name, position by position.
                    For i = 0 To Columns.Count - 1
                        Dim colName As String = Column(i).Name
                        Dim tmpColName As String = MiDataGis.Table(tmpName).Column(i).Name
                        If colName <> tmpColName Then
                            Dim cmd As String = $"Alter Table ""{tmpName}"" ( rename {tmpColName} {colName} )"
                            MiDataGis.MiDo(cmd)
                        End If
                    Next
                    sourceName = tmpName
                Else
                    Dim colList As List(Of String) = Columns.GetList()
                    If ColMapinfoId.IsIn(colList.ToArray()) Then
                        colList.RemoveAll(Function(i) i.IsEqual(ColMapinfoId, True))
                        MiDataGis.CreateTempTable(Name, tmpName, colList)
                        sourceName = tmpName
                    End If
                End If
                ' Commits whichever source was chosen into the Access file as tblName. The .tab
                ' and .aid files this writes go to TempPath and are removed below.
                MiDataGis.MiDo($"Commit Table {sourceName} As {MiDataGis.HandleQuotes(mdbTabFile)} Type Access Database {MiDataGis.HandleQuotes(filName)} Version 4.0 Table {MiDataGis.HandleQuotes(tblName)}")
            Finally
                MiDataGis.Table(tmpName).Close()
                Dim tries As Integer = 0
                Dim done As Boolean = False
                ' Tries to delete the temporary files up to 10 times without pausing. Failures
                ' after the tenth attempt are ignored.
                Do
                    Try
                        DeleteFile(tabFile)
                        DeleteFile(dbfFile)
                        DeleteFile(mdbTabFile)
                        DeleteFile(mdbAidFile)
                        done = True
                    Catch ex As Exception
                        tries += 1
                        If tries > 9 Then done = True
                    End Try
                Loop While Not done
            End Try
        End Sub

        ''' <summary>
        ''' Writes a header row (Titles) and overwrites the file. ISO8859_1 matches the encoding
        ''' GetDataTableFromCsvFile reads with.
        ''' </summary>
        Public Overrides Sub ExportCsv(filName As String)
            MiDataGis.MiDo($"Export {Name} Into ""{filName}"" Type ""CSV"" Charset ""ISO8859_1"" Titles Overwrite")
        End Sub

        ''' <summary>
        ''' Builds XML from a CSV export: a DocumentElement root, one element per data line named
        ''' after the table, and one child per header column. Chosen columns are first projected
        ''' into tmpXmlExport. The temporary file is deleted in Finally.
        ''' </summary>
        Public Overrides Function ToXml(columnNames As List(Of String)) As XElement
            Dim tmpFile As String = Path.GetTempFileName()
            Try
                If columnNames.IsNull() OrElse columnNames.Count = 0 Then
                    ExportCsv(tmpFile)
                Else
                    Dim tmpTable As ITable = MiDataGis.CreateTempTable(Name, "tmpXmlExport", columnNames)
                    tmpTable.ExportCsv(tmpFile)
                    tmpTable.Close()
                End If
                Dim lines As String() = File.ReadAllLines(tmpFile)
                ' Header names have their surrounding double quotes trimmed. Data lines are split
                ' on plain commas, and the i-th piece is named after the i-th header.
                Dim headers As String() = lines(0).Split(","c).Select(Function(x) x.Trim(""""c)).ToArray()
                Return New XElement("DocumentElement",
                    lines.Where(Function(line, index) index > 0).Select(
                        Function(line) New XElement(Name,
                            line.Split(","c).Select(Function(column, index) New XElement(headers(index), column)))))
            Finally
                DeleteFile(tmpFile)
            End Try
        End Function

        ''' <summary>
        ''' Same CSV route as ToXml but parsed into a DataTable, so every column is a String column.
        ''' Callers that need MapInfo types use GetDataTable instead.
        ''' </summary>
        Public Overrides Function ToDataTable(columnNames As List(Of String)) As DataTable
            Dim tmpFile As String = Path.GetTempFileName()
            Try
                If columnNames.IsNull() OrElse columnNames.Count = 0 Then
                    ExportCsv(tmpFile)
                Else
                    Dim tmpTable As ITable = MiDataGis.CreateTempTable(Name, "tmpCsvExport", columnNames)
                    tmpTable.ExportCsv(tmpFile)
                    tmpTable.Close()
                End If
                Return GetDataTableFromCsvFile(tmpFile)
            Finally
                DeleteFile(tmpFile)
            End Try
        End Function

        ''' <summary>
        ''' The first CSV record provides the column names, and each later record becomes one row.
        ''' Quoted fields may contain commas, because TextFieldParser handles the quotes.
        ''' </summary>
        Private Shared Function GetDataTableFromCsvFile(csvFilePath As String) As DataTable
            Dim csvData As New DataTable()
            Try
                Using csvReader As New FileIO.TextFieldParser(csvFilePath, Encoding.GetEncoding("iso-8859-1"))
                    csvReader.SetDelimiters(",")
                    csvReader.HasFieldsEnclosedInQuotes = True
                    Dim colFields As String() = csvReader.ReadFields()
                    For Each column As String In colFields
                        Dim newColumn As New DataColumn(column) With {.AllowDBNull = True}
                        csvData.Columns.Add(newColumn)
                    Next
                    While Not csvReader.EndOfData
                        Dim fieldData As String() = csvReader.ReadFields()
                        For i = 0 To fieldData.Length - 1
                            ' Empty fields are passed as Nothing instead of "", so they do not
                            ' arrive as empty strings.
                            If fieldData(i) = "" Then
                                fieldData(i) = Nothing
                            End If
                        Next
                        csvData.Rows.Add(fieldData)
                    End While
                End Using
            Catch ex As Exception
                Throw
            End Try
            Return csvData
        End Function

        Private Sub DeleteFile(path As String)
            If File.Exists(path) Then
                File.Delete(path)
            End If
        End Sub

        ''' <summary>
        ''' Reads one value as text. The RowId column gives index + 1 without reading the row. A
        ''' Date column's 8-digit value becomes a culture-formatted short date, and any other length
        ''' gives "". Other columns give the raw COM value. A table without rows gives Nothing.
        ''' </summary>
        Public Overrides Function GetRawValue(colName As String, index As Integer) As Object
            Dim value As String = Nothing
            MiDataGis.MiDo($"Fetch rec {index} from {Name}")
            Dim miRows As Global.MapInfo.Interop.DMIRows = CType(CType(MiDataGis.MiMapGen().GetTable(Name), Global.MapInfo.Interop.DMITable).Rows, Global.MapInfo.Interop.DMIRows)
            If miRows.Count > 0 Then
                Dim miRow As Global.MapInfo.Interop.DMIRow = CType(miRows.Item(index), Global.MapInfo.Interop.DMIRow)
                If colName = MiDataGis.KeyColName Then
                    value = (index + 1).ToString()
                    Return value
                End If
                value = miRow(colName)
                ' Date columns arrive as 8 digits split 4+2+2 into year, month and day, the same
                ' layout that ParseToObject reads.
                If Column(colName).DataTyp = ITable.IColumn.ColDataType.Date Then
                    If value.Length = 8 Then
                        Dim yearVal As Integer = CInt(value.Substring(0, 4))
                        Dim monthVal As Integer = CInt(value.Substring(4, 2))
                        Dim dayVal As Integer = CInt(value.Substring(6, 2))
                        Dim dateVal As New Date(yearVal, monthVal, dayVal)
                        Return dateVal.ToShortDateString()
                    End If
                    Return ""
                End If
            End If
            Return value
        End Function

        ''' <summary>
        ''' Registers an Access table under this wrapper's name as a .tab file; the table is not
        ''' opened here.
        ''' </summary>
        Public Overrides Sub SaveAsAccess(mdbFile As String, tabFile As String)
            MiDataGis.MiDo($"Register Table {HandleQuotes(mdbFile)} Type ACCESS Table {HandleQuotes(Name)} Into {HandleQuotes(tabFile)}")
        End Sub

        ''' <summary>
        ''' Runs one command, optionally committing it, and retries on the MapInfo error codes
        ''' listed below. A retry only happens when MiDo throws; after each failure the table is
        ''' rolled back quietly. Returns True once no exception remains.
        ''' </summary>
        Public Overrides Function RunUpdateCommand(cmd As String, commit As Boolean) As Boolean
            Dim tries As Integer = 0
            Dim retry As Boolean = True
            While retry
                tries += 1
                ' Attempts 1–6 may retry. On the 7th, retry becomes False, so a retryable error
                ' then raises the WarningException.
                If tries > 6 Then retry = False
                Try
                    MiDataGis.MiDo(cmd)
                    If commit Then
                        MiDataGis.MiDo($"COMMIT TABLE {Name}")
                    End If
                    retry = False
                Catch ex As Exception
                    ' The MapInfo code is reduced by 1000 before matching, so code 1448 is handled
                    ' as 448. Codes 448, 825 and 1342 are retried after 10 ms. 650 is reported as
                    ' a missing graphical object. Anything else is thrown at once as an invalid
                    ' SQL statement, with the command text in the message.
                    Dim errCode As Integer = MiDataGis.MiLastErrorCode() - 1000
                    MiDataGis.MiDo($"Rollback table {Name}", False)
                    Select Case errCode
                        Case 448, 825, 1342
                            If Not retry Then
                                Throw New WarningException(String.Format(Global.CynoDor.Resources.Resources.WRN_0020, Name), 0)
                            End If
                            Thread.Sleep(10)
                        Case 650
                            Throw New InvalidOperationException($"Es wurde kein graphisches Objekt gefunden. --> {cmd}", ex)
                        Case Else
                            Throw New InvalidOperationException($"Ungülte SQL Anweisung: {cmd}", ex)
                    End Select
                End Try
            End While
            Return True
        End Function

        ''' <summary>
        ''' The enum member name becomes the Set Table keyword, and the Boolean becomes On or Off.
        ''' </summary>
        Public Overrides Function SetTable(setting As TableSet, setOn As Boolean) As Boolean
            MiDataGis.MiDo($"Set Table {Name} {EnumExtensions.GetEnumName(setting)} {setOn.ToOnOff()}")
            Return True
        End Function

        ''' <summary>
        ''' The DELETE runs only when TableInfo reports a count above 0, and nothing is committed
        ''' here.
        ''' </summary>
        Public Overrides Sub DeleteAllRows()
            If MiTableInfo(8, True).ConvertTo(0) > 0 Then
                RunUpdateCommand($"DELETE FROM {Name}", False)
            End If
        End Sub

        ''' <summary>
        ''' Quotes the table name, so names that need quoting in MapBasic still work in TableInfo
        ''' calls.
        ''' </summary>
        Private Function MiTableInfo(infoParameter As Integer, Optional showErrMsg As Boolean = True) As String
            Return MiDataGis.MiEval($"TableInfo({HandleQuotes(Name)}, {infoParameter})", showErrMsg)
        End Function

        ''' <summary>
        ''' Copies the first object of selectionTableName into the obj of every row of this table;
        ''' the update has no WHERE. The variable is undimmed before and after, so a stale one
        ''' cannot block the Dim.
        ''' </summary>
        Public Overrides Sub UpdateTableObjectWithFirstSelTabObject(selectionTableName As String)
            MiDataGis.MiDo("Undim TmpDevOBJ", False)
            MiDataGis.MiDo("Dim TmpDevOBJ as Object", False)
            MiDataGis.MiDo($"Fetch first from {selectionTableName} TmpDevOBJ = {selectionTableName}.obj")
            MiDataGis.MiDo($"update {Name} set obj= TmpDevOBJ")
            MiDataGis.MiDo("Undim TmpDevOBJ", False)
        End Sub

        ''' <summary>
        ''' Computes the centre of the table bounds in MapBasic, pairing TableInfo 20 with 22 for X
        ''' and 21 with 23 for Y. Values 10 and 30 give X = 20. The text is parsed with
        ''' MiNumberFormat.
        ''' </summary>
        Public Function GetCentroid() As Geometry.Point
            Dim xString As String = MiDataGis.MiEval($"((TableInfo({HandleQuotes(Name)}, {20}) + TableInfo({HandleQuotes(Name)}, {22})) / 2)")
            Dim yString As String = MiDataGis.MiEval($"((TableInfo({HandleQuotes(Name)}, {21}) + TableInfo({HandleQuotes(Name)}, {23})) / 2)")
            Dim xVal As Double = Convert.ToDouble(xString, MiDataGis.MiNumberFormat)
            Dim yVal As Double = Convert.ToDouble(yString, MiDataGis.MiNumberFormat)
            Return New Geometry.Point() With {.X = xVal, .Y = yVal}
        End Function

        ''' <summary>
        ''' Takes the differences of the same bound pairs, so values 10 and 30 give a size of 20 in
        ''' X.
        ''' </summary>
        Public Function GetSize() As Geometry.Size
            Dim xString As String = MiDataGis.MiEval($"(TableInfo({HandleQuotes(Name)}, {22}) - TableInfo({HandleQuotes(Name)}, {20}))")
            Dim yString As String = MiDataGis.MiEval($"(TableInfo({HandleQuotes(Name)}, {23}) - TableInfo({HandleQuotes(Name)}, {21}))")
            Dim xVal As Double = Convert.ToDouble(xString, MiDataGis.MiNumberFormat)
            Dim yVal As Double = Convert.ToDouble(yString, MiDataGis.MiNumberFormat)
            Return New Geometry.Size() With {.X = xVal, .Y = yVal}
        End Function

        Public Overrides Function HandleQuotes(val As String) As String
            Return MiDataGis.HandleQuotes(val)
        End Function

        ''' <summary>
        ''' The SQL text is returned unchanged.
        ''' </summary>
        Public Overrides Function ReplaceQuotes(sql As String) As String
            Return sql
        End Function

        Public Overrides Function GetExpression(expression As DbExpression, ParamArray arguments As String()) As String
            Return MiDataGis.GetExpression(expression, arguments)
        End Function

        ''' <summary>
        ''' One chosen column for GetDataTable: Index is the 1-based MapInfo position, ColType the
        ''' field type code, and Length the decimal places for Decimal fields.
        ''' </summary>
        Private Class MiColDef
            Public Property Index As Integer
            Public Property ColType As Integer
            Public Property Length As Integer
        End Class

        ''' <summary>
        ''' Stands for one column, created either by name or by index; the other is resolved lazily
        ''' through MapBasic ColumnInfo(). The RowId column is answered locally for every property,
        ''' since MapInfo has no real column for it.
        ''' </summary>
        Protected Class ColumnInfo
            Inherits BaseDataGis.BaseTableInfo.BaseColumnInfo

            ''' <summary>
            ''' _name Nothing means "look the name up by index"; _index -1 means "look the index up
            ''' by name".
            ''' </summary>
            Private _name As String
            Private _index As Integer

            Private ReadOnly Property MiDataGis As Data
                Get
                    Return CType(Me.BaseDataGis, Data)
                End Get
            End Property

            Private ReadOnly Property MiTableInfo As TableInfo
                Get
                    Return CType(Me.BaseTableInfo, TableInfo)
                End Get
            End Property

            ''' <summary>
            ''' Checks a non-key column quietly with ColumnInfo. An empty result clears both cached
            ''' fields and returns False. The RowId column always exists.
            ''' </summary>
            Public Overrides ReadOnly Property Exists As Boolean
                Get
                    If Name <> MiDataGis.KeyColName Then
                        If MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},{Name},{1})", False).IsEmpty() Then
                            _name = Nothing
                            _index = -1
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                End Get
            End Property

            Public Overrides ReadOnly Property Caption As String
                Get
                    Throw New NotImplementedException("Caption")
                End Get
            End Property

            ''' <summary>
            ''' A wrapper built by index resolves its name through the positional alias "colN", so
            ''' index 0 asks for "col1". The result is cached.
            ''' </summary>
            Public Overrides ReadOnly Property Name As String
                Get
                    If _name.IsNull() Then
                        _name = MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},""col{Index + 1}"",{1})", False)
                    End If
                    Return _name
                End Get
            End Property

            ''' <summary>
            ''' The position is resolved lazily from ColumnInfo, and MapBasic's 1-based value is
            ''' reduced by 1. The RowId column counts as 0. A wrapper with neither name nor index
            ''' gives -1.
            ''' </summary>
            Public Overrides ReadOnly Property Index As Integer
                Get
                    If _index = -1 Then
                        If _name Is Nothing Then Return -1
                        If Name <> MiDataGis.KeyColName Then
                            Try
                                _index = Integer.Parse(MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},{Name},{2})", False)) - 1
                            Catch ex As Exception
                                Throw New Exception($"Fehler beim Ermitteln der Spalte {Name}", ex)
                            End Try
                        Else
                            _index = 0
                        End If
                    End If
                    Return _index
                End Get
            End Property

            ''' <summary>
            ''' Maps MapInfo column type codes to ColDataType. Errors are shown for this lookup. The
            ''' RowId column, and any code not listed, give Integer.
            ''' </summary>
            Public Overrides ReadOnly Property DataTyp As ITable.IColumn.ColDataType
                Get
                    If Name <> MiDataGis.KeyColName Then
                        Select Case CInt(MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},{Name},{3})", True))
                            Case 1
                                Return ITable.IColumn.ColDataType.Varchar
                            Case 2
                                Return ITable.IColumn.ColDataType.DecimalType
                            Case 3
                                Return ITable.IColumn.ColDataType.Integer
                            Case 4
                                Return ITable.IColumn.ColDataType.Smallint
                            Case 5
                                Return ITable.IColumn.ColDataType.Date
                            Case 6
                                Return ITable.IColumn.ColDataType.Boolean
                            Case 7
                                Return ITable.IColumn.ColDataType.Graphic
                            Case 8
                                Return ITable.IColumn.ColDataType.Float
                            Case 37
                                Return ITable.IColumn.ColDataType.Time
                            Case 38
                                Return ITable.IColumn.ColDataType.DateTime
                        End Select
                    End If
                    Return ITable.IColumn.ColDataType.Integer
                End Get
            End Property

            ''' <summary>
            ''' Width, DecPlaces and IsIndexed ask MapInfo for real columns and give 0 or False for
            ''' the RowId column.
            ''' </summary>
            Public Overrides ReadOnly Property Width As Integer
                Get
                    If Name <> MiDataGis.KeyColName Then
                        Return CInt(MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},{Name},{4})", True))
                    Else
                        Return 0
                    End If
                End Get
            End Property

            Public Overrides ReadOnly Property DecPlaces As Integer
                Get
                    If Name <> MiDataGis.KeyColName Then
                        Return CInt(MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},{Name},{5})", True))
                    Else
                        Return 0
                    End If
                End Get
            End Property

            Public Overrides ReadOnly Property IsIndexed As Boolean
                Get
                    If Name <> MiDataGis.KeyColName Then
                        Return MiDataGis.MiEval($"ColumnInfo({MiDataGis.HandleQuotes(Table.Name)},{Name},{6})", True).ToBool()
                    Else
                        Return False
                    End If
                End Get
            End Property

            Public Sub New(table As TableInfo, dataGis As Data)
                MyBase.New(table, dataGis)
            End Sub

            Public Sub New(table As TableInfo, name As String, dataGis As Data)
                MyBase.New(table, dataGis)
                _name = name
                _index = -1
            End Sub

            Public Sub New(table As TableInfo, index As Integer, dataGis As Data)
                MyBase.New(table, dataGis)
                _index = index
            End Sub

            ''' <summary>
            ''' The aggregate enum's member name becomes the MapBasic function, so Max gives "Select
            ''' Max(col) from t". The tmpScalar scratch table is closed first so the scalar query
            ''' can use that name again. The typed variants parse the text, Double with
            ''' CultureInfoEn.
            ''' </summary>
            Public Overrides Function ExecuteScalarAggregateString(funct As ITable.IColumn.AggregateFunction) As String
                MiDataGis.Table("tmpScalar").Close()
                Return MiDataGis.ExecuteScalar($"Select {funct}({Name}) from {Table.Name}", True)
            End Function

            Public Overrides Function ExecuteScalarAggregateLong(funktion As ITable.IColumn.AggregateFunction) As Long
                Return Long.Parse(ExecuteScalarAggregateString(funktion))
            End Function

            Public Overrides Function ExecuteScalarAggregateInteger(funktion As ITable.IColumn.AggregateFunction) As Integer
                Return Integer.Parse(ExecuteScalarAggregateString(funktion))
            End Function

            Public Overrides Function ExecuteScalarAggregateDouble(funktion As ITable.IColumn.AggregateFunction) As Double
                Return Double.Parse(ExecuteScalarAggregateString(funktion), Globals.CultureInfoEn)
            End Function

            ''' <summary>
            ''' Replaces targetTable with a native copy of the source under TempPath. Any existing
            ''' table of that name is dropped, the source is committed with a WindowsLatin1 charset,
            ''' and the copy is opened under targetTable.
            ''' </summary>
            Private Sub CreateTmpPrepareTable(sourceTableName As String, targetTable As String)
                Dim target As ITable = MiDataGis.Table(targetTable)
                target.Drop()
                Dim tabPath As String = Path.Combine(MiDataGis.TempPath, $"{targetTable}.tab")
                MiDataGis.Table(sourceTableName).Commit(tabPath, "NATIVE Charset ""WindowsLatin1"" Interactive")
                target.OpenTable(tabPath, False, True)
            End Sub

            ''' <summary>
            ''' Computes fkt into this column on a copy and returns the copy's name, leaving the
            ''' original table unchanged. The name is TmpPrepareTableName plus at most 18 characters
            ''' of the column name.
            ''' </summary>
            Public Overrides Function PrepareFunctionValue(fkt As String) As String
                Dim tmpTableName As String = TmpPrepareTableName & Name.TrimToMaxLength(18)
                CreateTmpPrepareTable(Table.Name, tmpTableName)
                MiTableInfo.RunUpdateCommand($"UPDATE {tmpTableName} SET {Name} = {fkt}", False)
                Return tmpTableName
            End Function

            Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo()) As String
                Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
            End Function

            ''' <summary>
            ''' The linked variant fills the copy through DoUpdateWithFunction, with the copy as the
            ''' target instead of this table.
            ''' </summary>
            Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), dynamic As Boolean) As String
                Dim tmpTableName As String = TmpPrepareTableName & Name.TrimToMaxLength(18)
                CreateTmpPrepareTable(Table.Name, tmpTableName)
                DoUpdateWithFunction(fkt, fromTableName, tmpTableName, linkInfos, dynamic)
                Return tmpTableName
            End Function

            Public Overrides Sub UpdateWithFunction(fkt As String)
                MiTableInfo.RunUpdateCommand($"UPDATE {Table.Name} SET {Name} = {fkt}", False)
            End Sub

            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo())
                UpdateWithFunction(fkt, fromTableName, linkInfos, False)
            End Sub

            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), dynamic As Boolean)
                DoUpdateWithFunction(fkt, fromTableName, linkInfos, dynamic)
            End Sub

            Private Sub DoUpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), dynamic As Boolean)
                Dim sourceTableName As String = Table.Name
                DoUpdateWithFunction(fkt, fromTableName, sourceTableName, linkInfos, dynamic)
            End Sub

            ''' <summary>
            ''' Fills this column from fromTableName through fkt, using ADD COLUMN … SET TO. If
            ''' Rows.Count differs from the count TableInfo reports, the work goes through the copy
            ''' tmpUpdateFunct, which is closed at the end. A single non-Overlaps link builds the
            ''' command directly. Two query tables fall back to a scalar value. Any other
            ''' combination changes nothing.
            ''' </summary>
            Private Sub DoUpdateWithFunction(fkt As String, fromTableName As String, sourceTableName As String, linkInfos As ILink.LinkInfo(), dynamic As Boolean)
                Dim closeSource As Boolean = False
                If Table.Rows.Count <> MiDataGis.MiEval($"TableInfo({MiDataGis.HandleQuotes(Table.Name)}, {8})", False).ConvertTo(0) Then
                    closeSource = True
                    sourceTableName = "tmpUpdateFunct"
                    MiDataGis.MiDo($"SELECT * FROM {Table.Name} INTO {sourceTableName} NOSELECT")
                End If
                If linkInfos Is Nothing Then
                    Throw New Exception(Global.CynoDor.Resources.Resources.ERR_0065)
                End If
                If linkInfos.Length = 1 AndAlso linkInfos(0).Verbindung <> ILink.LinkVerbindung.Overlaps Then
                    ' dynamic adds the column as Char(254) and appends DYNAMIC. A Regular link
                    ' with keys A and B and fkt "Sum(x)" gives "ADD COLUMN t (col) FROM f SET TO
                    ' Sum(x) WHERE A = B".
                    Dim cmd As String = $"ADD COLUMN {sourceTableName} ({Name}{If(dynamic, " Char(254)", "")}) FROM {fromTableName} SET TO {fkt}"
                    ' Contains and Within use the keyword forms, Die_Alle adds no WHERE, and any
                    ' other kind writes its enum name after WHERE.
                    Select Case linkInfos(0).Verbindung
                        Case ILink.LinkVerbindung.Regular
                            cmd &= $" WHERE {linkInfos(0).VonTabKey} = {linkInfos(0).NachTabKey}"
                        Case ILink.LinkVerbindung.Contains
                            cmd &= " WHERE CONTAINS"
                        Case ILink.LinkVerbindung.Within
                            cmd &= " WHERE WITHIN"
                        Case ILink.LinkVerbindung.Die_Alle
                        Case Else
                            cmd &= $" WHERE {linkInfos(0).Verbindung}"
                    End Select
                    If dynamic Then
                        cmd &= " DYNAMIC"
                    End If
                    MiTableInfo.RunUpdateCommand(cmd, False)
                ElseIf MiTableInfo.TabType = TabInfoType.Result AndAlso (New TableInfo(fromTableName, MiDataGis)).TabType = TabInfoType.Result Then
                    Dim value As String = MiDataGis.ExecuteScalar($"SELECT {fkt} FROM {fromTableName}", True)
                    If dynamic Then
                        MiTableInfo.RunUpdateCommand($"ADD COLUMN {sourceTableName} ({Name} Char(254)) FROM {fromTableName} SET TO {value} WHERE col1=col1", False)
                    Else
                        UpdateWithValue(value)
                    End If
                End If
                If closeSource Then
                    MiDataGis.Table(sourceTableName).Close()
                End If
            End Sub

            ''' <summary>
            ''' Writes one value into every row of the column. Boolean, text, date and time values
            ''' are quoted. Empty integer text becomes 0. Float and Decimal text become 0 when empty
            ''' and have "," replaced by ".", so "2,5" is written as 2.5. Graphic and any other type
            ''' raise NotSupportedException.
            ''' </summary>
            Public Overrides Sub UpdateWithValue(value As String)
                Select Case DataTyp
                    Case ITable.IColumn.ColDataType.Boolean,
                         ITable.IColumn.ColDataType.Varchar,
                         ITable.IColumn.ColDataType.Date,
                         ITable.IColumn.ColDataType.Time,
                         ITable.IColumn.ColDataType.DateTime
                        value = MiDataGis.HandleQuotes(value)
                    Case ITable.IColumn.ColDataType.Integer,
                         ITable.IColumn.ColDataType.Smallint
                        If value = "" Then value = "0"
                    Case ITable.IColumn.ColDataType.Float,
                         ITable.IColumn.ColDataType.DecimalType
                        If value = "" Then value = "0"
                        value = value.Replace(",", ".")
                    Case Else
                        Throw New NotSupportedException(Global.CynoDor.Resources.Resources.ERR_0067)
                End Select
                Dim cmd As String = $"UPDATE {Table.Name} SET {Name} = {value}"
                MiTableInfo.RunUpdateCommand(cmd, False)
            End Sub

            ''' <summary>
            ''' Fills this column from the same-named column of fromSelTableName. A missing column
            ''' is created with the source column's type, Char and Decimal taking width and decimal
            ''' places from the source. An existing column is refilled without a type. Only a single
            ''' link is supported: Regular matches keys, Die_Alle adds no WHERE, and other kinds
            ''' write their enum name after WHERE.
            ''' </summary>
            Public Overrides Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos As ILink.LinkInfo())
                Dim colName As String = Name
                Dim colExists As Boolean = Exists
                Dim cmd As String = ""
                If Not colExists Then
                    Dim fromTable As New TableInfo(fromSelTableName, MiDataGis)
                    Dim fromCol As New ColumnInfo(fromTable, colName, MiDataGis)
                    Select Case fromCol.DataTyp
                        Case ITable.IColumn.ColDataType.Varchar
                            cmd = $"ADD COLUMN {Table.Name} ({colName} CHAR({fromCol.Width})) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.DecimalType
                            cmd = $"ADD COLUMN {Table.Name} ({colName} DECIMAL({fromCol.Width},{fromCol.DecPlaces})) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.Integer
                            cmd = $"ADD COLUMN {Table.Name} ({colName} INTEGER) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.Smallint
                            cmd = $"ADD COLUMN {Table.Name} ({colName} SMALLINT) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.Date
                            cmd = $"ADD COLUMN {Table.Name} ({colName} DATE) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.Time
                            cmd = $"ADD COLUMN {Table.Name} ({colName} TIME) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.DateTime
                            cmd = $"ADD COLUMN {Table.Name} ({colName} DATETIME) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.Boolean
                            cmd = $"ADD COLUMN {Table.Name} ({colName} LOGICAL) FROM {fromSelTableName} SET TO {colName}"
                        Case ITable.IColumn.ColDataType.Graphic
                            Throw New NotImplementedException("UpdateTableColumnFromTableColumn ist nicht für Grafikspalten implementiert!")
                        Case ITable.IColumn.ColDataType.Float
                            cmd = $"ADD COLUMN {Table.Name} ({colName} FLOAT) FROM {fromSelTableName} SET TO {colName}"
                    End Select
                Else
                    cmd = $"ADD COLUMN {Table.Name} ({colName}) FROM {fromSelTableName} SET TO {colName}"
                End If
                If linkInfos Is Nothing Then
                    Throw New Exception(Global.CynoDor.Resources.Resources.ERR_0065)
                End If
                If linkInfos.Length = 1 Then
                    If linkInfos(0).Verbindung = ILink.LinkVerbindung.Regular Then
                        cmd &= $" WHERE {linkInfos(0).VonTabKey} = {linkInfos(0).NachTabKey}"
                    ElseIf linkInfos(0).Verbindung <> ILink.LinkVerbindung.Die_Alle Then
                        cmd &= $" WHERE {linkInfos(0).Verbindung}"
                    End If
                    MiTableInfo.RunUpdateCommand(cmd, False)
                    Return
                End If
                Throw New NotImplementedException("UpdateWithTableColumn ist nicht für MULTIJOIN implementiert!")
            End Sub

            ''' <summary>
            ''' Returns the column maximum plus one as text. Varchar columns go through Val, so "41"
            ''' gives "42". If the evaluated text is empty, Val gives 0 and the result is "1". The
            ''' tmpAutoValue scratch table is closed afterwards.
            ''' </summary>
            Public Overrides Function GetAutoValue() As String
                Dim cmd As String = "SELECT Max({0}) FROM {1} INTO tmpAutoValue NOSELECT Fetch First From tmpAutoValue"
                If DataTyp = ITable.IColumn.ColDataType.Varchar Then
                    cmd = String.Format(cmd, $"Val({Name})", Table.Name)
                Else
                    cmd = String.Format(cmd, Name, Table.Name)
                End If
                MiDataGis.MiDo(cmd)
                Dim result As String = (Val(MiDataGis.MiEval("tmpAutoValue.col1")) + 1).ToString()
                MiDataGis.Table("tmpAutoValue").Close()
                Return result
            End Function

            ''' <summary>
            ''' Distinct values in ascending order, fetched one record at a time and parsed by the
            ''' column type. A failing SELECT gives an empty list. The scratch table is closed in
            ''' both cases, and Close skips it when it is not open.
            ''' </summary>
            Public Overrides Function GetValueList() As ArrayList
                Dim values As ArrayList
                If MiDataGis.MiDo($"SELECT {Name} FROM {Table.Name} GROUP BY {Name} ORDER BY {Name} INTO tmpGetValueListGeneric NOSELECT") Then
                    Dim count As Integer = MiDataGis.Table("tmpGetValueListGeneric").Rows.Count
                    values = New ArrayList(count)
                    Dim colType As ITable.IColumn.ColDataType = MiDataGis.Table(Table.Name).Column(Name).DataTyp
                    For i = 1 To count
                        MiDataGis.MiDo($"Fetch rec {i} from tmpGetValueListGeneric")
                        Dim value As String = MiDataGis.MiEval("tmpGetValueListGeneric.col1")
                        ' The local ParseToObject works on ColDataType, not on raw MapInfo field
                        ' codes like Data.ParseToObject, so Time and DateTime values stay text.
                        values.Add(ParseToObject(colType, value))
                    Next
                Else
                    values = New ArrayList()
                End If
                MiDataGis.Table("tmpGetValueListGeneric").Close()
                Return values
            End Function

            ''' <summary>
            ''' GetMaxValue and GetMinValue return MapInfo's raw text without conversion. For
            ''' Varchar columns they compare the Val() of each value, so the result is numeric text.
            ''' </summary>
            Public Overrides Function GetMaxValue() As String
                Dim cmd As String = "SELECT Max({0}) FROM {1} INTO tmpMaxValue NOSELECT Fetch First From tmpMaxValue"
                If DataTyp = ITable.IColumn.ColDataType.Varchar Then
                    cmd = String.Format(cmd, $"Val({Name})", Table.Name)
                Else
                    cmd = String.Format(cmd, Name, Table.Name)
                End If
                MiDataGis.MiDo(cmd)
                Dim result As String = MiDataGis.MiEval("tmpMaxValue.col1")
                MiDataGis.Table("tmpMaxValue").Close()
                Return result
            End Function

            Public Overrides Function GetMinValue() As String
                Dim cmd As String = "SELECT Min({0}) FROM {1} INTO tmpMinValue NOSELECT Fetch First From tmpMinValue"
                If DataTyp = ITable.IColumn.ColDataType.Varchar Then
                    cmd = String.Format(cmd, $"Val({Name})", Table.Name)
                Else
                    cmd = String.Format(cmd, Name, Table.Name)
                End If
                MiDataGis.MiDo(cmd)
                Dim result As String = MiDataGis.MiEval("tmpMinValue.col1")
                MiDataGis.Table("tmpMinValue").Close()
                Return result
            End Function

            ''' <summary>
            ''' Decimal text that Decimal.Parse rejects, such as "1E+5", is read as a Double and
            ''' converted, giving 100000. A value like "1E+30" is too large for Decimal and stays a
            ''' Double.
            ''' </summary>
            Private Function ParseToObject(ByRef miFieldType As ITable.IColumn.ColDataType, value As String) As Object
                Dim result As Object
                Select Case miFieldType
                    Case ITable.IColumn.ColDataType.Varchar
                        result = value
                    Case ITable.IColumn.ColDataType.Integer
                        result = Integer.Parse(value)
                    Case ITable.IColumn.ColDataType.Float
                        result = Double.Parse(value, Globals.CultureInfoEn)
                    Case ITable.IColumn.ColDataType.Date
                        If value.Length = 8 Then
                            result = New Date(CInt(value.Substring(0, 4)), CInt(value.Substring(4, 2)), CInt(value.Substring(6, 2)))
                        Else
                            result = DBNull.Value
                        End If
                    Case ITable.IColumn.ColDataType.Boolean
                        result = value.ToBool()
                    Case ITable.IColumn.ColDataType.Smallint
                        result = Short.Parse(value)
                    Case ITable.IColumn.ColDataType.DecimalType
                        Try
                            result = Decimal.Parse(value, Globals.CultureInfoEn)
                        Catch ex As Exception
                            Dim dblValue As Double = Double.Parse(value, Globals.CultureInfoEn)
                            Try
                                result = Convert.ToDecimal(dblValue)
                            Catch ex2 As Exception
                                result = dblValue
                            End Try
                        End Try
                    Case Else
                        result = value
                End Select
                Return result
            End Function
        End Class

        ''' <summary>
        ''' Column-level operations on one table: adding columns, the column count, and the ordered
        ''' list of names.
        ''' </summary>
        Protected Class ColumnsInfo
            Inherits BaseDataGis.BaseTableInfo.BaseColumnsInfo

            Private ReadOnly _MiDataGis As Data
            Private ReadOnly _table As TableInfo

            Private ReadOnly Property MiDataGis As Data
                Get
                    Return _MiDataGis
                End Get
            End Property

            Public Sub New(table As TableInfo, dataGis As Data)
                _table = table
                _MiDataGis = dataGis
            End Sub

            Public Overrides Sub Add(colName As String, dataType As ITable.IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
                Dim colDefinition As String = ColumnMiString(dataType, width, decimalplaces)
                MiDataGis.MiDo($"Alter Table {MiDataGis.HandleQuotes(_table.Name)} ( add {colName} {colDefinition} ) Interactive", showMsg)
            End Sub

            ''' <summary>
            ''' Turns ColDataType into MapBasic column definition text; Varchar with width 20 gives
            ''' " Char(20)". Types not listed, such as Graphic, give "", so Add then sends a column
            ''' without a type.
            ''' </summary>
            Public Function ColumnMiString(dataType As ITable.IColumn.ColDataType, width As Integer, decimalplaces As Integer) As String
                Dim result As String = ""
                Select Case dataType
                    Case ITable.IColumn.ColDataType.Varchar
                        result = $" Char({width})"
                    Case ITable.IColumn.ColDataType.Date
                        result = " Date "
                    Case ITable.IColumn.ColDataType.Time
                        result = " Time "
                    Case ITable.IColumn.ColDataType.DateTime
                        result = " DateTime "
                    Case ITable.IColumn.ColDataType.DecimalType
                        result = $" Decimal({width}, {decimalplaces})"
                    Case ITable.IColumn.ColDataType.Float
                        result = " Float "
                    Case ITable.IColumn.ColDataType.Integer
                        result = " Integer"
                    Case ITable.IColumn.ColDataType.Boolean
                        result = " Logical "
                    Case ITable.IColumn.ColDataType.Smallint
                        result = " Smallint "
                End Select
                Return result
            End Function

            ''' <summary>
            ''' CInt throws when TableInfo does not return a number, for example for a table that is
            ''' not open.
            ''' </summary>
            Public Overrides ReadOnly Property Count As Integer
                Get
                    Return CInt(MiDataGis.MiEval($"TableInfo({MiDataGis.HandleQuotes(_table.Name)}, {4})", False))
                End Get
            End Property

            ''' <summary>
            ''' Names come back in MapInfo column order. Each Column(i) call replaces the table's
            ''' cached column wrapper.
            ''' </summary>
            Public Overrides Function GetList() As List(Of String)
                Dim result As New List(Of String)
                For i = 0 To Count - 1
                    result.Add(_table.Column(i).Name)
                Next
                Return result
            End Function
        End Class

        ''' <summary>
        ''' Row-level operations on one table: counting rows and appending a blank row.
        ''' </summary>
        Protected Class RowsInfo
            Inherits BaseDataGis.BaseTableInfo.BaseRowsInfo

            Private ReadOnly _MiDataGis As Data
            Private ReadOnly _table As TableInfo

            Public Sub New(table As TableInfo, dataGis As Data)
                _table = table
                _MiDataGis = dataGis
            End Sub

            Private ReadOnly Property MiDataGis As Data
                Get
                    Return _MiDataGis
                End Get
            End Property

            Public Overrides ReadOnly Property Table As ITable
                Get
                    Return _table
                End Get
            End Property

            ''' <summary>
            ''' Counts by selecting every row into tmpRowCount, which is closed in Finally. Every
            ''' call runs a query, and HasDeletedRows, GetDataTable and several other members call
            ''' it.
            ''' </summary>
            Public Overrides ReadOnly Property Count As Integer
                Get
                    Try
                        MiDataGis.MiDo($"SELECT * FROM {_table.Name} INTO tmpRowCount NOSELECT")
                        Return CInt(MiDataGis.MiEval($"TableInfo(tmpRowCount ,{8})", False))
                    Finally
                        MiDataGis.MiDo("Close Table tmpRowCount", False)
                    End Try
                End Get
            End Property

            ''' <summary>
            ''' Appends an empty row by setting only col1, to "" or 0 depending on the first
            ''' column's type, so the insert is valid for either kind of column. With
            ''' selectNewRecord, the last row is selected afterwards.
            ''' </summary>
            Public Overrides Sub Add(selectNewRecord As Boolean)
                Dim cmd As String
                If _table.Column(0).DataTyp = ITable.IColumn.ColDataType.Varchar Then
                    cmd = $"insert into {_table.Name} (col1) values ("""")"
                Else
                    cmd = $"insert into {_table.Name} (col1) values (0)"
                End If
                MiDataGis.MiDo(cmd)
                If selectNewRecord Then
                    MiDataGis.CreateSelectionFromLastRecInTable(_table.Name)
                End If
            End Sub
        End Class
    End Class
#End Region

End Class
End Namespace
