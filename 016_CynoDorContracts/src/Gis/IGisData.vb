' Declares the contract for GIS data access. A data object exposes its id, type, key column and
' current selection, opens tables by name, and builds temporary tables from tables, selections,
' links, DataTables or new records. It can also turn tables back into selections and run raw SQL
' commands. Tables come back as nested ITable objects whose columns and rows are reached through
' IColumn, IColumns and IRows, and each ITable points back to an IGisData through DataGis. The
' nested structures and enums carry open, commit and conversion options, and many enum members are
' aliases that share a numeric value with another member.
Option Strict On
Option Explicit On

Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports System.Xml.Linq
Imports System.ComponentModel
Imports System.IO

Namespace Gis

    ''' <summary>
    ''' CLSCompliant(True) makes the compiler warn when a public member here exposes a type outside
    ''' the Common Language Specification; the Byte base of TableSet is compliant.
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IGisData
        Inherits IGisCommon

        ReadOnly Property RowId As String

        ReadOnly Property DefaultSelectionTableName As String

        ''' <summary>
        ''' ITable declares a GisId of its own beside DataGis, so both the data object and each
        ''' table carry this number.
        ''' </summary>
        ReadOnly Property GisId() As Integer
        ReadOnly Property GisType() As IGis.GisType
        ReadOnly Property KeyColName As String
        ''' <summary>
        ''' Selection returns the nested ISelection type, so one property gives access to the
        ''' selection's base table, row count, data and Set and Close actions.
        ''' </summary>
        ReadOnly Property Selection() As ISelection

        ' Tabellen
        Function Table(ByVal name As String) As ITable
        ''' <summary>
        ''' The second overload adds a schema name, the same kind of value ITable.Schema reports.
        ''' </summary>
        Function Table(ByVal name As String, ByVal schema As String) As ITable

        ''' <summary>
        ''' Every CreateTempTable overload takes the source table name first and the result table
        ''' name second. They differ only in what follows: a SQL where text, an index, a key column
        ''' with a value, a column list, or link infos with optional where and order-by texts.
        ''' </summary>
        Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As ITable
        Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As ITable

        ''' <summary>
        ''' The key value here is a String, while the matching CreateTempTableFromNewRecord overload
        ''' takes it as Object.
        ''' </summary>
        Function CreateTempTable(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As String, isEqual As Boolean) As ITable
        Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String)) As ITable
        Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As ITable
        ''' <summary>
        ''' The fully qualified LinkInfo is the same type written as ILink.LinkInfo further down,
        ''' because CynoDor.Contracts.Data.Tables is imported.
        ''' </summary>
        Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo()) As ITable
        Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo(), ByVal orderBy As String) As ITable
        ''' <summary>
        ''' In this five-argument form where comes before orderBy, and both are plain strings, so
        ''' positional calls must keep that order.
        ''' </summary>
        Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo(), ByVal where As String, ByVal orderBy As String) As ITable
        ''' <summary>
        ''' Each CreateTempTableLinkCols element holds two column names, LinkCol1 and LinkCol2.
        ''' Unlike the CreateTempTable overloads, resultTab comes last here.
        ''' </summary>
        Function CreateTempTableLink(sourceTab1 As String, sourceTab2 As String, linkCols As CreateTempTableLinkCols(), resultTab As String) As ITable

        ''' <summary>
        ''' The one-argument form names no selection; the other overloads add a selection name, a
        ''' column list, or a primary key column with a table type.
        ''' </summary>
        Function CreateTempTableFromSelection(resultTab As String) As ITable
        Function CreateTempTableFromSelection(resultTab As String, selectionName As String) As ITable
        Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As ITable
        Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As IGis.TableType) As ITable

        Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As ITable
        ''' <summary>
        ''' Both DataTable overloads take a System.Data DataTable as input; the four-argument form
        ''' also names an intermediate table.
        ''' </summary>
        Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable) As ITable
        Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable, intermediateTab As String) As ITable
        Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As ITable
        ''' <summary>
        ''' Under ParamArray a caller may list zero, one or many KeyValuePair(Of String, Object)
        ''' values, and the method receives them as one array, which is empty when none are given.
        ''' </summary>
        Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, ParamArray keyValues As KeyValuePair(Of String, Object)()) As ITable

        ' Selektion
        Function CreateTableFromDataTable(resultTab As String, resultTabDt As DataTable) As ITable

        ''' <summary>
        ''' Both CreateSelection functions report the outcome only as a Boolean, so a False result
        ''' carries no reason.
        ''' </summary>
        Function CreateSelectionFromTable(tblName As String, baseTable As String) As Boolean
        ''' <summary>
        ''' indList is an untyped ArrayList, so Option Strict does not check what is put into it;
        ''' the element type is left to caller and implementer.
        ''' </summary>
        Function CreateSelectionFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean

        Function CreateSelectionMiFromTable(tblName As String, baseTable As String) As Boolean
        Function CreateSelectionMiFromTable(tblName As String, keyCol As String, indList As ArrayList) As Boolean


        ''' <summary>
        ''' GetDataSet and ExportData both take a list of table names; the first returns one
        ''' DataSet, the second an enumerable of separate DataTables.
        ''' </summary>
        Function GetDataSet(lstTables As List(Of String)) As DataSet

        ''' <summary>
        ''' fkt is plain text, as in IColumn.PrepareFunctionValue and UpdateWithFunction, and the
        ''' result comes back as Object, so the caller must convert it.
        ''' </summary>
        Function GetColumnFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String,
                                            ByVal columnName As String, ByVal fkt As String) As Object
        Function GetColumnFromTableFunctionTempValue(ByVal selTableName As String, ByVal baseTableName As String,
                                                     ByVal fromSelTableName As String, ByVal fromBaseTableName As String,
                                                     ByVal columnName As String, ByVal fkt As String,
                                                     ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo()) As Object


        Function ExportData(ByVal lstTables As List(Of String)) As IEnumerable(Of DataTable)
        Sub CloseTempTables()

        'Selection
        Sub CopySelection()

        'Anonymous SQL command
        Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
        ''' <summary>
        ''' showErrMsg defaults to True, so a caller that wants no message must pass False. Execute
        ''' reports only success as a Boolean, while ExecuteScalar returns a String.
        ''' </summary>
        Function Execute(command As String, baseTable As String, Optional showErrMsg As Boolean = True) As Boolean

        Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
        Function ExecuteScalar(command As String, baseTable As String, Optional showErrMsg As Boolean = True) As String

        ''' <summary>
        ''' CynoDorLayer is a structure, so assigning or passing it copies all four fields.
        ''' Changing a copy leaves the original as it was.
        ''' </summary>
        Structure CynoDorLayer
            Public Name As String
            Public StyleOverridingBackGround As Integer 'Assigned to generate a Mapinfostyle with Overiding Background
            Public Selectable As Boolean 'Layer Selectable MI-Layour Command
            Public ShowLineDirection As Boolean   ' Anzeige der Richtung von Linienelementen durch einen Pfeil.
        End Structure

        ''' <summary>
        ''' Underlying Byte values in declaration order are 0, 3, 7, 8 and 1, so the numbers are
        ''' neither contiguous nor sorted.
        ''' </summary>
        Enum TableSet As Byte
            FASTEDIT = 0
            SEAMLESS = 3
            USEREDIT = 7
            ' Name 042 (CynoDor.Project2, config tables) uses: marks the current config table
            CurrentConfig = 8
            ' Name the synchronisation (026 SynchronisationsBL) uses
            INSYSTEM = 1
        End Enum

        Structure CreateTempTableLinkCols
            Public LinkCol1 As String
            Public LinkCol2 As String
        End Structure

        ''' <summary>
        ''' DbExpression names an expression kind, not SQL text; ITable.GetExpression turns one
        ''' member plus its string arguments into a String.
        ''' </summary>
        Enum DbExpression
            Max
            Min
            Len
            Year
            Month
            Day
            IsNull
            ConvertToDate
            ConvertToXml
            ConvertToInt
            ConvertToVarchar
            ConvertToGeom
            ConvertWktToGeom
            ConvertGeomToWkt
            Srid
            Concat
            BoolTrue
            BoolFalse
        End Enum

        ''' <summary>
        ''' ISelection pairs read-only facts about a selection with four actions; Set is bracketed
        ''' because Set is a Visual Basic keyword.
        ''' </summary>
        Interface ISelection
            ReadOnly Property BaseTableName() As String
            ReadOnly Property Name() As String
            ReadOnly Property RowCount() As Integer
            ReadOnly Property FirstRowHasObject() As Boolean
            ReadOnly Property BaseTableType As IGis.TableType
            ReadOnly Property Data As DataTable
            ''' <summary>
            ''' Data is a parameterized property, so Data with no argument and Data(columnList) are
            ''' two overloads of one name, both returning a DataTable.
            ''' </summary>
            ReadOnly Property Data(ByVal columnList As List(Of String)) As DataTable


            Sub CopyObjectIntoTable(tableName As String, selectNewRecord As Boolean)

            Sub [Set](ByVal tableType As IGis.TableType, ByVal baseTblName As String)
            Sub [Set](ByVal tableType As IGis.TableType, ByVal baseTblName As String,
                      ByVal selectionName As String)

            Sub Close()
        End Interface

        ''' <summary>
        ''' ITable carries table metadata. It reaches columns through Column, Columns and
        ''' PrimaryKeyColumns, rows through Rows, and data through the GetDataTable overloads. It
        ''' also declares lifecycle steps such as OpenTable, Commit, Rollback, Close and Drop.
        ''' </summary>
        Interface ITable ' als Default Gdb Object ( 'Default Links
            ReadOnly Property Name() As String
            ReadOnly Property NameSql As String


            ReadOnly Property Open() As Boolean
            ReadOnly Property HasDeletedRows() As Boolean
            ''' <summary>
            ''' ReadOnly is bracketed because it is a Visual Basic keyword; this member is a table
            ''' flag, distinct from the ReadOnly modifier before it.
            ''' </summary>
            ReadOnly Property [ReadOnly]() As Boolean
            ReadOnly Property Mappable() As Boolean
            ReadOnly Property Columns() As IColumns
            ''' <summary>
            ''' PrimaryKeyColumns returns a list of IColumn objects, while PrimaryKeyColumn returns
            ''' a single name as a String.
            ''' </summary>
            ReadOnly Property PrimaryKeyColumns() As List(Of IColumn)
            ReadOnly Property PrimaryKeyColumn() As String
            ReadOnly Property Rows() As IRows
            ReadOnly Property FilePath() As String
            ReadOnly Property FileName() As String
            ReadOnly Property Temporary() As Boolean
            ReadOnly Property HasChanged() As Boolean
            ReadOnly Property UserTableName() As String
            ReadOnly Property CoordSysString() As String
            ReadOnly Property CoordSysEpsgCode() As Integer
            ''' <summary>
            ''' BaseTable returns another ITable; MakeMappable(baseTbl) takes the same type.
            ''' </summary>
            ReadOnly Property BaseTable As ITable
            ReadOnly Property Schema As String
            ReadOnly Property TableType() As IGis.TableType

            ReadOnly Property GisId() As Integer

            ''' <summary>
            ''' DataGis points to an IGisData, so code holding only an ITable can still reach
            ''' Execute, Selection and the CreateTempTable overloads.
            ''' </summary>
            ReadOnly Property DataGis() As IGisData

            Function TableExists(ByVal params As TableParams) As Boolean

            'internal for back compatibility
            Function HandleQuotes(value As String) As String
            Function ReplaceQuotes(value As String) As String

            ''' <summary>
            ''' arguments is a ParamArray of strings, so GetExpression(DbExpression.Len, colName)
            ''' and GetExpression(DbExpression.Concat, a, b, c) are both valid calls; the number
            ''' each member needs is not fixed by this signature.
            ''' </summary>
            Function GetExpression(expression As DbExpression, ParamArray arguments As String()) As String

            ''' <summary>
            ''' The base values are Link 0, Direct 1, DirectWithCache 2 and NoOpen 3, plus
            ''' FromStatement 4; every other member is an alias. Tab and ServerTab equal Link, and
            ''' Server, Live and MI_XSUPERTABLE equal Direct. Comparisons treat these aliases as
            ''' equal to their base member, and .NET does not promise which name ToString returns
            ''' for a shared value.
            ''' </summary>
            Enum DbmsOpenType
                Link
                Direct
                DirectWithCache
                NoOpen
                ' Names the GIS layer (031/032) uses
                Tab = Link
                Server = Direct
                CachedView = DirectWithCache
                ' Name 040 (StyleBL) uses
                Live = Direct
                View = NoOpen
                ' Name 042 (CynoDor.Project2) uses for a server table not opened through a .TAB
                MI_XSUPERTABLE = Direct
                ' Names the record card (025, the newer Developer generation) uses
                FromStatement = 4
                ' name the Kanal tools (019) use: a server table opened linked
                ServerTab = Link
            End Enum

            ''' <summary>
            ''' Values are NoCollisopn 0, ApplyUpdates 1, DiscardUpdates 2 and FileOnly 3.
            ''' CommitManual and Off both equal 0, so passing either to Commit is the same as
            ''' passing NoCollisopn.
            ''' </summary>
            Enum CommitAutomatic
                NoCollisopn
                ApplyUpdates
                DiscardUpdates
                ' Names the GIS layer (031/032) uses
                FileOnly = 3
                ' name the card program (028) uses: commit on request, no collision handling
                CommitManual = NoCollisopn
                ' name 022 (CynoDor.AddIn, SaveAll of direct tables) uses: automatic commit off
                Off = NoCollisopn
            End Enum

            ''' <summary>
            ''' Values are On 0, Off 1, Interactive 2 and RefVisible 3. MergeObjects equals 0, so at
            ''' run time it cannot be told apart from On.
            ''' </summary>
            Enum ConvertObjects
                [On]
                [Off]
                Interactive
                ' Names the GIS layer (031/032) uses
                RefVisible = 3
                ' name the card program (028) uses
                MergeObjects = [On]
            End Enum

            '----------------------------------------------------
            ' Open a table, if found in units and not already open.
            ' on failure, do not display any message to the user
            Structure TableParams
                ''' <summary>
                ''' A new TableParams value starts with every String Nothing, every number 0, every
                ''' Boolean False (FastEditOn included) and Autokey without a value. Its
                ''' DbmsOpenType starts at 0, which is Link, and its TableType starts at 0.
                ''' </summary>
                Public Name As String
                Public TableType As IGis.TableType
                Public Path As String
                Public [ReadOnly] As Boolean
                Public DbmsConnSettings As IDbSettings
                Public DbmsId As Integer
                Public DbmsConnId As Integer
                Public DbmsQuery As String
                Public DbmsTable As String
                Public DbmsBaseTable As String
                Public DbmsSchema As String
                Public DbmsOpenType As DbmsOpenType
                Public CloseIfOpen As Boolean
                Public AddToTempTabListe As Boolean
                Public NoAddToBaseTableList As Boolean
                Public GroupName As String
                ''' <summary>
                ''' Autokey is a Nullable(Of Boolean), which gives three states: True, False, or
                ''' unset.
                ''' </summary>
                Public Autokey As System.Nullable(Of Boolean)
                Public AddMap As Boolean
                Public Hide As Boolean
                Public FastEditOn As Boolean 'UseMapinfoFastEdit (default true)
                Public UndoOff As Boolean
                Public UserEditOff As Boolean

                Public UserMapOff As Boolean
                Public UserBrowseOff As Boolean
                Public UserCloseOff As Boolean
                Public UserRemoveMapOff As Boolean
                Public UserDisplayMapOff As Boolean

            End Structure

            ''' <summary>
            ''' IColumn both describes a column and acts on it: aggregate queries, updates by
            ''' function, value or linked table column, and value helpers.
            ''' </summary>
            Interface IColumn
                ReadOnly Property Exists() As Boolean
                ReadOnly Property Table() As ITable
                ReadOnly Property Name() As String
                ReadOnly Property NameSql() As String
                ReadOnly Property FullNameSql() As String
                ReadOnly Property Caption() As String
                ReadOnly Property Index() As Integer
                ReadOnly Property DataTyp() As ColDataType
                ReadOnly Property Width() As Integer
                ReadOnly Property DecPlaces() As Integer
                ReadOnly Property IsIndexed() As Boolean
                ReadOnly Property MaxDataLength() As Integer 'VARCHAR MAX

                Enum AggregateFunction
                    MAX
                    MIN
                End Enum

                ''' <summary>
                ''' Base members run from DbTypeInt 0 to DbTypeDateTime 16 in declaration order, for
                ''' example DbTypeString 5 and DbTypeFeatureGeometry 7. Aliases reuse those values,
                ''' so Text, eChar, eColAlphaNum, caDtText and String all equal 5. Long 100,
                ''' Undefined 101, Byte 102, Label 103, Memo and eMultiLine 104, NotImplemented 105,
                ''' NotValid 106, Timestamp 107 and DateTimestampISO 108 lie above the base range.
                ''' </summary>
                Enum ColDataType
                    ''' <summary>
                    ''' Description comes from System.ComponentModel and holds a short type word.
                    ''' DbTypeBinary, DbTypeKey, DbTypeCoordSys, DbTypeStyle, DbTypeRaster,
                    ''' DbTypeGrid and DbTypeWms carry none, so an attribute lookup finds nothing
                    ''' for them.
                    ''' </summary>
                    <Description("int")>
                    DbTypeInt
                    <Description("smallint")>
                    DbTypeSmallInt
                    <Description("float")>
                    DbTypeDouble
                    <Description("decimal")>
                    DbTypedBaseDecimal
                    <Description("logical")>
                    DbTypeBoolean
                    <Description("char")>
                    DbTypeString
                    <Description("date")>
                    DbTypeDate
                    <Description("graphic")>
                    DbTypeFeatureGeometry
                    DbTypeBinary
                    DbTypeKey
                    DbTypeCoordSys
                    DbTypeStyle
                    DbTypeRaster
                    DbTypeGrid
                    DbTypeWms
                    <Description("time")>
                    DbTypeTime
                    <Description("datetime")>
                    DbTypeDateTime
                    ' Names the GIS layer (031/032) uses
                    caDtText = DbTypeString
                    caDtDecimal = DbTypedBaseDecimal
                    caDtInteger = DbTypeInt
                    caDtSmallInteger = DbTypeSmallInt
                    caDtDate = DbTypeDate
                    caDtLogical = DbTypeBoolean
                    caDtGraphic = DbTypeFeatureGeometry
                    caDtFloat = DbTypeDouble
                    caDtTime = DbTypeTime
                    caDtDateTime = DbTypeDateTime
                    [String] = DbTypeString
                    [Decimal] = DbTypedBaseDecimal
                    [Double] = DbTypeDouble
                    [Integer] = DbTypeInt
                    ''' <summary>
                    ''' Long is set to 100, outside the base range of 0 to 16, so it shares no value
                    ''' with any DbType member.
                    ''' </summary>
                    [Long] = 100
                    [Date] = DbTypeDate
                    [DateTime] = DbTypeDateTime
                    [Boolean] = DbTypeBoolean
                    Geometry = DbTypeFeatureGeometry
                    BinaryObject = DbTypeBinary
                    Undefined = 101
                    ' Names the record card (025, the newer Developer generation) uses
                    Int = DbTypeInt
                    Float = DbTypeDouble
                    Text = DbTypeString
                    Time = DbTypeTime
                    eChar = DbTypeString
                    eColAlphaNum = DbTypeString
                    eDecimal = DbTypedBaseDecimal
                    [Byte] = 102
                    Label = 103
                    Memo = 104
                    ''' <summary>
                    ''' eMultiLine is 104 like Memo, so once stored as a value the two cannot be
                    ''' told apart.
                    ''' </summary>
                    eMultiLine = 104
                    NotImplemented = 105
                    NotValid = 106
                    Timestamp = 107
                    DateTimestampISO = 108
                End Enum

                ''' <summary>
                ''' The four ExecuteScalarAggregate functions differ only in return type, and each
                ''' takes MAX or MIN from AggregateFunction.
                ''' </summary>
                Function ExecuteScalarAggregateString(funktion As AggregateFunction) As String
                Function ExecuteScalarAggregateLong(funktion As AggregateFunction) As Long
                Function ExecuteScalarAggregateInteger(funktion As AggregateFunction) As Integer
                Function ExecuteScalarAggregateDouble(funktion As AggregateFunction) As Double

                Function PrepareFunctionValue(ByVal fkt As String) As String
                ''' <summary>
                ''' Each further PrepareFunctionValue overload adds to the one before: first a
                ''' source table with link infos, then a dynamic flag. UpdateWithFunction repeats
                ''' the same three shapes but returns nothing.
                ''' </summary>
                Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String,
                                              ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo()) As String
                Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String,
                                              ByVal linkInfos As ILink.LinkInfo(), ByVal dynamic As Boolean) As String

                Sub UpdateWithFunction(ByVal fkt As String)
                Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String,
                                       ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo())
                Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String,
                                       ByVal linkInfos As ILink.LinkInfo(), ByVal dynamic As Boolean)

                Sub UpdateWithValue(ByVal value As String)

                Sub UpdateWithTableColumn(ByVal fromSelTableName As String,
                                          ByVal linkInfos As CynoDor.Contracts.Data.Tables.ILink.LinkInfo())


                Function GetAutoValue() As String ' only for string columns

                Function GetValueList() As ArrayList ' only for integer columns

                Function GetMaxValue() As String ' only for string columns
                Function GetMinValue() As String ' only for string columns

                Function GetDataWithLength(ByVal len As Integer) As String


            End Interface

            ''' <summary>
            ''' Add returns nothing, so this call alone does not tell the caller whether the column
            ''' was created.
            ''' </summary>
            Interface IColumns
                ReadOnly Property Count() As Integer
                Sub Add(colName As String, dataType As IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
                Function GetList() As List(Of String)
            End Interface

            Interface IRows
                ReadOnly Property Count() As Integer
                ReadOnly Property Table() As ITable
                Sub Add(selectNewRecord As Boolean)
            End Interface


            Function Column(colName As String) As IColumn
            Function Column(index As Integer) As IColumn

            Function GetDataTable() As DataTable
            ''' <summary>
            ''' Overload binding works by argument shape. GetDataTable() picks the parameterless
            ''' form, GetDataTable("A", "B") the ParamArray String form, and GetDataTable(1, 10) the
            ''' start-and-end-row form. The List(Of String) forms need an actual list.
            ''' </summary>
            Function GetDataTable(ParamArray colList As String()) As DataTable
            Function GetDataTable(colList As List(Of String)) As DataTable
            Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
            Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
            Function GetDataTable(startRowId As Integer, endRowId As Integer, ParamArray colList As String()) As DataTable
            Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
            Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable

            Sub SaveDataTable(dt As DataTable)

            'Anonymous SQL command
            Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean

            Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String

            ''' <summary>
            ''' MakeMappable takes the base table either as a name with a schema or as an ITable,
            ''' and like RemoveMappable it reports success as a Boolean.
            ''' </summary>
            Function MakeMappable(baseTableName As String, ByVal baseTableSchema As String) As Boolean
            Function MakeMappable(baseTbl As ITable) As Boolean
            Function RemoveMappable() As Boolean

            ''' <summary>
            ''' OpenTable(TableParams) accepts every option in the structure, while the string
            ''' overloads take a path with auto-map, temp-list and, in one form, hide flags.
            ''' </summary>
            Function OpenTable(params As TableParams) As Boolean

            Function OpenTable(tblPath As String, autoAddMap As Boolean, addToTempTabListe As Boolean) As Boolean
            Function OpenTable(tblPath As String, autoAddMap As Boolean, addToTempTabListe As Boolean, hide As Boolean) As Boolean
            Function GetMaxSortGroupColumns(sourceCols As List(Of String)) As List(Of String)

            Sub DeleteAllRows()

            Sub Close()
            Sub Drop()

            Sub Commit()
            Sub Commit(path As String)
            Sub Commit(path As String, type As String)
            ''' <summary>
            ''' Commit has four forms: no arguments, a path, a path with a type string, and this
            ''' interactive form. In the interactive form, passing CommitManual or Off selects the
            ''' same value as NoCollisopn.
            ''' </summary>
            Sub Commit(interactive As Boolean, commitAutomatic As CommitAutomatic, convertObjects As ConvertObjects)
            Sub Rollback()

            Sub Refresh()

            Sub Export2Mdb(mdbFileName As String, tblName As String)
            Sub ExportCsv(ByVal csvFileName As String)
            Function ToXml(columnNames As List(Of String)) As XElement
            Function ToDataTable(columnNames As List(Of String)) As DataTable

            Sub SaveAsAccess(ByVal mdbFileName As String, ByVal tabFile As String)

            ''' <summary>
            ''' message is ByRef, so the method can hand text back beside the Boolean result; a
            ''' caller that wants that text must pass a variable.
            ''' </summary>
            Function SaveAsDbmsTable(baseTableName As String, destinationTableName As String, dbmsId As Integer, ByRef message As String) As Boolean

            Function SaveAsDbmsTable(tableParams As TableParams, ByRef message As String) As Boolean


            ''' <summary>
            ''' GetRawValue returns Object, which leaves conversion to the caller.
            ''' </summary>
            Function GetRawValue(colName As String, index As Integer) As Object

            ''' <summary>
            ''' The commit flag sits beside the command text, so the caller decides in the same call
            ''' whether the update is committed.
            ''' </summary>
            Function RunUpdateCommand(cmd As String, commit As Boolean) As Boolean

            ''' <summary>
            ''' Each call switches one TableSet value on or off, so combining settings takes one
            ''' call per setting.
            ''' </summary>
            Function SetTable(setting As TableSet, setOn As Boolean) As Boolean

            Sub UpdateTableObjectWithFirstSelTabObject(ByVal selectionTableName As String)
            Function GetCleanedColumnList(ByVal columnList As String) As String

        End Interface
    End Interface


End Namespace
