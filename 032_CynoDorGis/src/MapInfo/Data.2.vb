' Connects the application's GIS data contracts to a running MapInfo session. Almost every
' operation becomes a MapBasic command string that is run or evaluated through the shared Common
' helper, with results returned as strings, named query tables or ADO.NET DataTables. Data owns
' that Common instance and passes itself to the nested SelectionInfo, TableInfo, ColumnInfo,
' ColumnsInfo and RowsInfo wrappers, which read metadata through TableInfo(), ColumnInfo() and
' SelectionInfo() expressions. Intermediate results go into fixed-name work tables such as tmpGT,
' tmpRowCount or the TmpMultiJoin chain; each method creates and closes its own, so two methods
' that use the same work name must not run interleaved. DataTables travel back through
' SaveDataTable, which turns their row states into UPDATE, DELETE and INSERT commands and then
' commits or rolls back the table as one unit.
Imports System.IO
Imports System.Text
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Gis
' (VB imports no interface: its nested types the file uses are imported by alias)
Imports CreateTempTableLinkCols = CynoDor.Contracts.Gis.IGisData.CreateTempTableLinkCols
Imports DbExpression = CynoDor.Contracts.Gis.IGisData.DbExpression
Imports ISelection = CynoDor.Contracts.Gis.IGisData.ISelection
Imports DbmsOpenType = CynoDor.Contracts.Gis.IGisData.ITable.DbmsOpenType
Imports ConvertObjects = CynoDor.Contracts.Gis.IGisData.ITable.ConvertObjects
Imports IColumns = CynoDor.Contracts.Gis.IGisData.ITable.IColumns
Imports IRows = CynoDor.Contracts.Gis.IGisData.ITable.IRows
Imports CynoDor.Data.SQLite
Imports CynoDor.Extensions
Imports CynoDor.Shared.Tools
Imports Microsoft.VisualBasic.FileIO
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable
Imports IColumn = CynoDor.Contracts.Gis.IGisData.ITable.IColumn

Namespace MapInfo

    Partial Public Class Data
        Inherits BaseDataGis
        ''' <summary>
        ''' Created on first use by the Selection property and then reused for the lifetime of this
        ''' Data instance.
        ''' </summary>
        Private _selInfo As SelectionInfo

#Region "Properties"

        ''' <summary>
        ''' Used only by TableInfo.GetCentroid and GetSize to turn the bound values returned by
        ''' MiEval into Doubles.
        ''' </summary>
        Private ReadOnly Property MiNumberFormat As New Globalization.NumberFormatInfo With {.NumberGroupSeparator = "."}

        Public Overrides ReadOnly Property KeyColName() As String
            Get
                ' Keys in this class are RowId positions rather than stored columns.
                ' GetUpdateCommand, GetDeleteCommand, GetRawValue and CreateTempTableFromNewRecord
                ' all address rows by this name.
                Return RowId
            End Get
        End Property

        Public Overrides ReadOnly Property Selection As ISelection
            Get
                ' Lazy creation: the wrapper holds no state of its own and queries SelectionInfo()
                ' each time, so one instance can serve every later call.
                If _selInfo Is Nothing Then
                    _selInfo = New SelectionInfo(Me)
                End If
                Return _selInfo
            End Get
        End Property

        Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet
            ' Each named table is read in full through the parameterless GetDataTable (all rows,
            ' all columns) and added to a new DataSet. The input list is walked in order, so the
            ' DataSet contains the tables in that order.
            Dim dsResult As New DataSet

            For Each tableName In lstTables
                CynoDor.Data.ADO.Tools.AddDataTable(Table(tableName).GetDataTable(), dsResult)
            Next

            Return dsResult
        End Function

        Public Overrides ReadOnly Property GisId As Integer
            Get
                ' The numeric id is the value of the GisType enum member; for this class it is
                ' always the MapInfo member.
                Return CInt(GisType)
            End Get
        End Property

        Public Overrides ReadOnly Property GisType As IGis.GisType
            Get
                Return IGis.GisType.MapInfo
            End Get
        End Property

        ''' <summary>
        ''' Every command, evaluation, quoting and error lookup in this class and its nested
        ''' wrappers goes through this single Common instance, so its last-error state reflects
        ''' whichever wrapper sent the most recent command.
        ''' </summary>
        Private ReadOnly Property MiCommonGis As Common

        Public Sub New()
            ' The parameterless form builds Common with its default constructor; the overload
            ' below hands a MapInfo Pro instance to Common instead.
            MiCommonGis = New Common()
        End Sub

        ''' <summary>
        ''' In-process MapInfo Pro (031; 040 Globals builds it so): MapBasic goes through its .NET API.
        ''' </summary>
        Public Sub New(miPro As Global.MapInfo.Types.IMapInfoPro)
            MiCommonGis = New Common(miPro)
        End Sub

        ''' <summary>
        ''' Column position and MapInfo type of a column read into a DataTable (from Data.vb, a Structure here:
        ''' CreateDataTable fills the array elements in place after ReDim).
        ''' </summary>
        Private Structure MiColDef
            ''' <summary>
            ''' One-based MapInfo column number. CreateDataTable stores it so GetDataTable can build
            ''' "tmpGT.colN" expressions, and it subtracts one again for the zero-based DMIFields
            ''' lookup.
            ''' </summary>
            Public Property Index As Integer
            ''' <summary>
            ''' Raw MapInfo field type code read from the DMIField (1 text, 2 decimal, 3 integer, 4
            ''' small integer, 5 date, 6 logical, 8 float, 37 time, 38 date-time). ParseToObject
            ''' decodes fetched strings by this code.
            ''' </summary>
            Public Property ColType As Integer
            ''' <summary>
            ''' Not filled by CreateDataTable; the width of text columns goes into
            ''' DataColumn.MaxLength instead.
            ''' </summary>
            Public Property Length As Integer
        End Structure

        ''' <summary>
        ''' Enthält die Nummer des letzten aufgetretenen Fehlers
        ''' </summary>
        Public ReadOnly Property LastErrorCode() As Integer
            Get
                ' Read from Common, so the value belongs to the last command sent through MiDo,
                ' MiEval, Execute or ExecuteScalar, whichever wrapper sent it.
                Return MiCommonGis.LastErrorCode
            End Get
        End Property

        ''' <summary>
        ''' Enthält die Beschreibung des letzten aufgetretenen Fehlers
        ''' </summary>
        Public ReadOnly Property LastErrorMessage() As String
            Get
                Return MiCommonGis.LastErrorMessage
            End Get
        End Property

#End Region

        Public Function GetLastException(ByVal cmd As String, ByVal ex As Exception) As Exception

            ' Passes the command text and exception to Common, which produces the exception to
            ' report.
            Return MiCommonGis.GetLastException(cmd, ex)

        End Function

        ''' <summary>
        ''' Ausführen eines Befehls in MapInfo mit Fehlernummer-Überprüfung und -Response
        ''' </summary>
        ''' <param name="kom">MapInfo-Befehl</param>
        ''' <returns>Gibt einen Boolschen Wert zurück, ob der Befehl ausgeführt wurde</returns>
        Public Function MiDo(ByVal kom As String) As Boolean

            ' Most run-only commands in this file end here. The nested wrappers call it through
            ' their MiDataGis property, so they share this error handling.
            Return MiCommonGis.MiDo(kom)

        End Function

        ''' <summary>
        ''' Ausführen eines Befehls in MapInfo mit Fehlernummer-Überprüfung und Response,
        ''' ob Fehlernummer angezeigt werden soll
        ''' </summary>
        ''' <param name="kom">MapInfo-Befehl</param>
        ''' <param name="showMsg">Boolsche Variable, ob Fehlernummer angezeigt werden soll (True = ja)</param>
        ''' <returns>Gibt einen Boolschen Wert zurück, ob der Befehl ausgeführt wurde</returns>
        Public Function MiDo(ByVal kom As String, ByVal showMsg As Boolean) As Boolean

            ' The overload with showMsg=False is used where a failure is expected or tolerated
            ' (undim of a variable that may not exist, closing work tables during cleanup).
            Return MiCommonGis.MiDo(kom, showMsg)

        End Function

        Private Sub CloseQueryTab()

            ' Called after reading from the Selection table (CreateTempTableFromSelection,
            ' CreateSelectionFromTableGraphical, CopyObjectIntoTable); the closing work is done by
            ' Common.
            MiCommonGis.CloseQueryTab()

        End Sub

        ''' <summary>
        ''' Evaluieren eines Befehls via MapInfo, inkl. Überprüfung und Response
        ''' auf die ReturnCode mit Anzeige einer Message-Box
        ''' </summary>
        ''' <param name="kom">Der MapInfo-Befehl</param>
        ''' <returns>Ergebnis des evaluierten Befehls</returns>
        Public Function MiEval(ByVal kom As String) As String

            ' The evaluated MapBasic expression comes back as a string; callers convert it
            ' themselves with CInt, Integer.Parse, ToBool or ConvertTo.
            Return MiCommonGis.MiEval(kom)

        End Function

        ''' <summary>
        ''' Evaluieren eines Befehls via MapInfo, inkl. Überprüfung und Response.
        ''' auf die ReturnCode
        ''' </summary>
        ''' <param name="kom">Der MapInfo-Befehl</param>
        ''' <param name="showErrMsg">Boolsche Variable, ob im Fehlerfall ein Dialog 
        ''' angezeigt werden soll</param>
        ''' <returns>Das Ergebnis des evaluierten ExecuteScalar Befehls</returns>
        Public Function MiEval(ByVal kom As String, ByVal showErrMsg As Boolean) As String

            ' Passing showErrMsg=False is how metadata probes such as ColumnInfo.Exists ask about
            ' something that may not exist without raising a dialog.
            Return MiCommonGis.MiEval(kom, showErrMsg)

        End Function

        Private Function MiMapGen() As Interop.MI17.DMIMapGen

            ' Gives typed access to the MapGen automation object. TableInfo.Open, CreateDataTable
            ' and GetRawValue call its GetTable to reach tables, fields and rows directly instead
            ' of through MapBasic text.
            Return DirectCast(MiCommonGis.GetMI.MIMapGen, Interop.MI17.DMIMapGen)

        End Function

        Private Function MiLastErrorCode() As Integer

            ' Raw error number from the MapInfo object itself; RunUpdateCommand subtracts 1000
            ' from it before matching it against known lock and object errors.
            Return MiCommonGis.GetMI.LastErrorCode

        End Function

#Region "IGisData.IQueries"

        Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean

            ' Contract-level command execution; the nested TableInfo.Execute forwards here as
            ' well.
            Return MiCommonGis.Execute(command, showErrMsg)

        End Function

        Public Overrides Function ExecuteScalar(ByVal command As String, Optional showErrMsg As Boolean = True) As String

            ' Runs a query and returns a single value as text. GetColumnFunctionTempValue and the
            ' aggregate helpers of ColumnInfo rely on it.
            Return MiCommonGis.ExecuteScalar(command, showErrMsg)

        End Function

        Public Overrides Function HandleQuotes(val As String) As String

            ' Every string literal, file path and table alias embedded in command text in this
            ' file is passed through this quoting first.
            Return MiCommonGis.HandleQuotes(val)

        End Function

#End Region

        Public Sub RunMenuCommandId(ByVal id As Integer)

            ' Triggers a MapInfo menu command by its numeric id through Common.
            MiCommonGis.RunMenuCommandId(id)

        End Sub

#Region "Tabellen-Zugriff"

        ''' <summary>
        ''' Single-slot cache behind Table(): only the most recently requested table wrapper is
        ''' kept.
        ''' </summary>
        Private _tblInfo As TableInfo

        Public Overrides Function Table(ByVal name As String) As ITable
            ' A new wrapper is built whenever the requested name differs from the cached one.
            ' Alternating between two names therefore creates fresh TableInfo objects each time,
            ' while repeated calls for one name share a single wrapper and its column and row
            ' sub-wrappers.
            If _tblInfo Is Nothing OrElse _tblInfo.Name <> name Then
                _tblInfo = New TableInfo(name, Me)
            End If
            Return _tblInfo
        End Function

        Public Overrides Function Table(ByVal name As String, ByVal schema As String) As ITable
            ' MapInfo table names are not schema-qualified, so the schema argument is ignored and
            ' only the name is used.
            Return Table(name)
        End Function

        Public Function TableMi(ByVal tblName As String) As Data.TableInfo

            ' Returns the concrete TableInfo so callers can reach members outside the ITable
            ' contract, such as TabType and RunUpdateCommand.
            Return Table(tblName).ToMiTable

        End Function

        Public Sub AddTable(ByVal dt As DataTable, Optional tableParams As ITable.TableParams = Nothing)
            ' A DataTable without columns cannot become a MapInfo table, so nothing is created or
            ' opened in that case.
            If dt Is Nothing OrElse dt.Columns.Count = 0 Then
                Return
            End If

            Dim tblName As String = dt.TableName
            ' Without an explicit path the table file is written to TempPath under the DataTable's
            ' name; for example, a DataTable named Parcels becomes Parcels.tab in the temp folder.
            Dim tabPath = If(tableParams.Path.IsNotEmpty(), tableParams.Path, Path.Combine(TempPath, tblName + ".tab"))
            Dim columns As New StringBuilder()
            Dim column As String
            For Each col As DataColumn In dt.Columns
                ' Maps .NET column types to MapInfo column definitions. Strings use their
                ' MaxLength (MaxLength 50 gives Char(50)) or Char(30) when no length is set.
                ' Integer, Double, Boolean and Date map to Integer, Float, Logical and Date, and
                ' any other type falls back to Char(30).
                If col.DataType Is GetType(String) Then
                    If col.MaxLength > 0 Then
                        column = String.Format("Char({0})", col.MaxLength)
                    Else
                        column = "Char(30)"
                    End If
                ElseIf col.DataType Is GetType(Integer) Then
                    column = "Integer"
                ElseIf col.DataType Is GetType(Double) Then
                    column = "Float"
                ElseIf col.DataType Is GetType(Boolean) Then
                    column = "Logical"
                ElseIf col.DataType Is GetType(Date) Then
                    column = "Date"
                Else
                    column = "Char(30)"
                End If
                ' Each column contributes ", name type", so a String column Name of length 50 plus
                ' an Integer column Nr build ", Name Char(50), Nr Integer".
                columns.Append(String.Format(", {0} {1}", col.ColumnName, column))
            Next

            ' Closes any open table with the same name first, so Create Table can reuse the alias
            ' and the file.
            Table(tblName).Close()
            ' Remove(0, 2) strips the leading ", " of the first column definition, giving "Name
            ' Char(50), Nr Integer" for the example above.
            Execute(String.Format("Create Table {0} ({1}) File {2}", tblName, columns.ToString().Remove(0, 2), HandleQuotes(tabPath)))

            ' The rows are copied into a schema clone so every row is in the Added state;
            ' SaveDataTable then emits only INSERT commands for them. Deleted rows are skipped
            ' because their current values can no longer be read.
            Dim dtRows As DataTable = dt.Clone()
            For Each dr As DataRow In dt.Rows
                If dr.RowState <> DataRowState.Deleted Then dtRows.Rows.Add(dr.ItemArray)
            Next
            ' Writes the rows into the freshly created, still open table and commits them.
            Table(tblName).SaveDataTable(dtRows)
            ' Marks the caller's DataTable as saved, so its row states match what is now stored.
            dt.AcceptChanges()
            ' Closed again so it can be reopened below with the hide and read-only options, which
            ' the Create Table step did not apply.
            Table(tblName).Close()

            Dim sRdOnl As String = ""
            Dim sHide As String = ""
            ' The table is reopened read-only when the DataTable's default view forbids editing
            ' (GetDataTable sets that for read-only sources) or when the parameters ask for it.
            If Not dt.DefaultView.AllowEdit OrElse tableParams.ReadOnly Then
                sRdOnl = "ReadOnly"
            End If
            If tableParams.Hide Then
                sHide = "Hide"
            End If

            ' Unused options stay empty strings, so the command may end with extra spaces, which
            ' the command text accepts.
            Execute(String.Format("Open Table {0} As {1} {2} {3}", HandleQuotes(tabPath), tblName, sHide, sRdOnl))
        End Sub

#End Region

#Region "TempTab-Liste"
        Private Sub AddToTempTabListe(ByVal tableName As String)
            ' The list table never records itself.
            If tableName = "TempTabListe" Then
                Return
            End If

            Dim ttl As New TableInfo("TempTabListe", Me)
            ' Tracking is skipped without error while the TempTabListe table is not open.
            If Not ttl.Open Then
                Exit Sub
            End If
            ' Appends the table name to the Tabelle column and commits at once (commit=True), so
            ' the entry persists even if later work fails.
            ttl.RunUpdateCommand(String.Format("insert into {0} ({1}) values ({2})", _
                                        "TempTabListe", "Tabelle", HandleQuotes(tableName)), True)
        End Sub

#End Region

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As ITable
            ' An empty filter becomes a bare RowId condition, which keeps the rows with a nonzero
            ' RowId, so the result is a full copy of the source.
            If sqlWhere.IsEmpty Then sqlWhere = Me.RowId

            ' NOSELECT writes the query result to the named table without changing the current
            ' selection. MiDo's result is ignored here, so a failed query still returns the
            ' wrapper for resultTab.
            MiDo(String.Format("SELECT * FROM {0} WHERE {1} INTO {2} NOSELECT",
                                    sourceTab, sqlWhere, resultTab))

            CreateTempTable = Table(resultTab)
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As ITable
            ' Callers pass a zero-based row index while MapInfo RowIds start at 1; index 0 selects
            ' RowId=1, index 4 selects RowId=5.
            index += 1
            If Not MiDo(String.Format("SELECT * FROM {0} WHERE {1}={2} INTO {3} NOSELECT",
                                      sourceTab, Me.RowId, index, resultTab)) Then
                Return Nothing
            End If

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, keyColumnName As String, keyValue As String, isEqual As Boolean) As ITable

            ' The key text is formatted for the source column's type. Text is quoted; numeric and
            ' logical values are converted, with unparseable input becoming -1 or False. Through
            ' Table().Column(), the RowId key column reports the integer type, so
            ' CreateTempTableFromNewRecord's row number is converted as an integer.
            Select Case Table(sourceTab).Column(keyColumnName).DataTyp
                Case IColumn.ColDataType.caDtText
                    keyValue = HandleQuotes(keyValue)
                Case IColumn.ColDataType.caDtInteger
                    keyValue = keyValue.ConvertTo(Of Integer)(-1).ToString()
                Case IColumn.ColDataType.caDtFloat
                    keyValue = keyValue.ConvertTo(Of Decimal)(-1D).ToString()
                Case IColumn.ColDataType.caDtSmallInteger
                    keyValue = keyValue.ConvertTo(Of Int16)(-1S).ToString()
                Case IColumn.ColDataType.caDtLogical
                    keyValue = keyValue.ConvertTo(Of Boolean)(False).ToString()
            End Select

            ' isEqual chooses between an equality filter and its negation, for example "T.Nr=5" or
            ' "T.Nr<>5".
            Dim sEqOper = If(isEqual, "=", "<>")

            ' The key column is qualified with the source table, giving for instance "SELECT *
            ' FROM T WHERE T.Nr=5 INTO R NOSELECT"; a failed command yields Nothing.
            If Not MiDo(String.Format("SELECT * FROM {0} WHERE {1}.{2}{3}{4} INTO {5} NOSELECT",
                                      sourceTab, sourceTab, keyColumnName, sEqOper, keyValue, resultTab)) Then
                Return Nothing
            End If

            Return Table(resultTab)
        End Function

        Public Overloads Function CreateTempTable(ByVal sourceTab1 As String, ByVal sourceTab2 As String,
                                        ByVal linkCol1 As String, ByVal linkCol2 As String,
                                        ByVal queryCol As String, ByVal queryVal As String,
                                        ByVal resultTab As String) As ITable

            ' Only the query value needs type handling: text is quoted and other types are
            ' inserted verbatim.
            If Table(sourceTab1).Column(queryCol).DataTyp = IColumn.ColDataType.caDtText Then
                queryVal = HandleQuotes(queryVal)
            End If

            ' Produces an inner join with a filter, for example "SELECT * FROM A,B WHERE
            ' A.id=B.aid AND A.type="x" INTO R NOSELECT"; returns Nothing when MiDo reports
            ' failure.
            If Not MiDo(String.Format("SELECT * FROM {0},{1} WHERE {2}.{3}={4}.{5} AND {6}.{7}={8} INTO {9} NOSELECT",
                                      sourceTab1, sourceTab2, sourceTab1, linkCol1, sourceTab2, linkCol2, sourceTab1, queryCol, queryVal, resultTab)) Then
                Return Nothing
            End If

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String,
                                                  ByVal colList As List(Of String)) As ITable

            ' The column names are joined with ", " into the select list, so {"Nr","Name"} selects
            ' "Nr, Name".
            If Not MiDo(String.Format("SELECT {0} FROM {1} INTO {2} NOSELECT",
                                      colList.ToArray().Join(", "), sourceTab, resultTab)) Then
                Return Nothing
            End If

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As ITable
            Dim colsTrim As String
            Dim str As New StringBuilder()
            Dim sWhere As String = ""

            ' Builds "col1,col2," and then trims the trailing comma below; the order follows
            ' colList.
            For Each col As String In colList
                str.Append(col & ",")
            Next

            ' The WHERE clause is added only for a non-blank filter; the placeholder {3} places it
            ' before INTO, for example "SELECT Nr,Name FROM T  WHERE Nr>3 INTO R NOSELECT".
            If where.IsNotEmpty(True) Then sWhere = " WHERE " & where

            colsTrim = str.ToString.Trim(","c)

            If Not MiDo(String.Format("SELECT {0} FROM {1} {3} INTO {2} NOSELECT", colsTrim, sourceTab, resultTab, sWhere)) Then
                Return Nothing
            End If

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String,
                                                  ByVal linkInfos As ILink.LinkInfo()) As ITable

            ' Convenience overload with neither filter nor ordering.
            Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
        End Function

        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String,
                                                  ByVal linkInfos As ILink.LinkInfo(), ByVal orderBy As String) As ITable

            ' Passes Nothing as the filter; the main overload treats it like an empty filter.
            Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing, orderBy)
        End Function

        Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String,
                                                  ByVal linkInfos As ILink.LinkInfo(), ByVal where As String, ByVal orderBy As String) As ITable
            Dim sQuery As String

            Dim sOrderBy As String = ""

            If linkInfos Is Nothing Then
                ' Both checks throw NullReferenceException with resource texts before any command
                ' is sent.
                Throw New NullReferenceException(Resources.Resources.ERR_0065)
            End If
            If sourceTab Is Nothing Then
                Throw New NullReferenceException(Resources.Resources.ERR_0066)
            End If

            ' A non-empty orderBy is appended as " ORDER BY ..." to each generated query.
            If Not String.IsNullOrEmpty(orderBy) Then
                sOrderBy = " ORDER BY " & orderBy
            End If

            ' With one link the result is built directly in resultTab; more links go through the
            ' chained work tables in the Else branch.
            If linkInfos.Length = 1 Then
                ' Attribute link: the rows of the target table whose NachTabKey appears among the
                ' distinct VonTabKey values of the source. For example, source rows with ParcelId
                ' 3, 3 and 7 select target rows whose key is 3 or 7.
                If linkInfos(0).Verbindung = ILink.LinkVerbindung.Tabellen_Verbindung Then ' Attribut-Verbindung

                    sQuery = String.Format("SELECT * FROM {0}" & _
                                           " WHERE {1}.{2} IN (SELECT {3} FROM {4} GROUP BY {5}) {6} {7} INTO {8} NOSELECT",
                                           linkInfos(0).NachTab,
                                           linkInfos(0).NachTab, linkInfos(0).NachTabKey,
                                           linkInfos(0).VonTabKey, sourceTab, linkInfos(0).VonTabKey,
                                           If(where.IsNotEmpty(True), String.Format(" AND {0}", where), ""),
                                           sOrderBy, resultTab)

                    If Not MiDo(sQuery) Then
                        Return Nothing
                    Else
                        Return Table(resultTab)
                    End If

                ElseIf linkInfos(0).Verbindung = ILink.LinkVerbindung.Auswahlhilfe Then ' Auswahlhilfe
                    ' Selection aid: no second table is involved; the source itself is copied,
                    ' restricted only by the optional extra filter.
                    sQuery = String.Format("SELECT * FROM {0} WHERE {1} {2} {3} INTO {4} NOSELECT",
                                           sourceTab, Me.RowId, If(where.IsNotEmpty(True), String.Format(" AND {0}", where), ""),
                                           sOrderBy, resultTab)

                    If Not MiDo(sQuery) Then
                        Return Nothing
                    Else
                        Return Table(resultTab)
                    End If
                Else
                    ' Spatial links compare each target object with one object stored in the
                    ' MapBasic variable tmpObjectlinkVariable, which PrepareObjectLink fills with
                    ' the union of the source objects.
                    Me.PrepareObjectLink(sourceTab)

                    ' Overlap requires an intersection whose overlapping area exceeds 0.001, so
                    ' objects that only touch are left out. WarningExceptions pass through
                    ' unchanged; any other failure becomes a WarningException stating that the
                    ' relations may contain non-region objects.
                    If linkInfos(0).Verbindung = ILink.LinkVerbindung.Tabellen_Ueberlappung Then
                        Try
                            ' The trailing "undim tmpObjectlinkVariable" releases the variable
                            ' within the same command batch, so the next spatial link can Dim it
                            ' again.
                            If Not MiDo(String.Format("SELECT * FROM {0}" & _
                                                       " WHERE tmpObjectlinkVariable INTERSECTS {0}.obj AND Areaoverlap(tmpObjectlinkVariable, {0}.obj) > 0.001 {2}" & _
                                                       " INTO {1} NOSELECT undim tmpObjectlinkVariable", _
                                                        linkInfos(0).NachTab, resultTab, sOrderBy)) Then
                                Return Nothing
                            Else
                                Return Table(resultTab)
                            End If
                        Catch ex As CynoDor.Shared.Error.WarningException
                            Throw
                        Catch ex As Exception
                            Throw New CynoDor.Shared.Error.WarningException("Die OVERLAPS-Verknüpfung konnte nicht durchgeführt werden. Eventuell befinden sich in einer der Relationen Objekte, die nicht vom Typ REGION sind.")
                        End Try
                    Else
                        ' Other spatial link types put the link's Verbindung value into the
                        ' operator position between the stored object and each target object, and
                        ' then release the variable in the same batch.
                        If Not MiDo(String.Format("SELECT * FROM {0}" & _
                                                    " WHERE tmpObjectlinkVariable {1} {0}.obj" & _
                                                    " {3} INTO {2} NOSELECT undim tmpObjectlinkVariable",
                                                    linkInfos(0).NachTab, _
                                                    linkInfos(0).Verbindung, _
                                                    resultTab, sOrderBy)) Then
                            Return Nothing
                        Else
                            Return Table(resultTab)
                        End If
                    End If
                End If
            Else
                'Anzahl der temporären Tabellen, wenn > 1 Relation
                'Für die Verknüpfungen (n-1 Tabelle
                'Für die Auswahl (1 Tabelle)
                Dim lstTmpTables As New List(Of String)
                ' Counts the links processed so far; it picks the source and target of each step
                ' of the chain.
                Dim nTab As Integer = 0
                Dim sourceTable As String
                Dim targetTable As String
                ' Each link reads the previous step's output. With three links: link 1 goes from
                ' sourceTab into TmpMultiJoin1, link 2 from TmpMultiJoin1 into TmpMultiJoin2, and
                ' link 3 from TmpMultiJoin2 into resultTab.
                For Each linkInfo As ILink.LinkInfo In linkInfos
                    nTab += 1
                    'spez. Abfrage der ersten Tabelle und bei nur 1 Relation --> keine temp. Tabelle
                    If nTab = 1 AndAlso linkInfos.Length > 1 Then
                        sourceTable = sourceTab
                        targetTable = TmpMultiJoin & nTab.ToString()
                        lstTmpTables.Add(targetTable)
                        'Alle Tabellen bis auf werden in temporäre geschrieben
                    ElseIf nTab < linkInfos.Length Then
                        sourceTable = TmpMultiJoin & (nTab - 1).ToString()
                        targetTable = TmpMultiJoin & nTab.ToString()
                        lstTmpTables.Add(targetTable)
                        'außer die letzte
                    Else
                        sourceTable = TmpMultiJoin & (nTab - 1).ToString()
                        targetTable = resultTab
                    End If

                    If linkInfo.Verbindung = ILink.LinkVerbindung.Tabellen_Verbindung Then
                        'einzig schnelle Art, eine Attributverbindung aufzulösen:
                        Table(targetTable).Close()

                        ' Same attribute-link query as the single-link case; the optional filter
                        ' is applied again at every step, and the step's target table was closed
                        ' beforehand so its name can be reused.
                        MiDo(String.Format(
                                "SELECT * FROM {0}" & _
                                " WHERE {1}.{2} IN (SELECT {3} FROM {4} GROUP BY {5}) {6}" & _
                                " {7} INTO {8} NOSELECT",
                                linkInfo.NachTab, linkInfo.NachTab, linkInfo.NachTabKey,
                                linkInfo.VonTabKey, sourceTable, linkInfo.VonTabKey,
                                If(where.IsNotEmpty(True), String.Format(" AND {0}", where), ""),
                                sOrderBy, targetTable
                                ))

                    Else
                        ' The union object is rebuilt from this step's source table, which for
                        ' every step after the first is the previous work table.
                        Me.PrepareObjectLink(sourceTable)
                        Table(targetTable).Close()

                        If linkInfo.Verbindung = ILink.LinkVerbindung.Tabellen_Ueberlappung Then
                            Try
                                ' Failures inside MiDo are handled like the single-link overlap
                                ' case; MiDo's result is ignored, so a step that returns False
                                ' does not stop the chain.
                                MiDo(String.Format("SELECT * FROM {0}" & _
                                                   " WHERE tmpObjectlinkVariable INTERSECTS {0}.obj AND Areaoverlap(tmpObjectlinkVariable, {0}.obj) > 0.001 {2}" & _
                                                   " INTO {1} NOSELECT undim tmpObjectlinkVariable", linkInfo.NachTab, targetTable, sOrderBy))
                            Catch ex As CynoDor.Shared.Error.WarningException
                                Throw
                            Catch ex As Exception
                                Throw New CynoDor.Shared.Error.WarningException("Die OVERLAPS-Verknüpfung konnte nicht durchgeführt werden. Eventuell befinden sich in einer der Relationen Objekte, die nicht vom Typ REGION sind.")
                            End Try
                        Else
                            MiDo(String.Format("SELECT * FROM {0}" & _
                                                   " WHERE tmpObjectlinkVariable {1} {0}.obj" & _
                                                   " {3} INTO {2} NOSELECT undim tmpObjectlinkVariable",
                                               linkInfo.NachTab, linkInfo.Verbindung, targetTable, sOrderBy))

                        End If
                    End If
                Next

                ' The intermediate work tables are closed after the loop; only resultTab stays
                ' open for the caller.
                If lstTmpTables IsNot Nothing Then
                    For Each tmpTable As String In lstTmpTables
                        Table(tmpTable).Close()
                    Next
                End If

                ' The return value is the wrapper for the final table, whether or not every step
                ' succeeded.
                CreateTempTable = Table(resultTab)
            End If

        End Function

        ''' <summary>
        ''' Setzt die Bounds Distance Units der Table
        ''' </summary>
        Public Sub SetTableBounds(ByVal tblName As String)

            ' Delegates to Common, which sets the bounds and distance units for the named table.
            MiCommonGis.SetTableBounds(tblName)

        End Sub

        ''' <summary>
        ''' Setzt die MapInfo Distanceunits
        ''' </summary>
        Public Sub SetDistanceUnit(ByVal unit As String)

            ' Delegates to Common, which sets the MapInfo distance unit.
            MiCommonGis.SetDistanceUnit(unit)

        End Sub

        ''' <summary>
        ''' Wenn die Tabelle bereits >0 records hat, wird über die Tabelle ein Objekt gebildet,
        ''' falls diese Tabelle keine Records enthält wird ein 0 Pline gebildet. Begründung: Es kann
        ''' nur ein geringer Zeitunterschied sein alles Punkte einer Tabelle erst in ein Objekt zusammenzufassen
        ''' und anschliessend den ersten Punkt aus der Tabelle zu nehmen oder direkt über die Tabelle das Objekt
        ''' zu bilden. Bei lediglich 26 Records einer Tabelle beträgt die Differenz 2 Sekunden.
        ''' </summary>
        Private Sub PrepareObjectLink(ByVal sourceTab As String)
            ' Bounds are set before building the union object so the geometry is created in the
            ' source table's bounds and units.
            Me.SetTableBounds(sourceTab)
            ' With zero rows no union is attempted and the empty polyline is used directly.
            Dim RecCount As Integer = Table(sourceTab).Rows.Count
            ' Dim failures are ignored (showMsg False); the variable may already exist.
            Me.MiDo("dim tmpObjectlinkVariable as object", False)
            ' A union failure is also tolerated and falls through to the empty polyline, so a
            ' spatial link against an empty or non-unionable source still has an object to compare
            ' with.
            If RecCount = 0 OrElse Not Me.MiDo(String.Format("create object as union from {0} into variable tmpObjectlinkVariable", sourceTab), False) Then
                ' The first attempt runs silently; only the repeat shows an error message when the
                ' empty polyline also cannot be created.
                If Not Me.MiDo("create Pline into variable tmpObjectlinkVariable 0", False) Then
                    Me.MiDo("create Pline into variable tmpObjectlinkVariable 0")
                End If
            End If
        End Sub

        Public Overrides Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As IGis.TableType) As ITable
            ' primaryKeyCol and tableType are ignored; the copy of the selection always holds all
            ' columns.
            Return CreateTempTableFromSelection(resultTab)
        End Function

        Public Overrides Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As ITable
            ' Copies only the listed columns of the current selection; Common's CloseQueryTab runs
            ' afterwards.
            MiDo(String.Format("SELECT {0} FROM {1} INTO {2} NOSELECT", colList.ToArray().Join(", "), "Selection", resultTab))

            CloseQueryTab()

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTableFromSelection(resultTab As String) As ITable
            ' FETCH First positions on the first selected row in the same command batch, just
            ' before the selection is copied to resultTab.
            MiDo(String.Format("FETCH First FROM Selection SELECT * FROM Selection INTO {0} NOSELECT", resultTab))

            CloseQueryTab()

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As ITable
            ' baseTableName is ignored; the bare RowId condition copies every row of the source
            ' table.
            MiDo(String.Format("SELECT * FROM {0} WHERE {1} INTO {2} NOSELECT", sourceTab, RowId, resultTab))

            Return Table(resultTab)
        End Function

        Public Overrides Function CreateTempTableLink(ByVal sourceTab1 As String, ByVal sourceTab2 As String,
                                                            ByVal linkCol() As CreateTempTableLinkCols,
                                                            ByVal resultTab As String) As ITable
            Dim where As String = ""
            ' Each pair adds "A.col1=B.col2 and ", so two pairs give "A.x=B.x and A.y=B.y and "
            ' before trimming.
            For Each creColLink As CreateTempTableLinkCols In linkCol
                where &= String.Format("{0}.{1}={2}.{3} and ", sourceTab1, creColLink.LinkCol1, sourceTab2, creColLink.LinkCol2)
            Next
            ' Removing the last four characters cuts the final "and ", leaving "A.x=B.x and
            ' A.y=B.y ". At least one pair is needed: with an empty array the string is empty and
            ' Remove throws ArgumentOutOfRangeException.
            where = where.Remove(where.Length - 4)

            MiDo(String.Format("SELECT * FROM {0},{1} WHERE {2} INTO {3} NOSELECT",
                               sourceTab1, sourceTab2, where, resultTab))
            Return Table(resultTab)
        End Function

        Public Function CreateTempTableByCircle(ByVal sourceTab As String, ByVal resultTab As String,
                                                ByVal rechtswert As Double, hochwert As Double, radius As Double) As ITable
            ' The coordinates and radius are turned into command text through Common's
            ' CastDoubleToString.
            Dim rw = MiCommonGis.CastDoubleToString(rechtswert)
            Dim hw = MiCommonGis.CastDoubleToString(hochwert)
            Dim r = MiCommonGis.CastDoubleToString(radius)

            ' Clears any TmpDotNetPoint left from an earlier call; the failure when none exists is
            ' silent.
            Me.MiDo("Undim TmpDotNetPoint", False)
            ' The circle is built in metres because the distance unit is set to "m" in the same
            ' batch.
            Me.MiDo(String.Format("dim TmpDotNetPoint as object " & _
                                  " Set Distance Units ""m"" TmpDotNetPoint=CreateCircle({0},{1},{2})", rw, hw, r))

            ' The result table is closed first, so the query can write a fresh table under that
            ' name.
            Table(resultTab).Close()
            ' "contains part" keeps the source objects that overlap the circle at least partly,
            ' not only those entirely inside it.
            Me.MiDo(String.Format("select * from {0} where TmpDotNetPoint contains part obj into {1} noselect", _
                                  sourceTab, HandleQuotes(resultTab)))
            Me.MiDo("Undim TmpDotNetPoint", False)

            Return Table(resultTab)
        End Function

        ''' <summary>
        ''' Schreibt einen neuen Datensatz in die Tabelle und Selektiert diesen
        ''' </summary>
        Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As ITable
            ' Wraps the single key/value pair in an array for the ParamArray overload; isEqual is
            ' not passed on, and that overload always selects with equality.
            Return CreateTempTableFromNewRecord(sourceTab, resultTab, New KeyValuePair(Of String, Object)() _
                                                {New KeyValuePair(Of String, Object)(valKeyColName, keyValue)})
        End Function

        Public Overrides Function CreateTempTableFromNewRecord(
            sourceTab As String, resultTab As String, ByVal ParamArray keyValues() As KeyValuePair(Of String, Object)) As ITable

            ' Start and end RowIds of -1 make GetDataTable return only the column structure, with
            ' no rows read.
            Dim dt As DataTable = Table(sourceTab).GetDataTable(-1, -1)
            Dim dr As DataRow
            dr = dt.NewRow()

            ' set new object values:
            For Each keyValue As KeyValuePair(Of String, Object) In keyValues
                ' Keys must be column names of the source table; an unknown name makes the DataRow
                ' indexer throw before anything is saved.
                dr(keyValue.Key) = keyValue.Value
            Next

            ' Create new record:
            dt.Rows.Add(dr)

            ' ... and save the record:
            Table(sourceTab).SaveDataTable(dt)

            ' finally Create and Open the temp.Tab for the user:
            Dim rowNr As String = CStr(Table(sourceTab).Rows.Count)
            ' The RowId key column reports the integer type, so the row number goes into a numeric
            ' RowId= filter.
            Return CreateTempTable(sourceTab, resultTab, KeyColName, rowNr, True)
        End Function

        Public Overrides Function CreateSelectionFromTable(tblName As String, baseTable As String) As Boolean
            ' Without INTO the query result becomes the current MapInfo selection; baseTable is
            ' not used.
            Return MiDo(String.Format("SELECT * FROM {0}", tblName))
        End Function

        Public Overrides Function CreateSelectionFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean
            Dim ret As Boolean = False
            Dim myWhere As String = Nothing

            ' A closed table cannot be queried, so the resource message is thrown before any
            ' filter is built.
            If Not Table(tblName).Open Then
                Throw New Exception(String.Format(Resources.Resources.DLG_0120, tblName))
            End If

            For Each val As String In indList
                ' Values are quoted only for text columns other than the RowId key column.
                If Not keyCol.Equals(KeyColName) Then
                    If Table(tblName).Column(keyCol).DataTyp = IColumn.ColDataType.caDtText Then
                        val = HandleQuotes(val)
                    End If
                End If

                ' Builds " OR key=val" for each value; for key Nr and values 3 and 7 the text is "
                ' OR Nr=3 OR Nr=7".
                myWhere = myWhere & " OR " & keyCol & "=" & val
            Next

            ' An empty list leaves the filter Nothing, which VB compares as equal to "", so no
            ' query runs and False is returned.
            If myWhere <> "" Then
                ' Drops the leading " OR ", giving "Nr=3 OR Nr=7".
                myWhere = myWhere.Remove(0, 4)

                Dim query As String = String.Format("SELECT * FROM {0} WHERE {1}", _
                                                    tblName, myWhere)

                ret = MiDo(query)
            End If

            Return ret
        End Function

        Public Overrides Function CreateSelectionMiFromTable(tblName As String, baseTable As String) As Boolean
            ' Same behaviour as CreateSelectionFromTable; this contract member has no separate
            ' MapInfo variant.
            Return CreateSelectionFromTable(tblName, baseTable)
        End Function

        Public Overrides Function CreateSelectionMiFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean
            ' Same behaviour as the key-list CreateSelectionFromTable overload.
            Return CreateSelectionFromTable(tblName, keyCol, indList)
        End Function

        ''' <summary>
        ''' Erstellt eine Selektion über einen Table-Join
        ''' </summary>
        ''' <param name="tblName">Name der Tabelle</param>
        Public Overloads Function CreateSelectionFromTable(ByVal tblName As String, ByVal baseTableName As String,
                                                 ByVal keyCol As String, ByVal resultTab As String) As Boolean


            If Not Table(tblName).Open Then
                Throw New Exception(String.Format(Resources.Resources.DLG_0120, tblName))
            End If

            ' Joins the two tables on a column with the same name in both, for example "SELECT *
            ' FROM A,B WHERE A.Nr = B.Nr".
            Dim query As String = String.Format("SELECT * FROM {0},{1} WHERE {2}.{3} = {4}.{5}", tblName, baseTableName, tblName, keyCol, baseTableName, keyCol)

            ' With a result name the join is written to that table; otherwise it becomes the
            ' current selection.
            If resultTab.IsNotEmpty Then
                query += String.Format(" Into {0}", resultTab)
            End If

            Return MiDo(query)
        End Function

        Public Function CreateSelectionFromTableGraphical(ByVal tableName As String, ByVal baseTableName As String,
                                             ByVal resultTab As String, ByVal showError As Boolean) As Boolean

            Dim Result As Boolean
            ' Fixed temp file name, so each call overwrites the native copy written by the
            ' previous one.
            Dim tabTmpFile As String = Path.Combine(TempPath, "tmpSelFromTblGraph" + ".TAB")
            Try
                If Not Table(baseTableName).Open Then
                    Throw New Exception(String.Format(Resources.Resources.DLG_0120, baseTableName))
                End If

                Dim myTable As ITable = Table(tableName)

                If Not myTable.Open Then
                    Throw New Exception(String.Format(Resources.Resources.DLG_0120, myTable.Name))
                End If

                ' Map redraw and progress bars stay off during the work; the Finally block turns
                ' them on again on every exit path.
                Me.MiDo("Set Map Redraw Off" & _
                        " Set Progressbars Off")

                ' Copies the current rows of tableName into the work table tmpSelFromTblGraph
                ' without selecting them.
                Me.MiDo(String.Format("Select * From {0} Into {1} Noselect ", _
                            tableName, "tmpSelFromTblGraph"))

                CloseQueryTab()

                ' Row count code 8 of TableInfo is also used as the row count elsewhere in this
                ' file. A count of zero selects the whole work table and returns True without any
                ' spatial matching.
                If CInt(MiEval(String.Format("TableInfo({0}, {1})", "tmpSelFromTblGraph", 8))) = 0 Then ' TableInfo(nTable,1) hat statt 1 einen 0 Wert geliefert. Deshalb, dann alle Datensätze anzeigen.
                    Me.MiDo(String.Format("Select * from {0}", "tmpSelFromTblGraph"))
                    Me.MiDo(String.Format("Close Table {0} ", "tmpSelFromTblGraph"))
                    Return True
                End If

                ' Rows without an object are counted in a second work table. Any such row aborts
                ' with an InfoException, because the spatial match below needs an object for every
                ' row.
                Me.MiDo(String.Format("Select * From {0} Where Not obj Into {1} Noselect", _
                                       "tmpSelFromTblGraph", "tmpSelFromTblGraphNotObject"))

                Dim temp2 As Integer = CInt(MiEval(String.Format("TableInfo({0}, {1})", "tmpSelFromTblGraphNotObject", 8)))
                Me.MiDo(String.Format("Close Table {0} ", "tmpSelFromTblGraphNotObject"))
                If temp2 > 0 Then ' es wurden ausgewählte Datensätze gefunden, welche nicht graphisch sind.
                    Me.MiDo(String.Format("Close Table {0} ", "tmpSelFromTblGraph"))
                    Throw New CynoDor.Shared.Error.InfoException("Die aktuelle Auswahl ist nicht komplett grafisch!")
                End If

                ' Saves the work table as a native file and reopens it under the same name, so the
                ' Update below can change its objects.
                Dim sQuery As String = String.Format("Commit Table {0} As {1} TYPE NATIVE Charset {2} Interactive ", "tmpSelFromTblGraph", HandleQuotes(tabTmpFile), HandleQuotes("WindowsLatin1"))
                sQuery += String.Format("Close Table {0} ", "tmpSelFromTblGraph")
                sQuery += String.Format("Open Table {0} AS {1} ", HandleQuotes(tabTmpFile), "tmpSelFromTblGraph")
                ' Applies the base table's coordinate system (TableInfo code 29, also read by
                ' CoordSysString) through Run Command, so the centroids and the buffer are
                ' computed in the base table's system.
                sQuery += String.Format("Run Command {0}Set {1}+TableInfo({2},29) ", """", """", HandleQuotes(baseTableName))
                sQuery += String.Format("Set Distance Units {0} ", HandleQuotes("m"))
                ' Each object is replaced by a point at its centroid.
                sQuery += String.Format("Update {0} Set obj=CreatePoint(CentroidX(obj),CentroidY(obj)) ", "tmpSelFromTblGraph")
                ' All those points are merged into one buffer object myobj with a width of 0.1 m.
                sQuery += String.Format("Dim myobj As Object Create Object As buffer From {0} Into Variable myobj width 0.1 units ""m"" type cartesian resolution 3 ", "tmpSelFromTblGraph")
                ' The base-table rows whose objects lie within the buffer become the selection, or
                ' go into resultTab when a name is given.
                sQuery += String.Format("Select * From {0} Where obj Within myobj ", baseTableName)

                If resultTab.IsNotEmpty Then
                    sQuery += String.Format("Into {0} ", resultTab)
                End If

                sQuery += String.Format("Close Table {0} ", "tmpSelFromTblGraph")
                sQuery += "UnDim myobj "
                ' The whole batch runs in one MiDo call, and its success is the method's result.
                Result = Me.MiDo(sQuery)
                Return Result
            Catch ex As CynoDor.Shared.Error.InfoException
                ' An InfoException, such as the non-graphical selection above, is rethrown only
                ' when showError is set; otherwise the method returns False.
                If showError Then
                    Throw
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Any other failure is absorbed: the buffer variable and both work tables are
                ' released silently and the method falls through to return Result, which is still
                ' False.
                Me.MiDo("UnDim myobj ", False)
                Me.MiDo(String.Format("Close Table {0} ",
                                        "tmpSelFromTblGraphNotObject"), False)
                Me.MiDo(String.Format("Close Table {0} ", "tmpSelFromTblGraph"), False)
            Finally
                Me.MiDo("Set Map Redraw ON" &
                        " Set Progressbars ON")
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Creates the Selection from the last Record added to the Table with INSERT INTO
        ''' </summary>
        ''' <param name="tabName">Name of the Table in mapinfo</param>
        Private Function CreateSelectionFromLastRecInTable(ByVal tabName As String) As Boolean
            ' The last added record is taken to be the one with RowId equal to the row count; a
            ' 12-row table selects RowId 12.
            Dim rowCount As Integer = Table(tabName).Rows.Count
            Return MiDo(String.Format("SELECT * FROM {0} WHERE {1} = {2}", tabName, RowId, rowCount.ToString))
        End Function

        ''' <summary>
        ''' Es wird geprüft, ob die Selektion alle Kriterien erfüllt wurden, um eine Spalte einer 
        ''' Basistabelle überschreiben zu können.
        ''' </summary>
        ''' <param name="selTableName">Name der Selktionstabelle</param>
        Private Sub CheckColumnFromTableFunction(ByVal selTableName As String)
            Dim TabInfo As New TableInfo(selTableName, Me)
            ' Column functions can only write into a query (result) table, so base tables and
            ' views are rejected.
            If TabInfo.TabType <> TableInfo.TabInfoType.Result Then
                Throw New NotSupportedException(String.Format(Resources.Resources.ERR_0069, selTableName))
            End If
            ' The table must hold exactly one row, because callers read the computed value from
            ' row 0.
            If TabInfo.Rows.Count <> 1 Then
                Throw New NotSupportedException(String.Format(Resources.Resources.ERR_0070, selTableName))
            End If
        End Sub

        ''' <summary>
        ''' Berechnet mit den Werten aus einer anderen Spalte einen Wert und gibt diesen zurück
        ''' </summary>
        ''' <param name="selTableName">Name der Selektionstabelle</param>
        ''' <param name="baseTableName">Name der Basistabelle</param>
        ''' <param name="fromSelTableName">Name der Selektionstabelle für die Funktion</param>
        ''' <param name="fromBaseTableName">Name der Basistabelle für die Funktion</param>
        ''' <param name="columnName">Name der Spalte, in der der Wert berechnet werden soll</param>
        ''' <returns>berechneten Wert</returns>
        Public Overrides Function GetColumnFromTableFunctionTempValue(ByVal selTableName As String,
                                                                      ByVal baseTableName As String,
                                                                      ByVal fromSelTableName As String,
                                                                      ByVal fromBaseTableName As String,
                                                                      ByVal columnName As String,
                                                                      ByVal fkt As String,
                                                                      ByVal linkInfos As ILink.LinkInfo()) As Object
            Dim myVal As String
            ' The selection must be a single-row result table (see CheckColumnFromTableFunction).
            CheckColumnFromTableFunction(selTableName)

            ' A missing column is created as a dynamic column filled by the function over the
            ' linked table (UpdateWithFunction with dynamic=True).
            If Not Table(selTableName).Column(columnName).Exists Then
                Table(selTableName).Column(columnName).UpdateWithFunction(fkt, fromSelTableName, linkInfos, True)
            End If

            If Table(selTableName).Column(columnName).Exists Then
                ' Reads the single row; ParseToObject with code 8 returns a numeric text as
                ' Double, for example "12.5" becomes 12.5, and any other text is returned
                ' unchanged.
                myVal = CStr(Table(selTableName).GetRawValue(columnName, 0))
                If myVal.IsNotNull AndAlso
                        myVal.IsNumeric() Then
                    Return ParseToObject(8S, myVal)
                Else
                    Return myVal
                End If
            End If

            ' Returned when the column still does not exist after the update attempt.
            Return "NoValue!"
        End Function

        Public Overrides Function GetColumnFunctionTempValue(ByVal selTableName As String,
                                                             ByVal baseTableName As String,
                                                             ByVal columnName As String,
                                                             ByVal fkt As String) As Object

            Dim myVal As String
            CheckColumnFromTableFunction(selTableName)

            ' An existing column is read from the single row; otherwise the function is evaluated
            ' directly against the selection table through ExecuteScalar.
            If Table(selTableName).Column(columnName).Exists Then
                myVal = CStr(Table(selTableName).GetRawValue(columnName, 0))
            Else
                myVal = ExecuteScalar(String.Format("SELECT {0} from {1}", fkt, selTableName))
            End If

            ' Numeric results are returned as Double using the English culture, other results as
            ' the raw string.
            If myVal.IsNotNull AndAlso
                    myVal.IsNumeric() Then
                Return ParseToObject(8S, myVal)
            Else
                Return myVal
            End If

        End Function

        Public Overrides Iterator Function ExportData(tableNames As List(Of String)) As IEnumerable(Of DataTable)
            ' No table names means nothing is yielded; the iterator ends at once.
            If tableNames.IsNull() OrElse tableNames.Count = 0 Then
                Return
            End If

            ' All tables are exported into one temporary SQLite file first and then read back from
            ' it.
            Dim dbPath As String = SaveTablesAsSqLiteDatabase(tableNames, "ExportTmp")

            Using sqliDb As New SqliDatabase(New DataTypes.SqliSettings(dbPath))
                For Each tableName As String In tableNames
                    Dim dt As DataTable = sqliDb.GetDataTable(tableName)
                    ' The geometry column is dropped, so only attribute data is yielded.
                    If dt.Columns("Geometry").IsNotNull() Then
                        dt.Columns.Remove("Geometry")
                    End If

                    ' Data column i is paired with source column i-1, so the loop starts at 1 and
                    ' the first column of the SQLite table is left unpaired.
                    For i = 1 To dt.Columns.Count - 1
                        Dim col = dt.Columns(i)
                        If col.DataType Is GetType(DateTime) Then
                            ' Date, date-time and time columns get a "Pattern" extended property
                            ' from the installed UI culture's short date and long time patterns.
                            ' Continue For leaves every other DateTime column without a pattern.
                            Select Case Table(tableName).Column(i - 1).DataTyp
                                Case IColumn.ColDataType.caDtDate
                                    col.ExtendedProperties.Add("Pattern", Globalization.CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern)
                                Case IColumn.ColDataType.caDtDateTime
                                    col.ExtendedProperties.Add("Pattern", Globalization.CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern & " " &
                                                              Globalization.CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern)
                                Case IColumn.ColDataType.caDtTime
                                    col.ExtendedProperties.Add("Pattern", Globalization.CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern)
                                Case Else
                                    Continue For
                            End Select
                        End If
                    Next

                    ' Hidden columns are removed before each table is handed to the caller.
                    Yield BaseDataGis.RemoveHiddenColumns(dt, True)
                Next
            End Using
        End Function

        Private Function SaveTablesAsSqLiteDatabase(tableNames As IEnumerable(Of String), fileName As String) As String
            Dim tmpExptabName As String = String.Format("{0}", fileName)
            ' The database file is ExportTmp.sqlite in TempPath (for the name passed by
            ' ExportData) and is deleted first, so each export starts with an empty database.
            Dim sqliteDbPath As String = Path.Combine(TempPath, tmpExptabName & ".sqlite")

            InOut.DeleteFile(sqliteDbPath)

            ' Each table goes into the same SQLite file, named after its source table through
            ' DbmsTable, while the MapInfo-side alias stays the fixed temp name.
            For Each tblName As String In tableNames
                Dim tmpExptabPath As String = Path.Combine(TempPath, String.Format("{0}.tab", tmpExptabName))

                ' Tmp. .TAB-Datei löschen
                InOut.DeleteFile(tmpExptabPath)

                ' All columns of the table are collected so the MapInfoId column can be taken out
                ' of the select list.
                Dim cols As List(Of String) = Table(tblName).Columns.GetList()
                Dim message = ""
                ' NoAddToBaseTableList keeps these temporary exports out of the TableManager's
                ' base table list.
                Dim param As New ITable.TableParams() With {.TableType = IGis.TableType.SQLite,
                                                            .DbmsConnSettings = New CynoDor.Data.SQLite.DataTypes.SqliSettings(sqliteDbPath),
                                                            .Name = tmpExptabName,
                                                            .DbmsTable = tblName,
                                                            .Path = tmpExptabPath,
                                                            .NoAddToBaseTableList = True}
                'Die Spalten MapInfoId muss entfernt werden, sonst gibt es eine Fehlermeldung beim Speichern (MapInfo: 1959)
                'Für Versionen kleiner MapInfo X kann diese Spalte aber nicht entfernt werden. Spätestens mit MapInfo X muss die Spalte immer entfernt und immer als Tab04-File (WDF) gespeichert werden
                '=> Wird aber für alle Versionen Kleiner gleich geeschrieben
                If cols.Contains(ColMapinfoId) Then
                    ' Without the MapInfoId column only the remaining columns are copied; when it
                    ' is not present, "*" copies every column.
                    cols.RemoveAll(Function(i) i.IsEqual(ColMapinfoId, True))
                Else
                    cols = New List(Of String) From {"*"}
                End If
                Dim selTab As ITable = CreateTempTable(tblName, tmpExptabName, cols)

                ' Wenn die Tabelle zuvor ein Mappable Table war, dann muss diese in ein natives Tab gespeichert werden
                If TableMi(tblName).TabType = Data.TableInfo.TabInfoType.Result Then
                    CommitAsNativeCloseAndOpen(selTab, tmpExptabName, True)
                End If

                Try
                    selTab.SaveAsDbmsTable(param, message)
                Catch ex As Exception
                    ' Only a WarningException wrapped as the inner exception with error number
                    ' 1959 is retried: the copy is committed as native without its map objects,
                    ' and the save runs once more. Any other failure is rethrown.
                    Dim wrnEx As CynoDor.Shared.Error.WarningException = TryCast(ex.InnerException, CynoDor.Shared.Error.WarningException)
                    If wrnEx.IsNull() OrElse wrnEx.ErrorNumber <> 1959 Then
                        Throw
                    End If
                    CommitAsNativeCloseAndOpen(selTab, tmpExptabName, True)
                    selTab.SaveAsDbmsTable(param, message)
                Finally
                    ' The temporary copy is closed whether or not the save worked.
                    selTab.Close()
                End Try
            Next

            Return sqliteDbPath
        End Function

        Private Function CommitAsNativeCloseAndOpen(tbl As ITable, tblExpName As String, removeMappable As Boolean) As ITable
            ' The native copy is written beside the export as "<name>_wog.tab"; any previous file
            ' of that name is deleted first.
            Dim tmpExptabPath As String = Path.Combine(TempPath, tblExpName & "_wog.tab")
            InOut.DeleteFile(tmpExptabPath)
            ' Commit, close, reopen under the same alias and, when asked, Drop Map run as one
            ' batch, so the returned wrapper refers to the native copy.
            Dim sQuery = String.Format("Commit Table {0} As {1} TYPE NATIVE Charset {2} Interactive ", tbl.Name, HandleQuotes(tmpExptabPath), HandleQuotes("WindowsLatin1"))
            sQuery += String.Format("Close Table {0} ", tbl.Name)
            sQuery += String.Format("Open Table {0} AS {1} ", HandleQuotes(tmpExptabPath), tbl.Name)
            If removeMappable Then
                ' Drop Map removes the graphic objects from the reopened table.
                sQuery += String.Format("Drop Map {0} ", tbl.Name)
            End If
            MiDo(sQuery)

            ' Returns the wrapper for the reopened table, looked up under the unchanged name.
            Return Table(tbl.Name)
        End Function

        Public Sub InsertIntoTable(resultTab As String, sourceTab As String, colList As List(Of String))
            Dim strCols As String = ""
            Dim sqlInsertIntoTable As String
            ' An empty source table inserts nothing, so the method returns before any command is
            ' built.
            If Not Table(sourceTab).Rows.Count > 0 Then Exit Sub
            For Each col As String In colList
                ' Any MapBasic variable with the same name as a column is released before the
                ' INSERT names those columns; the failure when none exists is silent.
                MiDo("undim " + col, False)
                ' Builds "a , b , c", which serves as both the target column list and the select
                ' list.
                If strCols.Length > 0 Then strCols &= " , "
                strCols &= col
            Next
            If Not strCols = "" Then
                ' The result is for example "INSERT INTO R (a , b) SELECT a , b FROM S", run
                ' without commit.
                sqlInsertIntoTable = "INSERT INTO " & resultTab & " (" & strCols & ")" & " SELECT " & strCols & " FROM " & sourceTab
                TableMi(resultTab).RunUpdateCommand(sqlInsertIntoTable, False)
            End If
        End Sub

        Public Overrides Sub CloseTempTables()
        End Sub

        ''' <summary>
        ''' Bildet das passende Objekt für die gegebene MapInfoFiledType aus dem value.
        ''' </summary>
        ''' <param name="miFieldType">Der MapInfo-Feldtyp, zu dem value geparst werden soll</param>
        ''' <param name="value">String: der Wert, der geparst werden soll</param>
        ''' <returns>Object: Das gegeparste Objekt</returns>
        Private Function ParseToObject(ByRef miFieldType As Short, ByVal value As String) As Object

            ' Decodes a fetched string by MapInfo field type code, using the same codes that
            ' CreateDataTable stores in MiColDef.ColType.
            Select Case miFieldType
                Case 1   'caDtText
                    Return value
                Case 3   'cadtInteger
                    Return Int32.Parse(value)
                Case 8   'caDtFloat
                    ' Floats and decimals are parsed with the English culture, because MapInfo
                    ' returns values with a dot as decimal separator.
                    Return Double.Parse(value, CultureInfoEn)
                Case 5   'caDtDate
                    ' A date must be eight digits: year (4), month (2) and day (2). Any other
                    ' length, including an empty value, becomes DBNull.
                    If value.Length = 8 Then
                        Return New DateTime(CInt(value.Substring(0, 4)),
                                            CInt(value.Substring(4, 2)), CInt(value.Substring(6, 2)))
                    Else
                        Return DBNull.Value
                    End If
                Case 37  'caDtTime
                    ' A time must be nine characters; hours, minutes and seconds come from the
                    ' first six, and the date part is the fixed base date in the code.
                    If value.Length = 9 Then
                        Return New DateTime(1970, 1, 1,
                                            CInt(value.Substring(0, 2)), CInt(value.Substring(2, 2)), CInt(value.Substring(4, 2)))
                    Else
                        Return DBNull.Value
                    End If
                Case 38  'caDtDateTime
                    ' A date-time must be 17 characters; the first 14 give year, month, day, hour,
                    ' minute and second, and the last three are not read.
                    If value.Length = 17 Then
                        Return New DateTime(CInt(value.Substring(0, 4)), CInt(value.Substring(4, 2)), CInt(value.Substring(6, 2)),
                                            CInt(value.Substring(8, 2)), CInt(value.Substring(10, 2)), CInt(value.Substring(12, 2)))
                    Else
                        Return DBNull.Value
                    End If
                Case 6   'caDtLogical
                    ' Logical values go through the ToBool extension.
                    Return value.ToBool()
                Case 4   'caDtSmallInteger
                    Return Int16.Parse(value)
                Case 2   'caDtDecimal
                    Return Decimal.Parse(value, CultureInfoEn)
                Case Else
                    ' Unknown type codes, and text, are returned as the raw string.
                    Return value
            End Select

        End Function

#Region "direkte Schlagwort-Infos zu aktuellen Selektion"

        ''' <summary>
        ''' Answers questions about the current MapInfo selection by evaluating SelectionInfo()
        ''' codes and by copying the selection into work tables when its data is needed.
        ''' </summary>
        Private Class SelectionInfo
            Inherits BaseDataGis.BaseSelectionInfo

            Public Sub New(dataGis As Data)
                ' Stores the owning Data so every query runs through the same Common instance.
                _MiDataGis = dataGis
            End Sub

            Private ReadOnly Property MiDataGis As Data

            Public Overrides ReadOnly Property BaseTableName As String
                Get
                    ' SelectionInfo code 1 is read as the base table name; no caching, so each
                    ' read asks MapInfo again.
                    Return MiSelectionInfo(1)
                End Get
            End Property

            Public Overrides ReadOnly Property BaseTableType As IGis.TableType
                Get
                    ' MapInfo selections are always reported as native tab tables here.
                    Return IGis.TableType.Native_Tab
                End Get
            End Property

            Public Overrides ReadOnly Property FirstRowHasObject As Boolean
                Get
                    Dim str As String
                    Try
                        ' The selection is copied to tmpSelection and then reduced to its first
                        ' row in tmpSelection1, so the object of exactly one row can be read.
                        MiDataGis.CreateTempTableFromSelection("tmpSelection")
                        MiDataGis.CreateTempTable("tmpSelection", "tmpSelection1", "rowid = 1")
                        MiDataGis.MiDo("Fetch First From tmpSelection1", False)
                        ' str$() of the row's object is evaluated silently; an empty text is read
                        ' as "no object".
                        str = MiDataGis.MiEval("str$(tmpSelection1.obj)", False)
                    Finally
                        ' Both work tables are closed even when the checks fail.
                        MiDataGis.Table("tmpSelection1").Close()
                        MiDataGis.Table("tmpSelection").Close()
                    End Try
                    Return str <> ""
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String
                Get
                    ' SelectionInfo code 2 gives the selection's own name.
                    Return MiSelectionInfo(2)
                End Get
            End Property

            Public Overrides ReadOnly Property RowCount As Integer
                Get
                    ' SelectionInfo code 3 is converted to an integer row count.
                    Return MiSelectionInfo(3).ConvertToInt()
                End Get
            End Property

            Public Overrides ReadOnly Property Data As DataTable
                Get
                    ' The selection is copied into tempSelection, read in full through
                    ' GetDataTable, and the copy is dropped again.
                    MiDataGis.CreateTempTableFromSelection("tempSelection")
                    Dim dt As DataTable = MiDataGis.Table("tempSelection").GetDataTable()
                    MiDataGis.Table("tempSelection").Drop()
                    Return dt
                End Get
            End Property

            Public Overrides ReadOnly Property Data(ByVal colList As List(Of String)) As DataTable
                Get
                    ' The listed columns are copied, then read through ToDataTable, which goes
                    ' through a CSV export, so every column comes back as text.
                    MiDataGis.CreateTempTableFromSelection("tempSelection", colList)
                    Dim dt As DataTable = MiDataGis.Table("tempSelection").ToDataTable(Nothing)
                    MiDataGis.Table("tempSelection").Drop()
                    Return dt
                End Get
            End Property

            Public Overrides Sub CopyObjectIntoTable(tableName As String, selectNewRecord As Boolean)
                ' The selection must have an object in its first row; otherwise an InfoException
                ' with a resource message is thrown.
                If Not FirstRowHasObject Then
                    Throw New CynoDor.Shared.Error.InfoException(Resources.Resources.WRN_0021)
                End If

                ' Objekt der ersten Zeile in TmpVariable speichern und dieses in die
                ' Relation übertragen
                MiDataGis.MiDo("DIM tmpOBJ1 as Object", False)
                ' The object of the current selection row goes into tmpOBJ1; both steps run
                ' silently.
                MiDataGis.MiDo("tmpOBJ1=selection.obj", False)

                Try
                    ' Closing the query table is best effort; any exception is ignored.
                    MiDataGis.CloseQueryTab()
                Catch ex As Exception
                End Try

                Dim sQuery As String = String.Format("insert into {0} (obj) values (tmpOBJ1)", tableName)
                ' Inserts a new row holding only the object and commits at once.
                MiDataGis.TableMi(tableName).RunUpdateCommand(sQuery, True)
                ' The variable is released after the insert, so a later call can Dim it again.
                MiDataGis.MiDo("Undim tmpOBJ1", False)

                If selectNewRecord Then
                    ' The new row is then selected as the table's last record.
                    MiDataGis.CreateSelectionFromLastRecInTable(tableName)
                End If
            End Sub

            Public Overrides Sub Close()
                ' Closes the table named by DefaultSelectionTableName interactively.
                MiDataGis.MiDo(String.Format("Close Table {0} Interactive", MiDataGis.DefaultSelectionTableName))
            End Sub

            Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String)
            End Sub

            Public Overrides Sub [Set](tableType As IGis.TableType, baseTblName As String, selectionName As String)
            End Sub

            Private Function MiSelectionInfo(ByVal infoParameter As Integer) As String
                Return MiDataGis.MiEval(String.Format("SelectionInfo({0})", infoParameter))
            End Function
        End Class

#End Region

        Partial Public Class TableInfo
            Inherits BaseDataGis.BaseTableInfo
            ''' <summary>
            ''' Single-slot cache for Column(): a request for a different name or index replaces it.
            ''' </summary>
            Private _colInfo As ColumnInfo
            Private _colsInfo As ColumnsInfo
            Private _rowsInfo As RowsInfo

            Public Sub New(ByVal name As String, ByVal dataGis As Data)
                MyBase.New(dataGis)
                ' The name is fixed at construction; OpenTabTable and OpenDbmsTable treat an empty
                ' name as "take the name from the path or DBMS table".
                _Name = name
            End Sub

            Private ReadOnly Property MiDataGis As Data
                Get
                    ' The base class stores the owner as the generic data type; this cast gives
                    ' access to the MapInfo-specific members.
                    Return CType(DataGis, Data)
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String

            Public Overrides ReadOnly Property Columns As IColumns
                Get
                    ' Created once per wrapper; it reads the column count again from MapInfo on
                    ' each use.
                    If _colsInfo Is Nothing Then
                        _colsInfo = New ColumnsInfo(Me, MiDataGis)
                    End If
                    Return _colsInfo
                End Get
            End Property

            Public Overrides ReadOnly Property CoordSysString As String
                Get
                    ' TableInfo code 29 returns the coordinate system clause; it is read silently.
                    Return MiDataGis.MiEval(String.Format("TableInfo({0},{1})", Name, 29), False)
                End Get
            End Property

            Public Overrides ReadOnly Property CoordSysEpsgCode As Integer
                Get
                    ' Non-mappable tables have no coordinate system, so 0 is returned without
                    ' asking MapInfo.
                    If Mappable Then
                        ' The coordinate system string is converted to an EPSG code by MapBasic's
                        ' CoordSysStringToEPSG and parsed as an integer.
                        Return MiDataGis.MiEval(String.Format("CoordSysStringToEPSG(TableInfo({0}, {1}))", Name, 29)).ConvertTo(Of Integer)()
                    Else
                        Return 0
                    End If
                End Get
            End Property

            Public Overrides ReadOnly Property Rows As IRows
                Get
                    If _rowsInfo Is Nothing Then
                        _rowsInfo = New RowsInfo(Me, MiDataGis)
                    End If
                    Return _rowsInfo
                End Get
            End Property

            Public Overrides ReadOnly Property HasDeletedRows As Boolean
                Get
                    Dim result As Boolean
                    Dim query As String = ""
                    Dim notDone As Boolean = True
                    Dim counter As Integer = 0
                    ' Up to eleven attempts: the tenth failure switches notDone off, so the
                    ' eleventh failure is rethrown; earlier failures wait 25 ms before the next
                    ' attempt.
                    Do While notDone
                        counter += 1
                        If counter > 10 Then notDone = False
                        Try
                            ' Copies the rows with RowId > 0 into tmpTableChecker.
                            MiDataGis.MiDo(String.Format("Select * from {0} where {1} > 0 into {2} noselect", Name, DataGis.RowId, "tmpTableChecker"))
                            query = String.Format("TableInfo({0}, {1})", "tmpTableChecker", 8)
                            ' Compares that copy's row count (TableInfo code 8) with Rows.Count; a
                            ' difference is reported as deleted rows.
                            Dim resMifCnt As Integer = Integer.Parse(MiDataGis.MiEval(query, False))
                            Dim resRowCnt As Integer = Rows.Count
                            If resMifCnt <> resRowCnt Then
                                result = True
                            Else
                                result = False
                            End If
                            Return result
                        Catch ex As Exception
                            ' Every failed attempt is logged together with the last expression
                            ' text before the retry or rethrow.
                            Globals.Info.Protocol.Write(New Exception(query, ex))
                            If notDone Then
                                System.Threading.Thread.Sleep(25) ' Setzen des tmpTableChecker kann fehlschlagen, wenn CynoDor das Objekt nutzt bzw. MapInfo noch mit dem Objekt arbeitet. Durch das warten ist es sehr  wahrscheinlich das es beim 2. Versuch gegen muss.
                            Else
                                Throw
                            End If
                        Finally
                            ' The check table is closed after every attempt, successful or not.
                            MiDataGis.Table("tmpTableChecker").Close()
                        End Try
                    Loop

                    Return result
                End Get
            End Property

            Public Overrides ReadOnly Property Mappable As Boolean
                Get
                    ' TableInfo code 5 tells whether the table is mappable; it is read silently.
                    Return MiTableinfo(5, False).ToBool()
                End Get
            End Property

            ''' <summary>
            ''' Name of Table - if specified Table is a direct Mapinfo-Table then the UserTableName is the tablename.
            '''                - if specified Table is a Dbms-Table then the UserTableName is the tablename of the mappable table which is defined 
            '''                  in mapcatalog for current dbms-table.
            ''' </summary>
            Public ReadOnly Property MappableTable As String
                Get
                    ' TableInfo code 12 gives the name of the mappable table.
                    Return MiTableinfo(12, False)
                End Get
            End Property

            Public Overrides ReadOnly Property UserTableName As String
                Get
                    ' The user name is the same as the MapInfo alias.
                    Return Name
                End Get
            End Property

            Public Overrides ReadOnly Property TableType As IGis.TableType
                Get
                    ' Every table wrapper in this class reports the native tab type, even for
                    ' tables opened through DBMS links.
                    Return IGis.TableType.Native_Tab
                End Get
            End Property

            ''' <summary>
            ''' TableInfo(, 3) (TAB_INFO_TYPE): 2 is a query (result) table.
            ''' </summary>
            Public Enum TabInfoType
                Base = 1
                Result = 2
                View = 3
                TAB_INFO_READONLY = 5
            End Enum

            Public ReadOnly Property TabType As TabInfoType
                Get
                    ' TableInfo code 3 is parsed and cast to TabInfoType, so an unexpected code
                    ' simply becomes an unnamed enum value.
                    Return CType((Integer.Parse(MiTableinfo(3))), TabInfoType)
                End Get
            End Property

            Public Overrides ReadOnly Property Open As Boolean
                Get
                    ' Names that are empty or longer than MaxTableNameLength count as not open
                    ' without asking MapInfo.
                    If Name Is Nothing OrElse Name.Length > MaxTableNameLength Then Return False

                    Dim result As Object = Nothing

                    Try
                        ' GetTable failures are swallowed; a table counts as open only when MapGen
                        ' returns an object for the name.
                        result = MiDataGis.MiMapGen().GetTable(Name)
                    Catch ex As Exception
                    End Try

                    Return result IsNot Nothing
                End Get
            End Property

            Public Overrides ReadOnly Property [ReadOnly] As Boolean
                Get
                    ' TableInfo code 6 is read as the read-only flag; unlike Mappable, errors here
                    ' show a message.
                    Return MiTableinfo(6).ToBool()
                End Get
            End Property

            Public Overrides ReadOnly Property FilePath As String
                Get
                    ' TableInfo code 19 supplies the file path.
                    Return MiTableinfo(19)
                End Get
            End Property

            Public Overrides ReadOnly Property FileName As String
                Get
                    ' The file name is built from the alias, not read from MapInfo, so it may
                    ' differ from the real file on disk.
                    Return String.Concat(Name, ".Tab")
                End Get
            End Property

            Public Overrides ReadOnly Property Temporary As Boolean
                Get
                    ' TableInfo code 7 reports whether the table is temporary.
                    Return MiTableinfo(7, False).ToBool()
                End Get
            End Property

            Public Overrides ReadOnly Property HasChanged As Boolean
                Get
                    ' TableInfo code 9 reports unsaved edits.
                    Return MiTableinfo(9, False).ToBool()
                End Get
            End Property

            Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of IColumn)
                Get
                    ' The only key column is RowId, wrapped as a ColumnInfo.
                    Return New List(Of String) From {MiDataGis.KeyColName}.Select(Function(pk) New ColumnInfo(Me, pk, MiDataGis)).Cast(Of IColumn)().ToList()
                End Get
            End Property

            Public Overrides ReadOnly Property PrimaryKeyColumn As String
                Get
                    Dim pk As IColumn = PrimaryKeyColumns.FirstOrDefault()
                    ' Empty string when no key column is available.
                    If Not pk.IsNotNull() Then Return ""

                    Return pk.Name
                End Get
            End Property

            Public Overrides Function Column(colName As String) As IColumn
                ' A cached wrapper is reused only when the name matches; asking for another name
                ' replaces it, so a column obtained earlier stays valid but is no longer the
                ' cached one.
                If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then
                    _colInfo = New ColumnInfo(Me, colName, MiDataGis)
                End If
                Return _colInfo
            End Function

            Public Overrides Function Column(index As Integer) As IColumn
                ' Same caching by index; a wrapper built from a name resolves its index on first
                ' use, so index lookups can rebuild it.
                If _colInfo Is Nothing OrElse _colInfo.Index <> index Then
                    _colInfo = New ColumnInfo(Me, index, MiDataGis)
                End If
                Return _colInfo
            End Function

            Public Overrides Function GetDataTable() As DataTable
                ' -2 as start and end means "all rows" to the main overload.
                Return GetDataTable(-2, -2)
            End Function

            Public Overrides Function GetDataTable(colList As List(Of String)) As DataTable
                Return GetDataTable(-2, -2, colList)
            End Function

            Public Overrides Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
                Return GetDataTable(-2, -2, colList, sqlWhere)
            End Function

            Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
                ' Passing an empty column list selects all columns.
                Return GetDataTable(startRowId, endRowId, New List(Of String))
            End Function

            Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
                Return GetDataTable(startRowId, endRowId, colList, "")
            End Function

            Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable
                ' Filters are not supported in this implementation and raise
                ' NotImplementedException before any work is done.
                If sqlWhere.IsNotEmpty() Then
                    Throw New NotImplementedException("Where-Bedingung ist in Mapinfo.Data.TableInfo.GetDatatable nicht implementiert")
                End If

                Dim miCols As MiColDef() = Nothing
                Dim tmpRowCount As Integer = 0
                ' Builds the empty DataTable and fills miCols with the column positions and types
                ' it needs to read.
                Dim dt As DataTable = CreateDataTable(colList, miCols)

                ' Nothing comes back when the table is not open.
                If dt.IsNull() Then Return Nothing

                ' At most 50 columns are concatenated into one evaluated expression.
                Const BULKCOL As Integer = 50
                ' A start of -1 returns the empty schema only (CreateTempTableFromNewRecord uses
                ' this); any other start reads rows.
                If startRowId <> -1 Then
                    ' tmpGT holds the rows with RowId > 0; rows are fetched from it by position.
                    MiDataGis.CreateTempTable(Name, "tmpGT", String.Format("{0} > 0", DataGis.RowId))

                    Dim tmpResultCount As Integer = MiDataGis.Table("tmpGT").Rows.Count

                    ' -2 is turned into the full range 1..row count. That range needs a table
                    ' without deleted rows, so a count mismatch with Rows.Count throws.
                    If startRowId = -2 Then
                        startRowId = 1
                        endRowId = tmpResultCount
                        If (endRowId <> Rows.Count) Then
                            Throw New Exception("GetDataTable benötigt Selektionen ohne gelöschte Zeilen!")
                        End If
                    End If

                    ' The row count read also seeds the autoincrement of the key column below.
                    tmpRowCount = tmpResultCount

                    If tmpRowCount > 0 Then
                        Dim fetchRowFields As New List(Of String)()

                        ' RowIds start at 1, so a start or end of 0 is moved to 1.
                        If startRowId = 0 Then startRowId += 1
                        If endRowId = 0 Then endRowId += 1

                        'Mapinfo-Command-Size 255 Chars/line --> Die Spalten in einer MiDo-Abfrage können max. 20 Spalten abrufen
                        Dim rowsCount As Integer = miCols.Length
                        Dim rowValues(rowsCount) As Object
                        Dim nRet As Integer = 0
                        Dim NRc As Integer = 0
                        Dim NSt As Integer = 0
                        ' Splits the columns into groups of up to BULKCOL. With 120 columns the
                        ' groups are 0–49, 50–99 and 100–119, giving three expressions evaluated
                        ' per row.
                        Do While NSt < rowsCount
                            NRc = (nRet + 1) * BULKCOL
                            If NRc > rowsCount Then NRc = rowsCount

                            Dim sQuery As String = ""
                            For NSp As Integer = NSt To (NRc - 1)
                                ' Each column adds "tmpGT.colN & <separator> & ", so one MiEval
                                ' returns the group's values joined by a two-character separator.
                                sQuery = sQuery & String.Format("tmpGT.col{0} & ""@³"" & ", miCols(NSp).Index)
                            Next

                            ' Cuts the ten-character trailing ` & "<separator>" & ` from the last
                            ' column of the group.
                            fetchRowFields.Add(sQuery.Remove(sQuery.Length - 10))

                            NSt = NRc

                            nRet += 1
                        Loop

                        For datenID As Integer = startRowId To endRowId

                            ' Moves tmpGT's cursor to the row; the expressions evaluated next read
                            ' that row's values.
                            MiDataGis.MiDo(String.Format("fetch rec {0} from tmpGT", datenID))
                            NSt = -1
                            For Each fetchRowSets As String In fetchRowFields
                                ' Splits the evaluated text back on the separator; the -1 limit
                                ' keeps every field, including empty trailing ones.
                                Dim fetchResults() As String = Split(MiDataGis.MiEval(fetchRowSets), "@³", -1)
                                For NSp = 0 To UBound(fetchResults)
                                    ' NSt runs across all groups, so it indexes miCols and
                                    ' rowValues continuously while NSp restarts at 0 for each
                                    ' group.
                                    NSt += 1

                                    ' Decimal values returned in scientific notation (containing
                                    ' "e+" or "e-") are read again through Format$ with an empty
                                    ' format before parsing.
                                    If miCols(NSt).ColType = 2 Then ' Decimal
                                        If fetchResults(NSp).Contains("e+") OrElse fetchResults(NSp).Contains("e-") Then
                                            ' Lösung für per EPICIX erzeugte Tabellen mit 8-Zeichen Breite in
                                            ' Dezimalspalten, die automatisch in Wissenschaftliche Form konvertieren.
                                            ' Parse funktioniert bei Werten wie z.B. 12.3e+20 nicht und wirft eine Exception
                                            ' Nachträgliches ändern der Größe der Spalte über ADD COLUMN geht in MapInfo nicht.
                                            fetchResults(NSp) =
                                                MiDataGis.MiEval(String.Format("Format$(tmpGT.col{0},{1})", miCols(NSt).Index.ToString(), HandleQuotes("")))
                                        End If
                                    End If

                                    ' Each fetched string is decoded by the column's MapInfo type
                                    ' code.
                                    rowValues(NSt) = MiDataGis.ParseToObject(miCols(NSt).ColType, fetchResults(NSp))
                                Next
                            Next

                            ' The extra last slot holds the RowId column, filled with the fetched
                            ' position.
                            rowValues(rowsCount) = datenID
                            dt.Rows.Add(rowValues)
                        Next
                    End If

                    MiDataGis.Table("tmpGT").Close()
                End If

                ' The RowId column is made an autoincrement column seeded one past the last row
                ' read, so rows added by callers get the next RowId. A table read with 40 rows
                ' gives new rows 41, 42 and so on; a schema-only read starts at 1.
                With dt.Columns(MiDataGis.KeyColName)
                    .DefaultValue = Nothing
                    .AutoIncrement = True
                    .AutoIncrementSeed = tmpRowCount + 1
                    .AutoIncrementStep = 1
                    ' Callers cannot change RowIds, because GetUpdateCommand and GetDeleteCommand
                    ' use them as keys.
                    .ReadOnly = True
                End With
                ' All loaded rows become Unchanged, so SaveDataTable only sends edits made
                ' afterwards.
                dt.AcceptChanges()

                ' A read-only source marks the view as non-editable; AddTable reads AllowEdit to
                ' reopen such tables read-only.
                If [ReadOnly] Then
                    dt.DefaultView.AllowNew = False
                    dt.DefaultView.AllowEdit = False
                    dt.DefaultView.AllowDelete = False
                End If

                Return dt
            End Function

            Public Overrides Sub SaveDataTable(ByVal dt As DataTable)
                Dim arr As New ArrayList

                ' The target table is looked up by the DataTable's name, not by this wrapper's
                ' name, and must be open and writable.
                If Not MiDataGis.Table(dt.TableName).Open Then
                    Throw New Exception(String.Format("Tabelle {0} ist nicht geöffnet!", dt.TableName.Highlight()))
                End If

                If MiDataGis.Table(dt.TableName).ReadOnly Then
                    Throw New Exception(String.Format("Tabelle {0} ist schreibgeschützt!", dt.TableName.Highlight()))
                End If

                Dim dv As New DataView(dt)

                ' Only columns present both in the MapInfo table and in the DataTable are written.
                ' RowId is not among MapInfo's columns, so it never appears in a SET or INSERT
                ' column list.
                For intI As Integer = 0 To MiDataGis.Table(dt.TableName).Columns.Count - 1
                    Dim col As String = MiDataGis.Table(dt.TableName).Column(intI).Name
                    If dt.Columns(col) IsNot Nothing Then
                        arr.Add(col)
                    End If
                Next

                ' The three command batches are built before anything is sent: updates from
                ' modified rows, deletes from deleted rows, inserts from added rows.
                Dim UpDateString As String = GetUpdateCommand(dt, arr)
                Dim DeleteString As String = GetDeleteCommand(dv)
                Dim InsertString As String = GetInsertCommand(dv, arr)

                Dim done = False
                Try
                    ' Commands run in the order update, delete, insert, each without its own
                    ' commit.
                    If UpDateString <> "" Then RunUpdateCommand(UpDateString, False)
                    If DeleteString <> "" Then RunUpdateCommand(DeleteString, False)
                    If InsertString <> "" Then RunUpdateCommand(InsertString, False)
                    done = True
                Finally
                    ' Commit and AcceptChanges happen only when all three batches succeeded; any
                    ' exception rolls the table back and leaves the DataTable's row states
                    ' unchanged, so the save can be retried.
                    If done Then
                        Commit()
                        dt.AcceptChanges()
                    Else
                        Rollback()
                    End If
                End Try
            End Sub

            Private Function GetUpdateCommand(ByVal dt As DataTable, ByVal colArr As ArrayList) As String
                Dim sUpDate As String = ""
                Dim sKeyCol As String = MiDataGis.KeyColName
                ' Only modified rows are visited, with their current values.
                Dim dv As New DataView(dt, "", "", DataViewRowState.ModifiedCurrent)

                For Each drv As DataRowView In dv
                    Dim keyValue As String = drv(sKeyCol).ToString()

                    ' The same row's pre-change values (DataRowVersion.Original) are found through
                    ' a filter on the key, for example "RowId=12".
                    Dim dv2 As New DataView(dt, sKeyCol & "=" & keyValue, Nothing, DataViewRowState.OriginalRows)

                    Dim drv2 As DataRowView = dv2(0)
                    ' Both versions are formatted into ", col=value" fragments, so they can be
                    ' compared as text.
                    Dim myArr2 As ArrayList = GetValues(drv2, colArr)
                    Dim myArr As ArrayList = GetValues(drv, colArr)

                    For ID As Integer = 0 To myArr.Count - 1
                        Dim Zeile As String = ""

                        ' Each changed column produces its own UPDATE line; editing Name and Area
                        ' of RowId 12 gives two statements, each ending in "WHERE RowId=12".
                        If Not myArr2(ID).Equals(myArr(ID)) Then
                            Zeile = Zeile & CStr(myArr(ID))
                        End If

                        If Zeile <> "" Then
                            Zeile = "SET " & Zeile.TrimStart(","c)
                            sUpDate &= String.Format("UPDATE {0} {1} WHERE {3}={2}", dt.TableName, Zeile, keyValue, DataGis.RowId) & System.Environment.NewLine
                        End If
                    Next
                Next

                Return sUpDate
            End Function

            Private Function GetValues(ByVal drv As DataRowView, ByVal colArr As ArrayList) As ArrayList
                Dim arrReturn As New ArrayList

                For Each spalte As String In colArr

                    ' The RowId key column is skipped, because it identifies the row and is never
                    ' written.
                    If spalte <> MiDataGis.KeyColName Then
                        Dim Value As Object = drv.Item(spalte)

                        Select Case drv.DataView.Table.Columns.Item(spalte).DataType.FullName
                            ' Strings and Booleans are quoted; a Boolean becomes its "True" or
                            ' "False" text in quotes.
                            Case GetType(String).FullName, GetType(Boolean).FullName
                                Value = ", " & spalte & "=" & MiDataGis.HandleQuotes(Value.ToString)
                            Case GetType(DateTime).FullName
                                ' A null date is written as 0.
                                If IsDBNull(Value) Then
                                    Value = ", " & spalte & "=0"
                                Else
                                    Dim dt As DateTime = CType(Value, DateTime)

                                    ' DateTimes are written as digit strings by the MapInfo column
                                    ' type: dates as eight digits (year, month, day), date-times
                                    ' with time digits and "000" added, times as hours, minutes
                                    ' and seconds plus "000". A time of 14:05:09 becomes
                                    ' 140509000, matching the lengths ParseToObject expects.
                                    Select Case Column(spalte).DataTyp
                                        Case IColumn.ColDataType.caDtDate
                                            Value = ", " & spalte & "=" & Format(dt.Year, "0000") & Format(dt.Month, "00") & Format(dt.Day, "00")
                                        Case IColumn.ColDataType.caDtDateTime
                                            Value = ", " & spalte & "=" & Format(dt.Year, "0000") & Format(dt.Month, "00") & Format(dt.Day, "00") & Format(dt.Hour, "00") & Format(dt.Minute, "00") & Format(dt.Second, "00") & "000"
                                        Case IColumn.ColDataType.caDtTime
                                            Value = ", " & spalte & "=" & Format(dt.Hour, "00") & Format(dt.Minute, "00") & Format(dt.Second, "00") & "000"
                                    End Select
                                End If
                            Case Else
                                ' Other values use ToString with commas replaced by dots, so 3,5
                                ' from a decimal-comma culture becomes 3.5.
                                Value = ", " & spalte & "=" & Value.ToString.Replace(",", ".")
                        End Select

                        arrReturn.Add(Value)
                    End If
                Next

                Return arrReturn
            End Function

            Private Function GetDeleteCommand(ByVal dv As DataView) As String
                Dim sDelete As String = ""

                ' The view is switched to deleted rows, which still expose their pre-change
                ' values.
                dv.RowStateFilter = DataViewRowState.Deleted

                For Each drv As DataRowView In dv
                    Dim dataRow As DataRow = drv.Row
                    ' Rows added and then deleted before saving have no pre-change version and
                    ' were never stored, so they produce no DELETE.
                    If dataRow.HasVersion(DataRowVersion.Original) Then
                        ' The key of a deleted row comes from its pre-change values, so the
                        ' statement targets the RowId it had when it was loaded.
                        sDelete = sDelete & String.Format("DELETE FROM {0} WHERE {2}={1}", dv.Table.TableName, drv(MiDataGis.KeyColName), DataGis.RowId) & vbCrLf
                    End If
                Next

                ' The filter is reset so the shared view does not stay on deleted rows;
                ' GetInsertCommand sets its own filter.
                dv.RowStateFilter = DataViewRowState.None

                Return sDelete
            End Function

            Private Function GetInsertCommand(ByVal dv As DataView, ByVal colArr As ArrayList) As String
                Dim sInsert As String = ""

                ' Only rows added since the last AcceptChanges are turned into INSERTs.
                dv.RowStateFilter = DataViewRowState.Added

                For Each drv As DataRowView In dv
                    Dim ValuesStr As String = ""
                    Dim KeysStr As String = ""

                    For Each spalte As String In colArr
                        ' Every matched column is named in the column list, in the same order as
                        ' the values.
                        KeysStr = KeysStr & ", " & spalte

                        Dim Value As Object = drv.Item(spalte)

                        Select Case dv.Table.Columns.Item(spalte).DataType.FullName
                            Case GetType(String).FullName, GetType(Boolean).FullName
                                ValuesStr = ValuesStr & ", " & MiDataGis.HandleQuotes(Value.ToString)
                            Case GetType(DateTime).FullName
                                If IsDBNull(Value) Then
                                    ' A null date inserts 0, as in GetValues.
                                    ValuesStr = ValuesStr & ", " & 0
                                Else
                                    Dim dt As DateTime = CType(Value, DateTime)

                                    Select Case Column(spalte).DataTyp
                                        Case IColumn.ColDataType.caDtDate
                                            ValuesStr = ValuesStr & ", " & Format(dt.Year, "0000") & Format(dt.Month, "00") & Format(dt.Day, "00")
                                        Case IColumn.ColDataType.caDtDateTime
                                            ValuesStr = ValuesStr & ", " & Format(dt.Year, "0000") & Format(dt.Month, "00") & Format(dt.Day, "00") & Format(dt.Hour, "00") & Format(dt.Minute, "00") & Format(dt.Second, "00") & "000"
                                        Case IColumn.ColDataType.caDtTime
                                            ValuesStr = ValuesStr & ", " & Format(dt.Hour, "00") & Format(dt.Minute, "00") & Format(dt.Second, "00") & "000"
                                        Case Else
                                            Continue For
                                    End Select
                                End If
                            Case Else
                                ' Numbers are written with a dot as decimal separator, as in
                                ' GetValues.
                                ValuesStr = ValuesStr & ", " & Value.ToString.Replace(",", ".")
                        End Select
                    Next

                    KeysStr = KeysStr.TrimStart(","c)
                    ValuesStr = ValuesStr.TrimStart(","c)

                    ' Builds for example "INSERT INTO T ( Nr, Name) VALUES ( 5, "x")"; the
                    ' statements are joined by line breaks.
                    sInsert = sInsert & String.Format("INSERT INTO {0} ({1}) VALUES ({2})",
                                                       dv.Table.TableName, KeysStr, ValuesStr) & vbCrLf
                Next

                dv.RowStateFilter = DataViewRowState.None

                Return sInsert
            End Function

            Private Function CreateDataTable(ByVal colList As List(Of String), ByRef miCols As MiColDef()) As DataTable
                ' A closed table yields Nothing, which GetDataTable passes on.
                If Not Open Then Return Nothing

                Dim Spalten As Interop.MI17.DMIFields
                Dim Spalte As DataColumn
                Dim SpeziTabelle As DataTable
                Dim SpaltenAnz As Integer

                ' The field list comes from the MapGen table object, which supplies each column's
                ' name, type and width.
                Spalten = DirectCast((CType(MiDataGis.MiMapGen().GetTable(Name), Interop.MI17.DMITable).Fields), Interop.MI17.DMIFields)
                SpeziTabelle = New DataTable(Name)

                ' An empty list, or a first entry of "*", means all columns, numbered 1 to the
                ' column count.
                If colList Is Nothing OrElse colList.Count = 0 OrElse colList(0) = "*" Then
                    ' Alle Spalten aufführen
                    SpaltenAnz = Columns.Count - 1
                    ReDim miCols(SpaltenAnz)

                    For ncnt = 0 To SpaltenAnz
                        miCols(ncnt).Index = ncnt + 1
                    Next
                Else
                    ' Entsprechend ausgewählte
                    SpaltenAnz = -1
                    ReDim miCols(-1)

                    For i As Integer = 0 To colList.Count - 1
                        ' Empty entries and entries starting with a double quote are skipped, so
                        ' literal expressions in a column list are not mapped to fields.
                        If colList(i) <> "" AndAlso Not colList(i).Trim().StartsWithIC("""") Then
                            SpaltenAnz += 1
                            ReDim Preserve miCols(SpaltenAnz)
                            ' Stores the one-based position of the named column; Column().Index is
                            ' zero-based.
                            miCols(SpaltenAnz).Index = Column(colList(i)).Index + 1
                        End If
                    Next
                End If

                For SpaltenId As Integer = 0 To SpaltenAnz
                    Dim miField As Interop.MI17.DMIField

                    ' DMIFields is zero-based, hence Index - 1.
                    miField = DirectCast(Spalten.Item(miCols(SpaltenId).Index - 1), Interop.MI17.DMIField)

                    Spalte = New DataColumn() With {.ColumnName = miField.Name}

                    Spalte.Caption = Spalte.ColumnName
                    ' Columns default to not accepting DBNull; only date, time, date-time and
                    ' unknown types allow it below.
                    Spalte.AllowDBNull = False

                    miCols(SpaltenId).ColType = miField.Type

                    Select Case miCols(SpaltenId).ColType
                        Case 1 'caDtText
                            Spalte.DataType = GetType(String)
                            Spalte.DefaultValue = ""
                            ' Text columns keep the MapInfo field width as MaxLength.
                            Spalte.MaxLength = CInt(miField.Width)
                        Case 2   'caDtDecimal
                            Spalte.DataType = GetType(Decimal)
                            Spalte.DefaultValue = 0
                        Case 3   'caDtInteger
                            Spalte.DataType = GetType(Int32)
                            Spalte.DefaultValue = 0
                        Case 4   'caDtSmallInteger
                            Spalte.DataType = GetType(Short)
                            Spalte.DefaultValue = 0
                        Case 5  'caDtDate
                            'Damit DateTime Columns nicht als Decimal Columns importiert werden muss hier AllowDBNull=true gesetzt werden
                            'das DataTable in der sdf wird später als DBNULL Int  4 Byte rein geschrieben.
                            Spalte.AllowDBNull = True
                            Spalte.DefaultValue = DBNull.Value
                            Spalte.DataType = GetType(DateTime)
                            ' Date columns are tagged with an extended "DataType" property of
                            ' "Date", which tells them apart from time and date-time columns of
                            ' the same .NET type.
                            Spalte.ExtendedProperties.Add("DataType", "Date")
                        Case 6   'caDtLogical
                            Spalte.DataType = GetType(Boolean)
                            Spalte.DefaultValue = False
                        Case 8  '  caDtFloat
                            Spalte.DataType = GetType(Double)
                            Spalte.DefaultValue = 0
                        Case 37  'caDtTime
                            Spalte.AllowDBNull = True
                            Spalte.DefaultValue = DBNull.Value
                            Spalte.DataType = GetType(DateTime)
                        Case 38  'caDtDateTime
                            Spalte.AllowDBNull = True
                            Spalte.DefaultValue = DBNull.Value
                            Spalte.DataType = GetType(DateTime)
                        Case Else
                            Spalte.AllowDBNull = True
                            Spalte.DefaultValue = DBNull.Value
                            Spalte.DataType = GetType(Object)
                    End Select

                    SpeziTabelle.Columns.Add(Spalte)
                Next

                ' RowId is appended as the last, Int32 column; GetDataTable fills it from the
                ' fetch position.
                Spalte = New DataColumn() With {.ColumnName = DataGis.RowId, .DataType = Type.GetType("System.Int32")}
                Spalte.Caption = Spalte.ColumnName
                Spalte.AllowDBNull = False
                SpeziTabelle.Columns.Add(Spalte)

                Return SpeziTabelle
            End Function

            Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean

                Return MiDataGis.Execute(command, showErrMsg)

            End Function

            Public Overrides Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String

                Return MiDataGis.ExecuteScalar(command, showErrMsg)

            End Function

            Public Overrides Function OpenTable(ByVal tableParams As ITable.TableParams) As Boolean

                ' Native tab files and DBMS sources open through different commands.
                If tableParams.TableType = IGis.TableType.Native_Tab Then
                    Return OpenTabTable(tableParams)
                Else
                    Return OpenDbmsTable(tableParams)
                End If
            End Function

            Private Function OpenTabTable(ByVal tableParams As ITable.TableParams) As Boolean
                Dim sTableName As String
                Dim sInto As Boolean
                Dim returnStr As String
                ' With an empty wrapper name the alias is derived from the file path by
                ' PathToTablename$ and no "as" clause is used.
                If (Name.Trim = "") Then
                    sTableName = MiDataGis.MiEval(String.Format("PathToTablename$({0})", HandleQuotes(tableParams.Path)))
                    sInto = False
                Else
                    sTableName = Name
                    sInto = True
                End If

                Dim existTabInfo As New TableInfo(sTableName, MiDataGis)

                ' An open table with the same alias is closed when CloseIfOpen is set; otherwise
                ' an InfoException is thrown.
                If existTabInfo.Open Then
                    If tableParams.CloseIfOpen Then
                        existTabInfo.Close()
                    Else
                        Throw New CynoDor.Shared.Error.InfoException(String.Format("Eine Tabelle mit dem Namen [{0}] ist bereits geöffnet.", sTableName))
                    End If
                End If

                ' Builds for example open table "C:\x\Roads.tab" as "Roads" ReadOnly hide; without
                ' Hide it opens interactive.
                returnStr = String.Format("open table {0}{1}", HandleQuotes(tableParams.Path), If(sInto, String.Format(" as {0}", HandleQuotes(Name)), ""))
                If tableParams.ReadOnly Then
                    returnStr &= " ReadOnly"
                End If
                If tableParams.Hide Then
                    returnStr &= " hide"
                Else
                    returnStr &= " interactive"
                End If
                MiDataGis.MiDo(returnStr)

                ' Each requested option becomes a separate Set Table command after the table is
                ' open.
                If tableParams.UserEditOff Then MiDataGis.MiDo(String.Format("Set Table {0} UserEdit Off", sTableName))
                If tableParams.FastEditOn Then MiDataGis.MiDo(String.Format("Set Table {0} FastEdit On", sTableName))
                If tableParams.UndoOff Then MiDataGis.MiDo(String.Format("Set Table {0} Undo Off", sTableName))

                ' zusätzliche OpenParameter:
                If tableParams.UserMapOff Then MiDataGis.MiDo(String.Format("Set Table {0} UserMap Off", sTableName))
                If tableParams.UserBrowseOff Then MiDataGis.MiDo(String.Format("Set Table {0} UserBrowse Off", sTableName))
                If tableParams.UserCloseOff Then MiDataGis.MiDo(String.Format("Set Table {0} UserClose Off", sTableName))
                If tableParams.UserRemoveMapOff Then MiDataGis.MiDo(String.Format("Set Table {0} UserRemoveMap Off", sTableName))
                If tableParams.UserDisplayMapOff Then MiDataGis.MiDo(String.Format("Set Table {0} UserDisplayMap Off", sTableName))

                ' add Table to temp-table-list
                If tableParams.AddToTempTabListe Then MiDataGis.AddToTempTabListe(sTableName)

                'add Map
                If tableParams.AddMap Then
                    ' enthält die Relation mapping-Infos?
                    If Not New TableInfo(sTableName, MiDataGis).Mappable Then
                        MiDataGis.MiDo(String.Format("browse * from {0}", sTableName))
                    Else
                        Dim Mi As New Application
                        Dim returnString As String = Mi.GetMapperWindowId()
                        If returnString.IsNotEmpty() Then
                            returnString = String.Format("add map window {0} auto layer {1}", returnString, sTableName)
                        Else
                            returnString = String.Format("map from {0}", sTableName)
                        End If
                        MiDataGis.MiDo(returnString)
                    End If
                End If
                ' Every opened native table is registered in the TableManager as a base table.
                MiDataGis.TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {.Name = sTableName, .TableType = IGis.TableType.Native_Tab, .DataGis = DataGis})
                Return True
            End Function

            Private Function IsSpatialWare(tableParams As ITable.TableParams) As Boolean
                ' Builds a SQL Server connection from the DBMS settings.
                Dim sql As New System.Data.SqlClient.SqlConnectionStringBuilder With {
                    .ApplicationName = "CynoDor",
                    .WorkstationID = Environment.MachineName,
                    .InitialCatalog = tableParams.DbmsConnSettings.Database,
                    .DataSource = tableParams.DbmsConnSettings.Server}

                ' Explicit credentials use SQL authentication; without a user name the Windows
                ' user and integrated security are used.
                If tableParams.DbmsConnSettings.UserName.IsNotEmpty Then
                    sql.UserID = tableParams.DbmsConnSettings.UserName
                    sql.Password = tableParams.DbmsConnSettings.Password
                Else
                    sql.UserID = Environment.UserName
                    sql.IntegratedSecurity = True
                End If

                Using con As New System.Data.SqlClient.SqlConnection(sql.ConnectionString)
                    con.Open()
                    ' Returns the number of tables named like "<table>#...#<spatial column>#..."
                    ' for the table's spatial column in the map catalog. When the catalog table
                    ' does not exist, no value is returned and the method answers False.
                    Dim statement = "IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'MAPINFO_MAPCATALOG')" &
                                    "(SELECT Count(*) FROM sys.tables WHERE [name] LIKE (@tableName + N'#%#' + (SELECT [SPATIALCOLUMN] FROM [MAPINFO].[MAPINFO_MAPCATALOG] WHERE [TABLENAME] = @tableName) + N'#%'));"
                    Using cmd As New System.Data.SqlClient.SqlCommand(statement, con)
                        ' The table name is passed as a parameter; a null DbmsTable is sent as an
                        ' empty string.
                        cmd.Parameters.AddWithValue("@tableName", If(tableParams.DbmsTable, ""))
                        Dim res As Object = cmd.ExecuteScalar()
                        If res IsNot Nothing Then Return Integer.Parse(res.ToString()) > 0
                    End Using
                End Using

                Return False
            End Function

            Private Function OpenDbmsTable(ByVal tableParams As ITable.TableParams) As Boolean
                Dim sTableName As String
                Dim bInto As Boolean

                ' With an empty wrapper name the DBMS table name becomes the alias and no "as"
                ' clause is used.
                If Name.Trim = "" Then
                    sTableName = tableParams.DbmsTable
                    bInto = False
                Else
                    sTableName = Name
                    bInto = True
                End If

                ' An already open alias is closed when CloseIfOpen is set; otherwise the message
                ' distinguishes registered server tables from opened relations.
                If Open Then
                    If tableParams.CloseIfOpen Then
                        Close()
                    Else
                        If tableParams.DbmsOpenType = DbmsOpenType.Server Then
                            Throw New CynoDor.Shared.Error.InfoException($"Eine Relation mit dem Namen {Name.Highlight()} ist bereits registriert.")
                        End If
                        Throw New CynoDor.Shared.Error.InfoException($"Eine Relation mit dem Namen {Name.Highlight()} ist bereits geöffnet.")
                    End If
                End If

                ' Server open type only performs the name check and reports success without
                ' linking or registering anything.
                If tableParams.DbmsOpenType = DbmsOpenType.Server Then
                    Return True
                End If

                Dim toolkit As String = ""
                Dim fromStr As String = ""
                ' GetConnString also returns the toolkit name and the qualified table name used in
                ' the query.
                Dim connStr As String = GetConnString(tableParams, toolkit, fromStr)
                ' Abfrageteil bilden
                Dim query As String = ""
                Dim selectColumns As String = "*"
                ' A DbmsQuery starting with "select" is used as the full query; any other text is
                ' taken as the column list, so "Id, Name" becomes "Select Id, Name From <table>".
                If tableParams.DbmsQuery.IsNotEmpty Then
                    If tableParams.DbmsQuery.StartsWithIC("select") Then
                        query = tableParams.DbmsQuery
                    Else
                        selectColumns = tableParams.DbmsQuery
                    End If
                End If

                If query.IsEmpty Then
                    query = String.Format("Select {0} From {1}", selectColumns, fromStr)
                End If

                ' temp Dateinamen bilden
                Dim tabPath As String = Path.Combine(MiDataGis.TempPath, sTableName & ".tab")
                If tableParams.Path.IsNotEmpty Then
                    tabPath = tableParams.Path
                End If

                ' Je nach Servertyp eine temp-Datei mit Umhüllung durch Freitexte anlegen oder statisch übernehmen
                If tableParams.DbmsOpenType = DbmsOpenType.View Then
                    MiDataGis.MiDo(
                        $"Server Link Table {HandleQuotes(query)} Using {HandleQuotes(connStr)} Toolkit {HandleQuotes(toolkit)} Into {sTableName} File {HandleQuotes(tabPath)}")
                Else
                    ' CachedView turns the cache on; Autokey defaults to ON when not set.
                    Dim sCache As String = If(tableParams.DbmsOpenType = DbmsOpenType.CachedView, "ON", "Off")
                    Dim sAutokey As String = If(tableParams.Autokey.GetValueOrDefault(True), "ON", "Off")
                    MiDataGis.MiDo(
                        $"Register Table {HandleQuotes(sTableName)} TYPE ODBC TABLE {HandleQuotes(query)} CONNECTION {HandleQuotes(connStr)} Toolkit {HandleQuotes(toolkit)} Cache {sCache} Autokey {sAutokey} Versioned Off Workspace {HandleQuotes("")} ParentWorkspace {HandleQuotes("")} Into {HandleQuotes(tabPath)}")
                    ' The registered tab file is opened, with the alias, ReadOnly and hide options
                    ' as for native tables.
                    Dim returnStr As String = String.Format("open table {0}{1}", HandleQuotes(tabPath),
                                                            If(bInto, $" as {HandleQuotes(sTableName)}", ""))

                    If tableParams.ReadOnly Then
                        returnStr &= " ReadOnly"
                    End If
                    If tableParams.Hide Then
                        returnStr &= " hide"
                    End If
                    MiDataGis.MiDo(returnStr)
                End If

                If tableParams.AddToTempTabListe Then MiDataGis.AddToTempTabListe(sTableName)

                'add Map
                If tableParams.AddMap Then
                    ' enthält die Relation mapping-Infos?
                    If New TableInfo(sTableName, MiDataGis).Mappable Then
                        Dim Mi As New Application
                        Dim returnString As String = Mi.GetMapperWindowId()
                        If returnString.IsNotEmpty() Then
                            returnString = String.Format("add map window {0} auto layer {1}", returnString, sTableName)
                        Else
                            returnString = String.Format("map from {0}", sTableName)
                        End If

                        MiDataGis.MiDo(returnString)
                    Else
                        MiDataGis.MiDo(String.Format("browse * from {0}", sTableName))
                    End If
                End If
                ' Unless suppressed, the table is registered as a base table together with its
                ' schema, connection settings and DBMS table name.
                If tableParams.NoAddToBaseTableList = False Then
                    MiDataGis.TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {.Name = sTableName,
                                                                                               .TableType = tableParams.TableType,
                                                                                               .Schema = tableParams.DbmsSchema,
                                                                                               .DbSettings = tableParams.DbmsConnSettings,
                                                                                               .BaseName = tableParams.DbmsTable})
                End If

                Return True
            End Function

            Public Overrides Function SaveAsDbmsTable(tableParams As ITable.TableParams, ByRef message As String) As Boolean
                Try
                    Dim toolKit As String = ""
                    Dim from As String = ""
                    ' ConnectionString holen
                    Dim connStr As String = GetConnString(tableParams, toolKit, from, False)

                    ' temp Dateinamen bilden
                    Dim tabPath As String = Path.Combine(MiDataGis.TempPath, tableParams.DbmsTable & ".tab")
                    If tableParams.Path.IsNotEmpty Then
                        tabPath = tableParams.Path
                    End If

                    ' Serververbindung herstellen
                    Dim nConnId As Integer = (MiDataGis.MiEval(String.Format("Server_Connect( {0}, {1} )", HandleQuotes(toolKit), HandleQuotes(connStr)))).ConvertTo(-1)

                    ' SQL Server targets get the spatial geometry type; SQLite targets get
                    ' ConvertObjects ON.
                    Dim strType = If(tableParams.TableType = IGis.TableType.SQLServer, "Type SQLServerSpatial Geometry", "")
                    Dim strCO = If(tableParams.TableType = IGis.TableType.SQLite, "ConvertObjects ON", "")
                    Try
                        ' The table named in the parameters is committed into the DBMS table
                        ' through the open connection, with date-time conversion on; MiDo's result
                        ' becomes the return value.
                        SaveAsDbmsTable = MiDataGis.MiDo($"Commit Table {tableParams.Name} As {HandleQuotes(tabPath)} Type ODBC Connection {nConnId} Table {HandleQuotes(from)} {strType} ConvertDateTime ON Interactive {strCO}")

                    Finally
                        ' The server connection is always disconnected, even when the commit
                        ' throws.
                        MiDataGis.MiDo($"Server {nConnId} Disconnect", False)
                    End Try

                    ' add Table to registered Table-List
                    If tableParams.NoAddToBaseTableList = False Then
                        MiDataGis.TableManager.AddBaseTable(New CynoDor.Gis.TableManager.TableInfo With {.Name = tableParams.DbmsTable,
                                                                                               .TableType = tableParams.TableType,
                                                                                               .Schema = tableParams.DbmsSchema,
                                                                                               .DbSettings = tableParams.DbmsConnSettings,
                                                                                               .BaseName = tableParams.DbmsTable})
                    End If

                Catch ex As Exception
                    ' Any failure is wrapped in an exception naming the table, with the inner
                    ' message added.
                    Throw New Exception($"SaveAsDbmsTable: Tabelle {tableParams.Name.Highlight()} konnte nicht in der Datenbank gespeichert werden! " &
                                        $" {Environment.NewLine}{ex.Message.Highlight}", ex)
                End Try
            End Function

            Private Function GetConnString(ByRef tableParams As ITable.TableParams, ByRef toolkit As String, ByRef fromStr As String, Optional withApp As Boolean = True) As String
                Dim str As String = ""

                ' get (default-) connection-settings from applications metadata, if CynoDor has already allocated settings for this database-id and the dbms-id and connectionparams are equal
                If tableParams.DbmsConnSettings.IsNull() Then
                    tableParams.DbmsConnSettings = MiDataGis.TableManager.GetDbSettings(tableParams.DbmsId)
                End If

                ' Connection-String
                Select Case tableParams.TableType
                    Case IGis.TableType.SQLServer
                        ' FDOSQLS
                        ' workaround with odbc, because the limitation of SQLServer2000-Database by fdo-provider in MapInfo 9.5
                        Dim dsn = New CynoDor.Data.Odbc(tableParams.DbmsConnSettings).CreateDsnEntries
                        If dsn.IsNotEmpty Then
                            Globals.Info.Protocol.Write(New Exception(dsn))
                        End If
                        ' Explicit credentials go in as UID/PWD; otherwise the Windows user and a
                        ' trusted connection are used.
                        Dim sp = If(tableParams.DbmsConnSettings.UserName.IsNotEmpty,
                                    $"UID={tableParams.DbmsConnSettings.UserName};PWD={tableParams.DbmsConnSettings.Password}",
                                    $"UID={Environment.UserName};Trusted_Connection=Yes")

                        str = $"DSN={tableParams.DbmsConnSettings.GetParameter("dsn")};" &
                              $"Description=SQLServer;{sp};{If(withApp, "APP=CynoDor;", "")}" &
                              $"WSID={Environment.MachineName};DATABASE={tableParams.DbmsConnSettings.Database};{If(IsSpatialWare(tableParams), "", "MARS_Connection=yes;")}"
                        toolkit = "ODBC"
                        ' SQL Server tables are named database.schema.table, each part quoted.
                        fromStr = $"{tableParams.DbmsConnSettings.Database.Quote("""", """")}.{tableParams.DbmsSchema.Quote("""", """")}.{tableParams.DbmsTable.Quote("""", """")}"
                    Case IGis.TableType.Oracle
                        Dim logIn = If(tableParams.DbmsConnSettings.UserName.IsNotEmpty, $"UID={tableParams.DbmsConnSettings.UserName};PWD={tableParams.DbmsConnSettings.Password}",
                                       $"UID=/;")
                        str = $"SRVR={tableParams.DbmsConnSettings.Server};{logIn}"
                        toolkit = "ORAINET"
                        ' Oracle schema and table are upper-cased and quoted.
                        fromStr = $"{tableParams.DbmsSchema.ToUpper.Quote("""", """")}.{tableParams.DbmsTable.ToUpper.Quote("""", """")}"
                    Case IGis.TableType.PostgreSql
                        ' DSN=GisRDK;SRVR=<server>;PORT=;UID=<user>;PWD=<passwort>;Debug=0;Commlog=0;ConnSettings=;TRACE=OFF;;
                        Dim con As CynoDor.Data.PostgreSQL.PgSettings = DirectCast(tableParams.DbmsConnSettings, CynoDor.Data.PostgreSQL.PgSettings)

                        str = $"Driver={{PostgreSQL ANSI}};" &
                              $"Server={con.Server};Port={con.Port};Database={con.Database};Uid={con.UserName};Pwd={con.Password}"
                        str &= ";SSLmode=disable;ReadOnly=0;Protocol=7.4;FakeOidIndex=0;ShowOidColumn=0;RowVersioning=0;ShowSystemTables=0;ConnSettings=;Fetch=100;UnknownSizes=0;" &
                              "MaxVarcharSize=255;MaxLongVarcharSize=8190;Debug=0;CommLog=0;UseDeclareFetch=0;TextAsLongVarchar=1;UnknownsAsLongVarchar=0;BoolsAsChar=1;Parse=0;ExtraSysTablePrefixes=dd_;LFConversion=1;UpdatableCursors=1;TrueIsMinus1=0;BI=0;ByteaAsLongVarBinary=0;UseServerSidePrepare=0;LowerCaseIdentifier=0;GssAuthUseGSS=0;XaOpt=1;"

                        toolkit = "ODBC"
                        fromStr = $"{tableParams.DbmsSchema.Quote("""", """")}.{tableParams.DbmsTable.Quote("""", """")}"
                    Case IGis.TableType.SQLite
                        str = $"File={tableParams.DbmsConnSettings.Database};" &
                              "PROVIDER=OSGeo.SQLite;UseFdoMetadata=TRUE;UseMapCatalog=FALSE;CanCreateDatastore=TRUE"
                        toolkit = "FDO"
                        ' SQLite uses the FDO provider on the database file, with the table name
                        ' unquoted.
                        fromStr = $"{tableParams.DbmsTable}"
                End Select

                ' Table types without a case here get an empty connection string and an empty
                ' toolkit.
                Return str
            End Function

            Public Overrides Function TableExists(ByVal params As ITable.TableParams) As Boolean
                ' Only the file at the given path is checked, not whether a table is open.
                Return File.Exists(params.Path)
            End Function

            Public Overrides Sub Close()
                ' Closing is skipped when the table is not open, so it can be called freely during
                ' cleanup.
                If Open Then
                    MiDataGis.MiDo(String.Format("Close Table {0} Interactive", Name))
                End If
            End Sub

            Public Overrides Sub Drop()
                ' A failed drop falls back to closing the table.
                If Open AndAlso Not MiDataGis.MiDo(String.Format("Drop Table {0}", Name), False) Then
                    Close()
                End If
            End Sub

            Public Overrides Sub Commit()
                ' Interactive commit lets MapInfo prompt when needed.
                MiDataGis.MiDo(String.Format("COMMIT Table {0} Interactive", Name))
            End Sub

            Public Overrides Sub Commit(ByVal path As String)
                ' Saves a copy under a new path.
                MiDataGis.MiDo(String.Format(" COMMIT Table {0} as {1}", Name, MiDataGis.HandleQuotes(path)))
            End Sub

            Public Overrides Sub Commit(ByVal path As String, ByVal type As String)
                ' type is inserted verbatim, so callers can add options after the type, as
                ' CreateTmpPrepareTable does with charset and Interactive.
                MiDataGis.MiDo(String.Format(" COMMIT Table {0} as {1} TYPE {2}",
                                           Name, MiDataGis.HandleQuotes(path), type))
            End Sub

            Public Overrides Sub Commit(interactive As Boolean, commitAutomatic As ITable.CommitAutomatic, convertObjects As ITable.ConvertObjects)
                ' The enum values are written by name after Automatic and ConvertObjects.
                MiDataGis.MiDo($"COMMIT Table {Name} {If(interactive, "Interactive", "")} Automatic {commitAutomatic.ToString} ConvertObjects {convertObjects.ToString}")
            End Sub

            Public Overrides Sub Rollback()
                MiDataGis.MiDo(String.Format("ROLLBACK Table {0}", Name))
            End Sub

            Public Overrides Sub Refresh()
                ' Refresh applies only to open server tables and runs silently.
                If Open Then MiDataGis.MiDo(String.Format("Server Refresh {0}", Name), False)
            End Sub

            Public Overrides Sub Export2Mdb(fileName As String, tblName As String)
                ' A random suffix gives each export its own work table and files.
                Dim tmpExptabName As String = String.Concat("tmpMDBExport_", Path.GetFileNameWithoutExtension(Path.GetRandomFileName))
                Dim tmpMDBExporttabPath As String = Path.Combine(MiDataGis.TempPath, tmpExptabName & "MDB.tab")
                Dim tmpMDBExportaidPath As String = Path.Combine(MiDataGis.TempPath, tmpExptabName & "MDB.aid")
                Dim tmpMDBExportdbfPath As String = Path.Combine(MiDataGis.TempPath, tmpExptabName & ".dbf")
                Dim tmpTmpExptabPath As String = Path.Combine(MiDataGis.TempPath, tmpExptabName & ".tab")

                Dim selectTable As String = Name

                Try
                    MiDataGis.Table(tmpExptabName).Close()

                    Dim useDbf As Boolean = False
                    ' Tables with more than 500 rows and at least one indexed column go through a
                    ' DBF export; others are written directly.
                    If Rows.Count > 500 Then
                        For i = 0 To Columns.Count - 1
                            If Column(i).IsIndexed Then
                                useDbf = True
                                Exit For
                            End If
                        Next
                    End If

                    If useDbf Then

                        DeleteFile(tmpMDBExportdbfPath)
                        DeleteFile(tmpTmpExptabPath)

                        'Export nach DBF: Standard-FeldName sind hier in Großbuchstaben
                        MiDataGis.MiDo(String.Format("Export {0} Into {1} Type ""DBF"" CharSet ""WindowsLatin1""",
                                                     Name, MiDataGis.HandleQuotes(tmpMDBExportdbfPath)))
                        MiDataGis.MiDo(String.Format("Register Table {0} TYPE ""DBF"" Charset ""WindowsLatin1"" Into {1}", _
                                                     MiDataGis.HandleQuotes(tmpMDBExportdbfPath), MiDataGis.HandleQuotes(tmpTmpExptabPath)))

                        'die temp. Tabelle muss auf true gesetzt bleiben, weil im RegisteredTable besteht die öffentliche Struktur
                        MiDataGis.MiDo(String.Format("Open Table {0}", MiDataGis.HandleQuotes(tmpTmpExptabPath)))

                        'den Columns ihre richtige Felder in der Table zuweisen.
                        For i As Integer = 0 To Columns.Count - 1
                            Dim curColName As String = Column(i).Name
                            Dim tmpColName As String = MiDataGis.Table(tmpExptabName).Column(i).Name
                            ' Each differing column name of the registered copy is renamed to the
                            ' source name at the same position.
                            If curColName <> tmpColName Then
                                Dim alterQuery As String = String.Format("Alter Table ""{0}"" ( rename {1} {2} )", _
                                                         tmpExptabName, tmpColName, curColName)
                                MiDataGis.MiDo(alterQuery)
                            End If
                        Next

                        selectTable = tmpExptabName


                        'TmpTable überschreiben
                        'Die Spalten MapInfoId muss entfernt werden, sonst gibt es eine Fehlermeldung beim Speichern 
                        '(MapInfo: 1959)
                        '(Kundenwunsch CSM-803)
                    Else
                        ' Without the DBF path the MapInfoId column is left out through a temp
                        ' copy; if the column is absent the table is committed as it is.
                        Dim cols As List(Of String) = Columns.GetList()
                        If ColMapinfoId.IsIn(cols.ToArray()) Then
                            cols.RemoveAll(Function(i) i.IsEqual(ColMapinfoId, True))
                            MiDataGis.CreateTempTable(Name, tmpExptabName, cols)
                            selectTable = tmpExptabName
                        End If
                    End If

                    'Access lässt keine Worte als Tabellenname zu die länger sind als 56 Byte
                    Dim sQuery = String.Format("Commit Table {0} As {1} Type Access Database {2} Version 4.0 Table {3}",
                                              selectTable,
                                              MiDataGis.HandleQuotes(tmpMDBExporttabPath),
                                              MiDataGis.HandleQuotes(fileName),
                                              MiDataGis.HandleQuotes(tblName))
                    ' Commits the chosen table into the Access file as the named table.
                    MiDataGis.MiDo(sQuery)
                Finally
                    ' The work table is closed and its files deleted on every exit.
                    MiDataGis.Table(tmpExptabName).Close()

                    'Einmal aufräumen (Aufruf OK 4412/CSM-305)
                    Dim nCounter As Integer = 0
                    Dim done As Boolean = False
                    ' Deletion is retried up to ten times without waiting; DeleteFile skips files
                    ' already gone, so a repeat only touches what is left.
                    Do
                        Try
                            DeleteFile(tmpTmpExptabPath)
                            DeleteFile(tmpMDBExportdbfPath)
                            DeleteFile(tmpMDBExporttabPath)
                            DeleteFile(tmpMDBExportaidPath)
                            done = True
                        Catch ex As Exception
                            nCounter += 1
                            If (nCounter > 9) Then
                                done = True
                            End If
                        End Try
                    Loop While (Not done)

                End Try
            End Sub

            Public Overrides Sub ExportCsv(filName As String)
                ' Exports with a header row in ISO8859_1, which GetDataTableFromCsvFile reads back
                ' with the matching encoding.
                MiDataGis.MiDo($"Export {Name} Into ""{filName}"" Type ""CSV"" Charset ""ISO8859_1"" Titles Overwrite")
            End Sub

            Public Overrides Function ToXml(columnNames As List(Of String)) As XElement
                Dim tmpFile = IO.Path.GetTempFileName
                Dim lines As String()

                Try
                    ' Without a column list the whole table is exported; otherwise a temp copy
                    ' holds only the listed columns.
                    If columnNames.IsNull OrElse columnNames.Count = 0 Then
                        ExportCsv(tmpFile)
                    Else
                        MiDataGis.CreateTempTable(Name, "tmpXmlExport", columnNames)
                        MiDataGis.Table("tmpXmlExport").ExportCsv(tmpFile)
                        MiDataGis.Table("tmpXmlExport").Close()
                    End If

                    lines = IO.File.ReadAllLines(tmpFile)
                Finally
                    DeleteFile(tmpFile)
                End Try
                ' Header names are taken from the first line with surrounding quotes removed, for
                ' example "Id","Name" gives Id and Name.
                Dim headers = lines(0).Split(","c).Select(Function(x) x.Trim(""""c)).ToArray

                Dim dataLines = lines.Where(Function(line, index) index > 0)
                ' Each data line becomes an element named after the table, with one child per
                ' header; cells are split on every comma and keep their exported text.
                Return New XElement("DocumentElement",
                                    dataLines.Select(Function(line) New XElement(Me.Name,
                                                                                 line.Split(","c).Select(Function(cell, index) New XElement(headers(index), cell)))))
            End Function

            Public Overrides Function ToDataTable(columnNames As List(Of String)) As DataTable
                Dim tmpFile = IO.Path.GetTempFileName

                Try
                    If columnNames.IsNull OrElse columnNames.Count = 0 Then
                        ExportCsv(tmpFile)
                    Else
                        MiDataGis.CreateTempTable(Name, "tmpCsvExport", columnNames)
                        MiDataGis.Table("tmpCsvExport").ExportCsv(tmpFile)
                        MiDataGis.Table("tmpCsvExport").Close()
                    End If

                    ' The CSV is parsed into a DataTable before the finally block deletes the temp
                    ' file.
                    Return GetDataTableFromCsvFile(tmpFile)
                Finally
                    DeleteFile(tmpFile)
                End Try
            End Function

            ''' <summary>
            ''' Every column is a string column. Empty fields become DBNull. A read error is passed
            ''' on to the caller.
            ''' </summary>
            Private Shared Function GetDataTableFromCsvFile(csvFilePath As String) As DataTable
                Dim csvData As New DataTable()
                Try
                    Using parser As New TextFieldParser(csvFilePath, Encoding.GetEncoding("iso-8859-1"))
                        ' Fields are comma-separated, may be enclosed in quotes, and the first
                        ' line supplies the column names.
                        parser.SetDelimiters(",")
                        parser.HasFieldsEnclosedInQuotes = True

                        ' Add columns
                        Dim fields As String() = parser.ReadFields()
                        For Each field As String In fields
                            Dim col As New DataColumn(field)
                            ' Allow null values.
                            col.AllowDBNull = True
                            csvData.Columns.Add(col)
                        Next

                        ' Add rows
                        While Not parser.EndOfData
                            fields = parser.ReadFields()
                            'reconcile all values in the array
                            For i = 0 To fields.Length - 1
                                If fields(i) = "" Then
                                    'if field is an empty string, replace with null.
                                    fields(i) = Nothing
                                End If
                            Next
                            csvData.Rows.Add(fields)
                        End While
                    End Using
                Catch
                    Throw
                End Try

                Return csvData
            End Function

            Private Sub DeleteFile(ByVal filePath As String)

                If File.Exists(filePath) Then
                    File.Delete(filePath)
                End If

            End Sub

            Public Overrides Function GetRawValue(ByVal colName As String, ByVal index As Integer) As Object
                Dim wert As String = Nothing
                ' Moves the cursor to the given row of this table before reading it through
                ' MapGen.
                MiDataGis.MiDo(String.Format("Fetch rec {0} from {1}", index, Name))
                Dim miRows As Interop.MI17.DMIRows = DirectCast((CType(MiDataGis.MiMapGen().GetTable(Name), Interop.MI17.DMITable).Rows), Interop.MI17.DMIRows)
                If miRows.Count > 0 Then
                    ' The row is taken from the MapGen row collection by the same index.
                    Dim row As Interop.MI17.DMIRow = DirectCast((miRows.Item(index)), Interop.MI17.DMIRow)
                    ' Prüfung, ob Relationsspalte
                    If colName = MiDataGis.KeyColName Then
                        ' The key column returns index + 1 as text, matching the 1-based RowIds.
                        wert = (index + 1).ToString
                        Return wert
                    Else
                        wert = row.Value(colName)
                        ' leider immer noch spezielle Rückgabe für DateTime von GetValue, GetRawValue, Execute...
                        If Column(colName).DataTyp = IColumn.ColDataType.caDtDate Then
                            If wert.Length = 8 Then
                                Dim dt As New DateTime(
                                        CInt(wert.Substring(0, 4)),
                                        CInt(wert.Substring(4, 2)),
                                        CInt(wert.Substring(6, 2)))

                                Return dt.ToShortDateString
                            Else
                                Return ""
                            End If
                        End If
                    End If
                End If
                Return wert
            End Function

            ''' <summary>
            ''' Registriert die aktuelle Tabelle als Sheet in der angegebenen Datei
            ''' </summary>
            Public Overrides Sub SaveAsAccess(mdbFile As String, tabFile As String)
                ' Links the Access table to a new tab file through Register Table.
                MiDataGis.MiDo($"Register Table {MiDataGis.HandleQuotes(mdbFile)} Type ACCESS Table {MiDataGis.HandleQuotes(Name)} Into {MiDataGis.HandleQuotes(tabFile)}")
            End Sub

            Public Overrides Function RunUpdateCommand(ByVal cmd As String, ByVal commit As Boolean) As Boolean
                Dim counter As Integer = 0
                Dim [loop] As Boolean = True
                ' Up to seven attempts; the seventh sets the loop flag off, so a lock error then
                ' throws instead of retrying.
                Do While [loop]
                    counter += 1
                    If counter > 6 Then
                        [loop] = False
                    End If

                    Try
                        MiDataGis.MiDo(cmd)

                        ' Commits only when asked, right after the command.
                        If commit Then MiDataGis.MiDo(String.Format("COMMIT TABLE {0}", Name))
                        [loop] = False
                    Catch ex As Exception
                        ' Fehlerbehandlung
                        Dim myErrorCode As Integer = MiDataGis.MiLastErrorCode() - 1000

                        ' Each failure rolls the table back first, so a retry starts clean.
                        MiDataGis.MiDo(String.Format("Rollback table {0}", Name), False)

                        Select Case myErrorCode
                            ' Lock and in-use errors wait 10 ms and retry until attempts run out,
                            ' then throw a WarningException with the table name.
                            Case 825, 448, 1342
                                ' MapXtreme 4.6 Fehlernummern:
                                ' 448: Datei ist schreibgeschützt/gesperrt
                                '  2444: Tabelle gesperrt durch... (gehört zu 1342)
                                ' 1342: "Attempt to write to non-insertable table" oder write-locked table
                                ' 825: n or more files in use
                                If Not [loop] Then
                                    Throw New CynoDor.Shared.Error.WarningException(String.Format(Resources.Resources.WRN_0020, Name))
                                Else
                                    Threading.Thread.Sleep(10)
                                End If

                            Case 650
                                ' Error 650 throws at once with the command text, as does any
                                ' other error.
                                Throw New InvalidOperationException("Es wurde kein graphisches Objekt gefunden. --> " & cmd, ex)
                            Case Else
                                Throw New InvalidOperationException("Ungülte SQL Anweisung: " & cmd, ex)
                        End Select
                    End Try
                Loop
                ' Only reached after a successful attempt.
                Return True
            End Function

            Public Overrides Function SetTable(setting As IGisData.TableSet, setOn As Boolean) As Boolean
                ' Builds Set Table for FastEdit or UserEdit with ON or OFF.
                Dim sQuery As String = String.Format("Set Table {0} ", Name)
                Dim sSetting As String
                If setOn Then
                    sSetting = "ON"
                Else
                    sSetting = "OFF"
                End If

                Select Case setting
                    Case IGisData.TableSet.FastEdit
                        sQuery &= "FastEdit " & sSetting
                    Case IGisData.TableSet.UserEdit
                        sQuery &= "USEREDIT " & sSetting

                    Case Else
                End Select

                MiDataGis.MiDo(sQuery)

                Return True
            End Function

            Public Overrides Sub DeleteAllRows()
                ' TableInfo code 8 is the row count; the DELETE runs only when it is positive,
                ' without commit.
                If MiTableinfo(8).ConvertTo(0) > 0 Then
                    RunUpdateCommand(String.Format("DELETE FROM {0}", Name), False)
                End If
            End Sub

            Private Function MiTableinfo(ByVal infoParameter As Integer) As String

                ' Default overload shows error messages.
                Return MiDataGis.MiEval(String.Format("TableInfo({0}, {1})", Name, infoParameter), True)

            End Function

            Private Function MiTableinfo(ByVal infoParameter As Integer, ByVal showErrMsg As Boolean) As String

                Return MiDataGis.MiEval(String.Format("TableInfo({0}, {1})", Name, infoParameter), showErrMsg)

            End Function

            Public Overrides Sub UpdateTableObjectWithFirstSelTabObject(ByVal selectionTableName As String)

                MiDataGis.MiDo(String.Format("Undim {0}", "TmpDevOBJ"), False)
                MiDataGis.MiDo(String.Format("Dim {0} as Object", "TmpDevOBJ"), False)
                ' Fetches the first selection row and copies its object into TmpDevOBJ in the same
                ' batch.
                MiDataGis.MiDo(String.Format("Fetch first from {0} {1} = {2}.obj", selectionTableName, "TmpDevOBJ", selectionTableName))
                ' The update has no WHERE, so every row of this table gets that object.
                MiDataGis.MiDo(String.Format("update {0} set obj= {1}", Name, "TmpDevOBJ"))
                MiDataGis.MiDo(String.Format("Undim {0}", "TmpDevOBJ"), False)

            End Sub

            Public Function GetCentroid() As Geometry.Point

                ' TableInfo codes 20/22 and 21/23 are the minimum and maximum bounds; the centre
                ' is their mean, so bounds 10 and 30 give X 20.
                Dim x As String = MiDataGis.MiEval(String.Format("((TableInfo({0}, {1}) + TableInfo({2}, {3})) / 2)", Name, 20, Name, 22))
                Dim y As String = MiDataGis.MiEval(String.Format("((TableInfo({0}, {1}) + TableInfo({2}, {3})) / 2)", Name, 21, Name, 23))

                Dim xv As Double = Convert.ToDouble(x, MiDataGis.MiNumberFormat)
                Dim yv As Double = Convert.ToDouble(y, MiDataGis.MiNumberFormat)

                Return New Geometry.Point With {.X = xv, .Y = yv}

            End Function

            Public Function GetSize() As Geometry.Size

                ' Size is maximum minus minimum; bounds 10 and 30 give 20.
                Dim x As String = MiDataGis.MiEval(String.Format("(TableInfo({0}, {1}) - TableInfo({2}, {3}))", Name, 22, Name, 20))
                Dim y As String = MiDataGis.MiEval(String.Format("(TableInfo({0}, {1}) - TableInfo({2}, {3}))", Name, 23, Name, 21))

                Dim xv As Double = Convert.ToDouble(x, MiDataGis.MiNumberFormat)
                Dim yv As Double = Convert.ToDouble(y, MiDataGis.MiNumberFormat)

                Return New Geometry.Size With {.X = xv, .Y = yv}

            End Function

            Public Overrides Function HandleQuotes(val As String) As String
                Return MiDataGis.HandleQuotes(val)
            End Function

            Public Overrides Function ReplaceQuotes(sql As String) As String
                ' Returned unchanged.
                Return sql
            End Function

            Public Overrides Function GetExpression(expression As DbExpression, ParamArray arguments As String()) As String
                Return MiDataGis.GetExpression(expression, arguments)
            End Function

            Protected Class ColumnInfo
                Inherits BaseDataGis.BaseTableInfo.BaseColumnInfo
                ''' <summary>
                ''' The index is zero-based, with -1 meaning "not yet known"; the name is resolved
                ''' lazily when only the index is given.
                ''' </summary>
                Private _index As Integer
                Private _name As String

                Public Sub New(ByVal table As TableInfo, ByVal dataGis As Data)
                    MyBase.New(table, dataGis)
                End Sub

                Public Sub New(ByVal table As TableInfo, ByVal name As String, ByVal dataGis As Data)
                    MyBase.New(table, dataGis)
                    _name = name
                    ' The index is looked up on first use.
                    _index = -1
                End Sub

                Public Sub New(ByVal table As TableInfo, ByVal index As Integer, ByVal dataGis As Data)
                    MyBase.New(table, dataGis)
                    _index = index
                End Sub

                Private ReadOnly Property MiDataGis As Data
                    Get
                        Return CType(Me.BaseDataGis, Data)
                    End Get
                End Property

                Private ReadOnly Property MiTableInfo As Data.TableInfo
                    Get
                        Return DirectCast(Me.BaseTableInfo, Data.TableInfo)
                    End Get
                End Property

                Public Overrides ReadOnly Property Exists As Boolean
                    Get
                        ' The key column always exists; for other columns an empty ColumnInfo name
                        ' means missing, and the cached name and index are cleared.
                        If Name <> MiDataGis.KeyColName Then
                            If MiDataGis.MiEval(String.Format("ColumnInfo({0},{1},{2})", _
                                                        Table.Name, Name, 1), False).IsEmpty Then
                                _name = Nothing
                                _index = -1
                                Return False
                            Else
                                Return True
                            End If
                        End If

                        Return True
                    End Get
                End Property

                Public Overrides ReadOnly Property Caption As String
                    Get
                        Throw New NotImplementedException("Caption")
                    End Get
                End Property

                Public Overrides ReadOnly Property Name As String
                    Get
                        If _name Is Nothing Then
                            ' Built from an index, the name is read from the column at position
                            ' index + 1.
                            _name = MiDataGis.MiEval(String.Format("ColumnInfo({0},COL{1},{2})", _
                                                               Table.Name, Index + 1, 1), False)
                        End If
                        Return _name
                    End Get
                End Property

                Public Overrides ReadOnly Property Index As Integer
                    Get
                        If _index = -1 Then
                            ' A wrapper without name or index reports -1.
                            If _name Is Nothing Then
                                Return -1
                            End If

                            If Name <> MiDataGis.KeyColName Then
                                Try
                                    ' ColumnInfo code 2 is the one-based position, converted to
                                    ' zero-based; failures are wrapped with the column name.
                                    _index = Integer.Parse(MiDataGis.MiEval(String.Format("ColumnInfo({0},{1},{2})", _
                                                                Table.Name, Name, 2), False)) - 1
                                Catch ex As Exception
                                    Throw New Exception("Fehler beim Ermitteln der Spalte " & Name, ex)
                                End Try
                            Else
                                ' The key column reports index 0.
                                _index = 0
                            End If
                        End If

                        Return _index
                    End Get
                End Property

                Public Overrides ReadOnly Property DataTyp As IColumn.ColDataType
                    Get
                        If Name <> MiDataGis.KeyColName Then
                            ' ColumnInfo code 3 is mapped to ColDataType; the key column and
                            ' unknown codes report integer.
                            Select Case CInt(MiDataGis.MiEval(String.Format("ColumnInfo({0},{1},{2})", _
                                                                        Table.Name, Name, 3), True))
                                Case 1
                                    Return IColumn.ColDataType.caDtText ' CharType ("String")
                                Case 2
                                    Return IColumn.ColDataType.caDtDecimal ' DeciamlType ("Decimal")
                                Case 3
                                    Return IColumn.ColDataType.caDtInteger ' IntegerType ("Integer")
                                Case 4
                                    Return IColumn.ColDataType.caDtSmallInteger  ' SmallIntegerType  ("SmallInteger")
                                Case 5
                                    Return IColumn.ColDataType.caDtDate ' DateType ("Date")
                                Case 6
                                    Return IColumn.ColDataType.caDtLogical ' BoolType   ("Bool")
                                Case 7
                                    Return IColumn.ColDataType.caDtGraphic ' GraphicType ("GraphicType")
                                Case 8
                                    Return IColumn.ColDataType.caDtFloat ' FloatType ("Float")
                                Case 37
                                    Return IColumn.ColDataType.caDtTime ' TimeType ("Time")
                                Case 38
                                    Return IColumn.ColDataType.caDtDateTime ' DateTimeType("DateTime")
                            End Select
                        End If
                        Return IColumn.ColDataType.caDtInteger
                    End Get
                End Property

                Public Overrides ReadOnly Property Width As Integer
                    Get
                        If Name <> MiDataGis.KeyColName Then
                            ' Width (code 4) and decimal places (code 5) are 0 for the key column.
                            Return CInt(MiDataGis.MiEval(String.Format("ColumnInfo({0},{1},{2})", _
                                                                   Table.Name, Name, 4), True))
                        End If

                        Return 0
                    End Get
                End Property

                Public Overrides ReadOnly Property DecPlaces As Integer
                    Get
                        If Name <> MiDataGis.KeyColName Then
                            Return CInt(MiDataGis.MiEval(String.Format("ColumnInfo({0},{1},{2})", _
                                                                   Table.Name, Name, 5), True))
                        End If

                        Return 0
                    End Get
                End Property

                Public Overrides ReadOnly Property IsIndexed As Boolean
                    Get
                        If Name <> MiDataGis.KeyColName Then
                            ' ColumnInfo code 6 tells whether the column is indexed.
                            Return MiDataGis.MiEval(String.Format("ColumnInfo({0},{1},{2})", _
                                                                   Table.Name, Name, 6), True).ToBool()
                        End If

                        Return False
                    End Get
                End Property

                Public Overrides Function ExecuteScalarAggregateString(funct As IColumn.AggregateFunction) As String
                    ' Any open tmpScalar table is closed first; then the aggregate name is used as
                    ' the function, for example Sum(Area).
                    MiDataGis.Table("tmpScalar").Close()
                    Return MiDataGis.ExecuteScalar(String.Format("Select {0}({1}) from {2}", funct.ToString, Name, Table.Name))
                End Function

                Public Overrides Function ExecuteScalarAggregateLong(funktion As IColumn.AggregateFunction) As Long
                    Return Long.Parse(ExecuteScalarAggregateString(funktion))
                End Function

                Public Overrides Function ExecuteScalarAggregateInteger(funktion As IColumn.AggregateFunction) As Integer
                    Return Integer.Parse(ExecuteScalarAggregateString(funktion))
                End Function

                Public Overrides Function ExecuteScalarAggregateDouble(funktion As IColumn.AggregateFunction) As Double
                    ' Parsed with the English culture, as MapInfo returns a dot separator.
                    Return Double.Parse(ExecuteScalarAggregateString(funktion), CultureInfoEn)
                End Function

                Private Sub CreateTmpPrepareTable(sourceTableName As String)
                    ' Spezielle Tabelle für Spaltendaten löschen (FnkID 4398)
                    Dim tmpTable As ITable = MiDataGis.Table(TmpPrepareTableName)
                    ' The previous prepare table is dropped, then the source is committed as a
                    ' native copy and opened under TmpPrepareTableName.
                    tmpTable.Drop()

                    ' Kopie der sourceTable als tmpTable erstellen
                    Dim pathPrepareTable As String = Path.Combine(MiDataGis.TempPath, String.Format("{0}.tab", TmpPrepareTableName))
                    MiDataGis.Table(sourceTableName).Commit(pathPrepareTable, "NATIVE Charset ""WindowsLatin1"" Interactive")
                    tmpTable.OpenTable(pathPrepareTable, False, True)
                End Sub

                Public Overrides Function PrepareFunctionValue(fkt As String) As String
                    ' Spaltenwerte einfügen
                    CreateTmpPrepareTable(Table.Name)
                    ' The function is applied in the copy, so the source table is not changed.
                    MiTableInfo.RunUpdateCommand(String.Format("UPDATE {0} SET {1} = {2}", TmpPrepareTableName, Name, fkt), False)

                    Return TmpPrepareTableName
                End Function

                Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo()) As String
                    Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
                End Function

                Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), [dynamic] As Boolean) As String
                    CreateTmpPrepareTable(Table.Name)
                    ' Linked updates run against the prepare copy instead of this table.
                    DoUpdateWithFunction(fkt, fromTableName, TmpPrepareTableName, linkInfos, [dynamic])

                    Return TmpPrepareTableName
                End Function

                Public Overrides Sub UpdateWithFunction(fkt As String)
                    ' Updates every row of the column with the expression.
                    MiTableInfo.RunUpdateCommand(String.Format("UPDATE {0} SET {1} = {2}", Table.Name, Name, fkt), False)
                End Sub

                Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo())
                    UpdateWithFunction(fkt, fromTableName, linkInfos, False)
                End Sub

                Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), [dynamic] As Boolean)
                    DoUpdateWithFunction(fkt, fromTableName, linkInfos, [dynamic])
                End Sub

                Private Sub DoUpdateWithFunction(fkt As String, fromTableName As String, linkInfos As ILink.LinkInfo(), [dynamic] As Boolean)
                    DoUpdateWithFunction(fkt, fromTableName, Table.Name, linkInfos, [dynamic])
                End Sub

                Private Sub DoUpdateWithFunction(fkt As String, fromTableName As String, sourceTableName As String, linkInfos As ILink.LinkInfo(), [dynamic] As Boolean)
                    Dim updateString As String
                    Dim isReflex As Boolean = False

                    ' wenn Ergebnis-Selektion noch grafisch ist, Fall abfangen:
                    If Table.Rows.Count <> MiDataGis.MiEval("TableInfo(" & Table.Name & " ,8)", False).ConvertTo(0) Then
                        isReflex = True
                        sourceTableName = "tmpUpdateFunct"
                        updateString = String.Format("SELECT * FROM {0} INTO {1} NOSELECT", Table.Name, sourceTableName)
                        MiDataGis.MiDo(updateString)
                    End If

                    ' ADD COLUMN-String bilden, mit oder ohne Dynamik:
                    If [dynamic] Then
                        ' Dynamic columns are created as Char(254) and marked DYNAMIC below.
                        updateString = "ADD COLUMN {0} ({1} Char(254)) FROM {2} SET TO {3}"
                    Else
                        updateString = "ADD COLUMN {0} ({1}) FROM {2} SET TO {3}"
                    End If

                    If linkInfos Is Nothing Then
                        Throw New Exception(Resources.Resources.ERR_0065)
                    End If

                    ' A single non-overlap link builds ADD COLUMN ... SET TO fkt, for example ADD
                    ' COLUMN S (Total) FROM T SET TO Sum(x) WHERE Nr = Nr2.
                    If linkInfos.Length = 1 AndAlso linkInfos(0).Verbindung <> ILink.LinkVerbindung.Tabellen_Ueberlappung Then
                        updateString = String.Format(updateString, sourceTableName, Name, fromTableName, fkt)

                        Select Case linkInfos(0).Verbindung
                            ' Attribute links join by the two keys; CONTAINS and WITHIN use those
                            ' words; the selection aid adds no WHERE; other links use their enum
                            ' name.
                            Case ILink.LinkVerbindung.Tabellen_Verbindung
                                updateString &= String.Format(" WHERE {0} = {1}", linkInfos(0).VonTabKey, linkInfos(0).NachTabKey)
                            Case ILink.LinkVerbindung.CONTAINSVerbindung
                                updateString &= String.Format(" WHERE {0}", "CONTAINS")
                            Case ILink.LinkVerbindung.WITHINVerbindung
                                updateString &= String.Format(" WHERE {0}", "WITHIN")
                            Case ILink.LinkVerbindung.Auswahlhilfe
                            Case Else
                                updateString &= String.Format(" WHERE {0}", linkInfos(0).Verbindung.ToString)
                        End Select

                        If [dynamic] Then
                            updateString &= " DYNAMIC"
                        End If

                        MiTableInfo.RunUpdateCommand(updateString, False)

                    ElseIf MiTableInfo.TabType = TableInfo.TabInfoType.Result AndAlso _
                    New TableInfo(fromTableName, MiDataGis).TabType = TableInfo.TabInfoType.Result Then ' ERSTE Zeile für Relation updaten

                        Dim wertStr As String = MiDataGis.ExecuteScalar(String.Format("SELECT {0} FROM {1}", fkt, fromTableName))

                        If [dynamic] Then
                            MiTableInfo.RunUpdateCommand(String.Format("ADD COLUMN {0} ({1} Char(254)) FROM {2} SET TO {3} WHERE col1=col1", sourceTableName, Name, fromTableName, wertStr), False)
                        Else
                            UpdateWithValue(wertStr)
                        End If
                    End If

                    If isReflex Then
                        ' Ergebnis auf Ausgangstabelle aufzeichnen
                        MiDataGis.Table(sourceTableName).Close()
                    End If
                End Sub

                Public Overrides Sub UpdateWithValue(value As String)
                    ' Eingabeparameter aufbereiten:
                    Select Case DataTyp
                        ' Dates, logicals and text are quoted; empty numbers become 0; float and
                        ' decimal commas become dots, so "3,5" becomes 3.5.
                        Case IColumn.ColDataType.caDtDate, IColumn.ColDataType.caDtLogical, IColumn.ColDataType.caDtText
                            value = MiDataGis.HandleQuotes(value)
                        Case IColumn.ColDataType.caDtInteger, IColumn.ColDataType.caDtSmallInteger
                            If value = "" Then
                                value = "0"
                            End If
                        Case IColumn.ColDataType.caDtFloat, IColumn.ColDataType.caDtDecimal
                            If value = "" Then
                                value = "0"
                            End If
                            value = value.Replace(",", ".")
                        Case Else
                            ' Graphic and time-based types throw NotSupportedException.
                            Throw New NotSupportedException(Resources.Resources.ERR_0067)
                    End Select

                    Dim sQuery As String = String.Format("UPDATE {0} SET {1} = {2}", Table.Name, Name, value)
                    MiTableInfo.RunUpdateCommand(sQuery, False)
                End Sub

                Public Overrides Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos As ILink.LinkInfo())
                    Dim updateString As String
                    Dim CName As String = Name
                    Dim exist As Boolean
                    Dim colcharLen As Integer
                    Dim decimalplaces As Integer
                    exist = Exists

                    updateString = ""

                    ' A missing column is defined with the type, width and decimals of the
                    ' same-named column in the source table.
                    If Not exist Then
                        Dim ziel As TableInfo = New TableInfo(fromSelTableName, MiDataGis)
                        Dim Zspalte As ColumnInfo = New ColumnInfo(ziel, CName, MiDataGis)

                        Select Case Zspalte.DataTyp
                            Case IColumn.ColDataType.caDtText
                                colcharLen = Zspalte.Width
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}({3})) FROM {4} SET TO {1}", Table.Name, CName, "CHAR", colcharLen, fromSelTableName)
                            Case IColumn.ColDataType.caDtDecimal
                                colcharLen = Zspalte.Width
                                decimalplaces = Zspalte.DecPlaces
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}({3},{4})) FROM {5} SET TO {1}", Table.Name, CName, "DECIMAL", colcharLen, decimalplaces, fromSelTableName)
                            Case IColumn.ColDataType.caDtInteger
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}) FROM {3} SET TO {1}", Table.Name, CName, "INTEGER", fromSelTableName)
                            Case IColumn.ColDataType.caDtSmallInteger
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}) FROM {3} SET TO {1}", Table.Name, CName, "SMALLINT", fromSelTableName)
                            Case IColumn.ColDataType.caDtDate
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}) FROM {3} SET TO {1}", Table.Name, CName, "DATE", fromSelTableName)
                            Case IColumn.ColDataType.caDtLogical
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}) FROM {3} SET TO {1}", Table.Name, CName, "LOGICAL", fromSelTableName)
                            Case IColumn.ColDataType.caDtFloat
                                updateString = String.Format("ADD COLUMN {0} ({1} {2}) FROM {3} SET TO {1}", Table.Name, CName, "FLOAT", fromSelTableName)
                            Case IColumn.ColDataType.caDtGraphic
                                Throw New NotImplementedException("UpdateTableColumnFromTableColumn ist nicht für Grafikspalten implementiert!")
                        End Select
                    Else
                        ' An existing column is refilled from the source without a type.
                        updateString = String.Format("ADD COLUMN {0} ({1}) FROM {2} SET TO {1}", Table.Name, CName, fromSelTableName)
                    End If

                    If linkInfos Is Nothing Then
                        Throw New Exception(Resources.Resources.ERR_0065)
                    End If

                    ' Only single links work: attribute links use their keys, the selection aid
                    ' adds no WHERE, others their enum name; more links throw.
                    If linkInfos.Length = 1 Then ' Einfache Relation
                        If linkInfos(0).Verbindung = ILink.LinkVerbindung.Tabellen_Verbindung Then
                            updateString &= String.Format(" WHERE {0} = {1}", linkInfos(0).VonTabKey, linkInfos(0).NachTabKey)
                        Else
                            If linkInfos(0).Verbindung <> ILink.LinkVerbindung.Auswahlhilfe Then
                                updateString &= String.Format(" WHERE {0}", linkInfos(0).Verbindung.ToString)
                            End If
                        End If

                        MiTableInfo.RunUpdateCommand(updateString, False)
                    Else
                        Throw New NotImplementedException("UpdateWithTableColumn ist nicht für MULTIJOIN implementiert!")
                    End If
                End Sub

                Public Overrides Function GetAutoValue() As String

                    ' Text columns use Val() so the maximum is numeric; the result plus 1 is the
                    ' next value, so a maximum of 41 returns "42".
                    Dim query As String = "SELECT Max({0}) FROM {1} INTO tmpAutoValue NOSELECT Fetch First From tmpAutoValue"
                    If DataTyp = IColumn.ColDataType.caDtText Then
                        query = String.Format(query, String.Format("Val({0})", Name), Table.Name)
                    Else
                        query = String.Format(query, Name, Table.Name)
                    End If

                    MiDataGis.MiDo(query)

                    GetAutoValue = (Val(MiDataGis.MiEval("tmpAutoValue.col1")) + 1).ToString

                    MiDataGis.Table("tmpAutoValue").Close()

                End Function

                Public Overrides Function GetValueList() As ArrayList

                    Dim Values As ArrayList
                    ' Distinct sorted values go into a work table, are fetched row by row, and are
                    ' parsed by column type; a failed query returns an empty list.
                    Dim q As String = String.Format("SELECT {0} FROM {1} GROUP BY {2} ORDER BY {3} INTO {4} NOSELECT", _
                                                        Name, Table.Name, Name, Name, "tmpGetValueListGeneric")
                    If MiDataGis.MiDo(q) Then
                        Dim ListLen As Integer = MiDataGis.Table("tmpGetValueListGeneric").Rows.Count
                        Values = New ArrayList(ListLen)

                        Dim ColType As IColumn.ColDataType = MiDataGis.Table(Table.Name).Column(Name).DataTyp

                        For ID As Integer = 1 To ListLen
                            MiDataGis.MiDo(String.Format("Fetch rec {0} from {1}", ID, "tmpGetValueListGeneric"))
                            Dim sValue As String = MiDataGis.MiEval("tmpGetValueListGeneric.col1")

                            Values.Add(ParseToObject(ColType, sValue))
                        Next
                    Else
                        Values = New ArrayList
                    End If

                    MiDataGis.Table("tmpGetValueListGeneric").Close()
                    Return Values

                End Function

                Public Overrides Function GetMaxValue() As String

                    ' Same as GetAutoValue without the increment; the work table is closed
                    ' afterwards.
                    Dim query As String = "SELECT Max({0}) FROM {1} INTO tmpMaxValue NOSELECT Fetch First From tmpMaxValue"

                    If DataTyp = IColumn.ColDataType.caDtText Then
                        query = String.Format(query, String.Format("Val({0})", Name), Table.Name)
                    Else
                        query = String.Format(query, Name, Table.Name)
                    End If

                    MiDataGis.MiDo(query)

                    Dim ret = MiDataGis.MiEval("tmpMaxValue.col1")

                    MiDataGis.Table("tmpMaxValue").Close()

                    Return ret

                End Function

                Public Overrides Function GetMinValue() As String

                    ' Minimum counterpart of GetMaxValue.
                    Dim query = "SELECT Min({0}) FROM {1} INTO tmpMinValue NOSELECT" &
                                    " Fetch First From tmpMinValue"

                    If DataTyp = IColumn.ColDataType.caDtText Then
                        query = String.Format(query, String.Format("Val({0})", Name), Table.Name)
                    Else
                        query = String.Format(query, Name, Table.Name)
                    End If

                    MiDataGis.MiDo(query)

                    Dim ret As String = MiDataGis.MiEval("tmpMinValue.col1")

                    MiDataGis.Table("tmpMinValue").Close()

                    Return ret

                End Function

                Private Function ParseToObject(ByRef miFieldType As IColumn.ColDataType, ByVal value As String) As Object

                    Select Case miFieldType
                        Case IColumn.ColDataType.caDtText
                            Return value
                        Case IColumn.ColDataType.caDtInteger
                            Return Int32.Parse(value)
                        Case IColumn.ColDataType.caDtFloat
                            Return Double.Parse(value, CultureInfoEn)
                        Case IColumn.ColDataType.caDtDate
                            If value.Length = 8 Then
                                Return New DateTime(CInt(value.Substring(0, 4)),
                                                    CInt(value.Substring(4, 2)), CInt(value.Substring(6, 2)))
                            Else
                                Return DBNull.Value
                            End If
                        Case IColumn.ColDataType.caDtLogical
                            Return value.ToBool()
                        Case IColumn.ColDataType.caDtSmallInteger
                            Return Int16.Parse(value)
                        Case IColumn.ColDataType.caDtDecimal
                            'Nach 6 Stellen hinterm Komma wird es mit dem normalen Parser knifflig (CSM-2551).
                            'Deshalb versuchen wir den String als Double zu parsen und den Double in ein Decimal zu casten.
                            'Es kann trotzdem noch zu Not-a-number kommen (Not-In-Range von Double nach Decimal),
                            'dann binden wir direkt den Double-Wert an.
                            'Ein Abschneiden der nachkommastellen findet dadurch nicht statt.
                            'Vorher wurde versucht die Zahl mit einem Regex abzuschneiden, dies hat zu weiteren Problemen geführt, 
                            'so dass das Abschneiden auf der Einbindungsseite durchgeführt werden muss.
                            Try
                                Return Decimal.Parse(value, CultureInfoEn)
                            Catch
                                Dim d = Double.Parse(value, CultureInfoEn)
                                Try
                                    Return Convert.ToDecimal(d)
                                Catch
                                    Return d
                                End Try
                            End Try
                        Case Else
                            Return value
                    End Select
                End Function

            End Class

            Protected Class ColumnsInfo
                Inherits BaseDataGis.BaseTableInfo.BaseColumnsInfo
                Private _table As TableInfo

                Public Sub New(table As TableInfo, dataGis As Data)
                    _table = table
                    _MiDataGis = dataGis
                End Sub

                Private ReadOnly Property MiDataGis As Data

                Public Overrides Sub Add(colName As String, dataType As IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
                    Dim s As String = ColumnMIString(dataType, width, decimalplaces)
                    ' Adds a column with the type text from ColumnMIString, for example "
                    ' Decimal(10, 2)" for width 10 and 2 decimals.
                    Dim sQuery = String.Format("Alter Table {0} ( add {1} {2} ) Interactive", MiDataGis.HandleQuotes(_table.Name), colName, s)
                    MiDataGis.MiDo(sQuery, showMsg)
                End Sub

                Public Function ColumnMIString(dataType As IColumn.ColDataType, width As Integer, decimalplaces As Integer) As String
                    Dim sqlTyp As String = ""

                    Select Case dataType
                        Case IColumn.ColDataType.caDtText
                            sqlTyp = String.Format(" Char({0})", width)
                        Case IColumn.ColDataType.caDtDate
                            sqlTyp = " Date "
                        Case IColumn.ColDataType.caDtDecimal
                            sqlTyp = String.Format(" Decimal({0}, {1})", width, decimalplaces)
                        Case IColumn.ColDataType.caDtFloat
                            sqlTyp = " Float "
                        Case IColumn.ColDataType.caDtInteger
                            sqlTyp = " Integer"
                        Case IColumn.ColDataType.caDtLogical
                            sqlTyp = " Logical "
                        Case IColumn.ColDataType.caDtSmallInteger
                            sqlTyp = " Smallint "
                    End Select
                    Return sqlTyp
                End Function

                Public Overrides ReadOnly Property Count As Integer
                    Get
                        ' TableInfo code 4 is the column count.
                        Return CInt(MiDataGis.MiEval(String.Format("TableInfo({0}, {1})", _table.Name, 4), False))
                    End Get
                End Property

                Public Overrides Function GetList() As List(Of String)

                    Dim liste As New List(Of String)

                    ' Names are read through the table's Column() by index, which replaces its
                    ' column cache on each call.
                    For Each index As Integer In Enumerable.Range(0, Count)
                        liste.Add(_table.Column(index).Name)
                    Next

                    Return liste

                End Function

            End Class

            Protected Class RowsInfo
                Inherits BaseDataGis.BaseTableInfo.BaseRowsInfo
                Private _table As ITable

                Public Sub New(table As TableInfo, dataGis As Data)
                    _table = table
                    _MiDataGis = dataGis
                End Sub

                Private ReadOnly Property MiDataGis As Data

                Public Overrides ReadOnly Property Table As ITable
                    Get
                        Return _table
                    End Get
                End Property

                Public Overrides ReadOnly Property Count As Integer
                    Get
                        Try
                            ' Counts rows through a temp copy and TableInfo code 8; the copy is
                            ' always closed.
                            MiDataGis.MiDo(String.Format("SELECT * FROM {0} INTO tmpRowCount NOSELECT", _table.Name))
                            Return CInt(MiDataGis.MiEval(String.Format("TableInfo(tmpRowCount ,{0})", 8), False))
                        Finally
                            MiDataGis.MiDo("Close Table tmpRowCount", False)
                        End Try
                    End Get
                End Property

                Public Overrides Sub Add(selectNewRecord As Boolean)
                    Dim sQuery As String
                    ' Inserts an empty row, with "" or 0 in the first column depending on its
                    ' type, and can select it as the last record.
                    If _table.Column(0).DataTyp = IColumn.ColDataType.caDtText Then
                        sQuery = String.Format("insert into {0} (col1) values ("""")", _table.Name)
                    Else
                        sQuery = String.Format("insert into {0} (col1) values (0)", _table.Name)
                    End If
                    MiDataGis.MiDo(sQuery)
                    If selectNewRecord Then
                        MiDataGis.CreateSelectionFromLastRecInTable(_table.Name)
                    End If
                End Sub

            End Class

        End Class

    End Class

End Namespace
