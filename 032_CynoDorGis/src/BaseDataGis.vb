' Defines the abstract data-access layer for a GIS backend: a base class implementing IGisData,
' plus nested base classes for selections, tables, columns, column collections and rows, each
' implementing the matching interface. Concrete backends supply SQL execution, temp-table creation
' and table lookup through the MustOverride members. The bases supply shared helpers: SQL name
' formatting, hidden-column filtering and forwarding between overloads. Table and column objects
' keep a reference back to their BaseDataGis and build every NameSql and FullNameSql through its
' HandleTableName and HandleColumnName hooks, so overriding those hooks changes all generated SQL
' names. Many optional members throw NotImplementedException or do nothing until a backend
' overrides them.
Option Strict Off

Imports System.Data
Imports System.Text.RegularExpressions

Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Gis


''' <summary>
''' Abstract root for a GIS data backend. Derived classes must provide the connection-specific
''' members; the rest either forwards to them or throws NotImplementedException. Because the nested
''' table and column bases cast their IGisData reference back to this type, every table object must
''' be built with an instance of a class derived from it.
''' </summary>
<Serializable>
Public MustInherit Class BaseDataGis
  Implements IGisData

  ''' <summary>
  ''' Name suffixes that mark the dotted sub-fields of a spatial object column, such as
  ''' "anycol.sdo_point.x". RemoveHiddenColumns drops any column whose name ends with one of them,
  ''' whatever the prefix.
  ''' </summary>
  Public Shared ReadOnly HiddenColumnsEnd() As String =
    New String() {".sdo_gtype", ".sdo_srid", ".sdo_point",
                  ".sdo_point.x", ".sdo_point.y", ".sdo_point.z", ".sdo_elem_info", ".sdo_ordinates"}
  ''' <summary>
  ''' Exact column names that RemoveHiddenColumns always drops. "rowid" here equals the RowId
  ''' property's value, so the row-id column never survives that filter. The explicit "geoloc.*"
  ''' entries name the same sub-fields that HiddenColumnsEnd matches by suffix.
  ''' </summary>
  Public Shared ReadOnly HiddenColumns() As String =
    New String() {"mi_style", "sp_geometry", "geom", "geom_deckel",
                  "rowid", "geoloc", "mapinfo_id",
                  "geoloc.sdo_gtype", "geoloc.sdo_srid", "geoloc.sdo_point",
                  "geoloc.sdo_point.x", "geoloc.sdo_point.y", "geoloc.sdo_point.z", "geoloc.sdo_elem_info", "geoloc.sdo_ordinates",
                  "geometry",
                  "TmpExportId"}
  ''' <summary>
  ''' Lower-case data-type names to treat as hidden. RemoveHiddenColumns does not read this array;
  ''' its type test uses the geometry type names from Contracts.Data.DataTypeNames instead.
  ''' </summary>
  Public Shared ReadOnly HiddenColumnsDataype() As String = New String() {"xml", "system.xml.linq.xelement", "geometry"}

  Public Const TmpMultiJoin As String = "tmpMultiJoin"
  Public Const MaxTableNameLength As Integer = 30

#Region " Protected "

  ''' <summary>
  ''' Returns the process-wide Globals.TableManager rather than a per-instance manager, so every
  ''' BaseDataGis and every table's BaseTable lookup share the same registry.
  ''' </summary>
  Public ReadOnly Property TableManager() As TableManager
    Get
      Return Globals.TableManager
    End Get
  End Property

#End Region

#Region "Interface IGisData"

  ''' <summary>
  ''' Comes from the project-wide info object, so all backends write temporary files to the same
  ''' directory.
  ''' </summary>
  Public ReadOnly Property TempPath() As String
    Get
      Return Project.Contracts.Globals.Info.TempPath
    End Get
  End Property

  ''' <summary>
  ''' Fixed value "rowid", also listed in HiddenColumns. Code that reads the row-id column by this
  ''' name must do so before the table passes through RemoveHiddenColumns.
  ''' </summary>
  Public ReadOnly Property RowId() As String = "rowid" Implements IGisData.RowId

  ''' <summary>
  ''' Default name of the selection table. Overridable, so a backend can use its own name. CheckName
  ''' shows how a session-suffixed form such as "Selection_4" maps back to it.
  ''' </summary>
  Public Overridable ReadOnly Property DefaultSelectionTableName() As String = "Selection" Implements IGisData.DefaultSelectionTableName

  ''' <summary>Is GIS initialized? (a plain flag, as 031's BaseCommonGis)</summary>
  Public Property IsInitialized As Boolean Implements IGisCommon.IsInitialized

  ''' <summary>
  ''' Backend-specific quoting of a value before it is placed into SQL text. The base class never
  ''' calls it; callers and derived code do.
  ''' </summary>
  Public MustOverride Function HandleQuotes(val As String) As String Implements IGisCommon.HandleQuotes

  Public MustOverride ReadOnly Property GisId() As Integer Implements IGisData.GisId
  Public MustOverride ReadOnly Property GisType() As IGis.GisType Implements IGisData.GisType

  ''' <summary>
  ''' Core SQL entry points. The legacy overloads further down, which take a baseTable argument,
  ''' forward to these two.
  ''' </summary>
  Public MustOverride Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean Implements IGisData.Execute
  Public MustOverride Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String Implements IGisData.ExecuteScalar

  ''' <summary>
  ''' Two ways to build the current selection: from a whole table, or from the rows of a table whose
  ''' keyCol value is in indList.
  ''' </summary>
  Public MustOverride Function CreateSelectionFromTable(tableName As String, baseTableName As String) As Boolean Implements IGisData.CreateSelectionFromTable
  Public MustOverride Function CreateSelectionFromTable(tableName As String, keyCol As String, indList As ArrayList) As Boolean Implements IGisData.CreateSelectionFromTable

  ''' <summary>
  ''' The CreateTempTable overloads differ only in how the source rows or columns are filtered: by
  ''' links, an order clause, a where clause, a row index, a key comparison or a column list. Each
  ''' returns the resulting table object.
  ''' </summary>
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, orderBy As String) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, where As String, orderBy As String) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As String, isEqual As Boolean) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String)) As IGisData.ITable Implements IGisData.CreateTempTable
  Public MustOverride Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As IGisData.ITable Implements IGisData.CreateTempTable

  Public MustOverride Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As IGisData.ITable Implements IGisData.CreateTempTableFromNewRecord
  Public MustOverride Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, ParamArray keyValues() As KeyValuePair(Of String, Object)) As IGisData.ITable Implements IGisData.CreateTempTableFromNewRecord

  Public MustOverride Function CreateTempTableFromSelection(resultTab As String) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection

  Public MustOverride Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection
  Public MustOverride Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As IGis.TableType) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection

  Public MustOverride Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As IGisData.ITable Implements IGisData.CreateTempTableFromTable

  Public MustOverride Function CreateTempTableLink(sourceTab1 As String, sourceTab2 As String, linkCols() As IGisData.CreateTempTableLinkCols, resultTab As String) As IGisData.ITable Implements IGisData.CreateTempTableLink

  ''' <summary>
  ''' The export helpers take a list of table names. RemoveHiddenColumns is the shared helper for
  ''' stripping geometry and internal columns from the DataTables they yield.
  ''' </summary>
  Public MustOverride Function ExportData(lstTables As List(Of String)) As IEnumerable(Of DataTable) Implements IGisData.ExportData

  Public MustOverride Function GetColumnFromTableFunctionTempValue(selTableName As String, baseTableName As String, fromSelTableName As String, fromBaseTableName As String, columnName As String, fkt As String, linkInfos() As ILink.LinkInfo) As Object Implements IGisData.GetColumnFromTableFunctionTempValue
  Public MustOverride Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String, fkt As String) As Object Implements IGisData.GetColumnFunctionTempValue
  Public MustOverride Function GetDataSet(lstTables As List(Of String)) As DataSet Implements IGisData.GetDataSet

  Public MustOverride ReadOnly Property KeyColName() As String Implements IGisData.KeyColName
    Public MustOverride ReadOnly Property Selection() As IGisData.ISelection Implements IGisData.Selection
    ''' <summary>
    ''' Looks up a table object by name. The second overload adds a schema, which
    ''' BaseTableInfo.NameSql later prefixes via HandleTableName.
    ''' </summary>
    Public MustOverride Function Table(name As String) As IGisData.ITable Implements IGisData.Table
  Public MustOverride Function Table(name As String, schema As String) As IGisData.ITable Implements IGisData.Table

  ''' <summary>
  ''' Closes the temporary tables the backend created through the CreateTempTable* family.
  ''' </summary>
  Public MustOverride Sub CloseTempTables() Implements IGisData.CloseTempTables

#End Region

  ''' <summary>
  ''' Strips internal, row-id and geometry columns from dt in place and returns the same instance,
  ''' so the caller's table is changed, not a copy. Passing removeMiPrinx True also drops the
  ''' "mi_prinx" column.
  ''' </summary>
  Public Shared Function RemoveHiddenColumns(dt As DataTable, Optional removeMiPrinx As Boolean = False) As DataTable
    ' ToList copies the shared array, so adding "mi_prinx" below never changes HiddenColumns for
    ' other callers. A column is removed when its name is in this list, when it ends with a
    ' HiddenColumnsEnd suffix, or when its .NET type name is a geometry type name.
    Dim lstHiddenColumns As List(Of String) = HiddenColumns.ToList
    If removeMiPrinx Then
      lstHiddenColumns.Add("mi_prinx")
    End If

    '「Collection was modified」を回避
    For Each col As DataColumn In dt.Columns.Cast(Of Object).Where(Function(c) DirectCast(c, DataColumn).ColumnName.IsIn(lstHiddenColumns) OrElse
                                                                            DirectCast(c, DataColumn).ColumnName.EndsWithIC(HiddenColumnsEnd) OrElse
                                                                            DirectCast(c, DataColumn).DataType.ToString().IsIn(Contracts.Data.DataTypeNames.GeometryTypeFullNames)).ToList
      ' A column that belongs to the primary key cannot be removed while the key constraint
      ' exists. The whole key is cleared, not just that column, so a table whose key included a
      ' hidden column comes back with no primary key at all.
      If dt.PrimaryKey.Contains(col) Then
        dt.PrimaryKey = Nothing
      End If
      dt.Columns.Remove(col)
    Next

    Return dt
  End Function

#Region " Protected Overridables "

  ''' <summary>
  ''' Builds the SQL table reference from an optional schema. For example, schema "gis" and "roads"
  ''' give "gis.roads", while an empty schema gives just "roads". Backends override this to add
  ''' quoting.
  ''' </summary>
  Protected Overridable Function HandleTableName(schema As String, tableName As String) As String
    If schema.IsNotEmpty Then
      Return $"{schema}.{tableName}"
    Else
      Return tableName
    End If
  End Function

  ''' <summary>
  ''' Identity hook. Backends override it to quote or case-fold column names, and every
  ''' BaseColumnInfo.NameSql and FullNameSql picks up the change.
  ''' </summary>
  Protected Overridable Function HandleColumnName(colName As String) As String
    Return colName
  End Function

  ''' <summary>
  ''' Identity hook for adjusting an ORDER BY fragment before a backend uses it.
  ''' </summary>
  Protected Overridable Function HandleOrderBy(orderBy As String) As String
    Return orderBy
  End Function

  ''' <summary>
  ''' Default SQL function text: the enum member's name applied to the first argument. For example,
  ''' DbExpression.Len with "name" gives "Len(name)". Any further arguments are ignored, and an
  ''' empty argument array raises IndexOutOfRangeException.
  ''' </summary>
  Protected Overridable Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments As String()) As String
    Return $"{expression}({arguments(0)})"
  End Function

#End Region

#Region " Virtual legacy "
  'NOTE: For the interface implementation the baseTable parameter is omitted

  Public Overridable Function Execute(command As String, baseTable As String, Optional showErrMsg As Boolean = True) As Boolean Implements IGisData.Execute
    ' The baseTable argument is discarded; the call goes to the backend's two-argument Execute.
    Return Execute(command, showErrMsg)
  End Function

  Public Overridable Function ExecuteScalar(command As String, baseTable As String, Optional showErrMsg As Boolean = True) As String Implements IGisData.ExecuteScalar
    ' Same forwarding as Execute: baseTable is not used, and the backend's ExecuteScalar does the
    ' work.
    Return ExecuteScalar(command, showErrMsg)
  End Function

  Public Overridable Function CreateSelectionMiFromTable(tableName As String, baseTableName As String) As Boolean Implements IGisData.CreateSelectionMiFromTable
    ' Both CreateSelectionMiFromTable overloads throw in the base class, so a backend that is
    ' asked to support them must override them.
    Throw New NotImplementedException()
  End Function

  Public Overridable Function CreateSelectionMiFromTable(tableName As String, keyCol As String, indList As ArrayList) As Boolean Implements IGisData.CreateSelectionMiFromTable
    Throw New NotImplementedException()
  End Function

  Public Overridable Function CreateTempTableFromSelection(resultTab As String, selectionName As String) As IGisData.ITable Implements IGisData.CreateTempTableFromSelection
    ' Throws unless overridden. The other CreateTempTableFromSelection overloads are MustOverride,
    ' so a backend always provides those.
    Throw New NotImplementedException("CreateTempTableFromSelection")
  End Function

  ''' <summary>
  ''' Both CreateTempTableFromDataTable overloads and CreateTableFromDataTable throw until a backend
  ''' overrides them.
  ''' </summary>
  Public Overridable Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable) As IGisData.ITable Implements IGisData.CreateTempTableFromDataTable
    Throw New NotImplementedException("CreateTempTableFromDataTable")
  End Function

  Public Overridable Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable, intermediateTab As String) As IGisData.ITable Implements IGisData.CreateTempTableFromDataTable
    Throw New NotImplementedException("CreateTempTableFromDataTable")
  End Function

  Public Overridable Function CreateTableFromDataTable(resultTab As String, resultTabDt As DataTable) As IGisData.ITable Implements IGisData.CreateTableFromDataTable
    Throw New NotImplementedException()
  End Function

#Region " Temp./Hidden Selection "

  ''' <summary>
  ''' Does nothing in the base class, so calling it on a backend that does not override it has no
  ''' effect.
  ''' </summary>
  Public Overridable Sub CopySelection() Implements IGisData.CopySelection

  End Sub

#End Region

#End Region

#Region "BaseSelectionInfo"

  ''' <summary>
  ''' Abstract base for the selection object returned by Selection. It is Protected, so only
  ''' BaseDataGis and its derived classes can subclass it. Only CopyObjectIntoTable has a body, and
  ''' that body throws.
  ''' </summary>
  <Serializable>
  Protected MustInherit Class BaseSelectionInfo
    Implements IGisData.ISelection

    Public MustOverride ReadOnly Property BaseTableName() As String Implements IGisData.ISelection.BaseTableName
    Public MustOverride ReadOnly Property FirstRowHasObject() As Boolean Implements IGisData.ISelection.FirstRowHasObject
    Public MustOverride ReadOnly Property Name() As String Implements IGisData.ISelection.Name
    Public MustOverride ReadOnly Property RowCount() As Integer Implements IGisData.ISelection.RowCount

    Public MustOverride ReadOnly Property BaseTableType() As IGis.TableType Implements IGisData.ISelection.BaseTableType
    Public MustOverride ReadOnly Property Data() As DataTable Implements IGisData.ISelection.Data
    Public MustOverride ReadOnly Property Data(colList As List(Of String)) As DataTable Implements IGisData.ISelection.Data

    ''' <summary>
    ''' Points the selection at a base table of the given type. The second overload also names the
    ''' selection.
    ''' </summary>
    Public MustOverride Sub [Set](tableType As IGis.TableType, baseTblName As String) Implements IGisData.ISelection.Set
    Public MustOverride Sub [Set](tableType As IGis.TableType, baseTblName As String, selectionName As String) Implements IGisData.ISelection.Set
    Public MustOverride Sub Close() Implements IGisData.ISelection.Close

#Region " ISelectionX "
    Public Overridable Sub CopyObjectIntoTable(tableName As String, selectNewRecord As Boolean) Implements IGisData.ISelection.CopyObjectIntoTable
      Throw New NotImplementedException("CopyObjectIntoTable")
    End Sub
#End Region

  End Class

#End Region

#Region "BaseTableInfo"

  ''' <summary>
  ''' Abstract base for a table handle. It holds the owning backend and supplies naming, column-list
  ''' helpers and overload forwarding. The data-bearing members are left to derived classes.
  ''' </summary>
  Public MustInherit Class BaseTableInfo
    Implements IGisData.ITable

#Region " Variables "

    ''' <summary>
    ''' Typed as IGisData but always assigned from a BaseDataGis by the constructor. NameSql and
    ''' BaseTable rely on that when they DirectCast it back.
    ''' </summary>
    Private _DataGis As IGisData
    ''' <summary>
    ''' These private fields are only read in this class and never set after initialisation. The
    ''' base getters therefore return these defaults (Nothing, False), and a backend needing real
    ''' values overrides the Overridable properties.
    ''' </summary>
    Private _FileName As String = Nothing
    Private _FilePath As String = Nothing
    Private _HasChanged As Boolean = False
    Private _HasDeletedRows As Boolean = False
    Private _ReadOnly As Boolean = False
    ''' <summary>
    ''' Protected so derived tables can set it. Left empty, NameSql yields the bare UserTableName.
    ''' </summary>
    Protected _Schema As String = String.Empty

#End Region

#Region "Interface ITable"

    ''' <summary>
    ''' Accepting only BaseDataGis, not any IGisData, guarantees that the DirectCast calls in
    ''' NameSql and BaseTable cannot fail.
    ''' </summary>
    Public Sub New(dataGis As BaseDataGis)
      _DataGis = dataGis
    End Sub

    Public ReadOnly Property DataGis() As IGisData Implements IGisData.ITable.DataGis
      Get
        Return _DataGis
      End Get
    End Property

    Public ReadOnly Property GisId As Integer Implements IGisData.ITable.GisId
      Get
        ' Not stored per table; read through the owning backend on each call.
        Return DataGis.GisId
      End Get
    End Property

    ''' <summary>
    ''' Check Filenames; e.g. Selection_4 => Selection
    ''' </summary>
    Protected Function CheckName(s As String, sessionId As String) As String
      If s.IsEmpty Then
        Return ""
      Else
        Return If(s.EndsWithIC(New String() {sessionId}), Regex.Replace(s, String.Format("_{0}$", Regex.Escape(sessionId)), "", RegexOptions.IgnoreCase), s)
      End If
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of 1-based column numbers into a ";"-separated list of column
    ''' names. Empty entries, repeats and columns whose Exists is False are skipped. With columns A,
    ''' B, C, input "1,3,,1" gives "A;C". An entry that is not a number makes Integer.Parse throw.
    ''' </summary>
    Public Function GetCleanedColumnList(columnList As String) As String Implements IGisData.ITable.GetCleanedColumnList
      Dim lst = New List(Of Integer)
      Dim result As String = ""
      For Each idx As String In columnList.Split(","c)
        If Not idx.Trim().IsEmpty Then ' Keine leeren Strings zulassen ("1,2,,,")
          ' Converts from the caller's 1-based numbering to the 0-based index that Column expects,
          ' so "1" maps to Column(0).
          Dim i = Integer.Parse(idx) - 1
          If Not lst.Contains(i) AndAlso Column(i).Exists Then
            lst.Add(i)
            result &= ";" & Column(i).Name
          End If
        End If
      Next

      ' Each name was added with a leading ";", so the first character is dropped. When nothing
      ' matched, result stays "" and is returned as is.
      If result.Length > 0 Then
        result = result.Remove(0, 1)
      End If
      Return result
    End Function

    Public MustOverride Sub Close() Implements IGisData.ITable.Close
    ''' <summary>
    ''' Column lookup by 0-based index or by name. GetCleanedColumnList and GetMaxSortGroupColumns
    ''' both depend on these derived implementations.
    ''' </summary>
    Public MustOverride Function Column(index As Integer) As IGisData.ITable.IColumn Implements IGisData.ITable.Column
    Public MustOverride Function Column(colName As String) As IGisData.ITable.IColumn Implements IGisData.ITable.Column
    Public MustOverride ReadOnly Property Columns() As IGisData.ITable.IColumns Implements IGisData.ITable.Columns
    Public MustOverride ReadOnly Property PrimaryKeyColumns() As List(Of IGisData.ITable.IColumn) Implements IGisData.ITable.PrimaryKeyColumns
    Public MustOverride ReadOnly Property PrimaryKeyColumn() As String Implements IGisData.ITable.PrimaryKeyColumn
    Public MustOverride ReadOnly Property CoordSysString() As String Implements IGisData.ITable.CoordSysString
    Public MustOverride Sub DeleteAllRows() Implements IGisData.ITable.DeleteAllRows
    Public MustOverride Sub Drop() Implements IGisData.ITable.Drop
    Public MustOverride Sub Export2Mdb(mdbFileName As String, tblName As String) Implements IGisData.ITable.Export2Mdb
    Public MustOverride Function GetDataTable() As DataTable Implements IGisData.ITable.GetDataTable
    Public MustOverride Function GetDataTable(colList As List(Of String)) As DataTable Implements IGisData.ITable.GetDataTable
    Public MustOverride Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable Implements IGisData.ITable.GetDataTable
    ''' <summary>
    ''' The row-range overloads take start and end row ids. The ParamArray wrappers further down
    ''' forward to the list-based versions here.
    ''' </summary>
    Public MustOverride Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable Implements IGisData.ITable.GetDataTable
    Public MustOverride Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable Implements IGisData.ITable.GetDataTable
    Public MustOverride Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable Implements IGisData.ITable.GetDataTable
    Public MustOverride Function GetRawValue(colName As String, index As Integer) As Object Implements IGisData.ITable.GetRawValue
    Public MustOverride ReadOnly Property Mappable() As Boolean Implements IGisData.ITable.Mappable
    Public MustOverride ReadOnly Property Name() As String Implements IGisData.ITable.Name
    Public MustOverride ReadOnly Property Open() As Boolean Implements IGisData.ITable.Open
    Public MustOverride Function TableExists(params As IGisData.ITable.TableParams) As Boolean Implements IGisData.ITable.TableExists
    Public MustOverride ReadOnly Property Rows() As IGisData.ITable.IRows Implements IGisData.ITable.Rows
    Public MustOverride Sub SaveDataTable(dt As DataTable) Implements IGisData.ITable.SaveDataTable
    Public MustOverride Sub SaveAsAccess(mdbFile As String, tabFile As String) Implements IGisData.ITable.SaveAsAccess
    Public MustOverride ReadOnly Property Temporary() As Boolean Implements IGisData.ITable.Temporary
    Public MustOverride ReadOnly Property UserTableName() As String Implements IGisData.ITable.UserTableName
    Public MustOverride Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean Implements IGisData.ITable.Execute
    Public MustOverride Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String Implements IGisData.ITable.ExecuteScalar
    Public MustOverride ReadOnly Property TableType() As IGis.TableType Implements IGisData.ITable.TableType

    Public MustOverride Function HandleQuotes(val As String) As String Implements IGisData.ITable.HandleQuotes

    Public MustOverride Function ReplaceQuotes(sql As String) As String Implements IGisData.ITable.ReplaceQuotes

    Public MustOverride Function GetExpression(expression As IGisData.DbExpression, ParamArray arguments() As String) As String Implements IGisData.ITable.GetExpression

    ''' <summary>
    ''' All four Commit overloads are empty in the base class, so committing a table from a backend
    ''' that does not override them is a no-op.
    ''' </summary>
    Public Overridable Sub Commit() Implements IGisData.ITable.Commit
    End Sub

    Public Overridable Sub Commit(path As String) Implements IGisData.ITable.Commit
    End Sub

    Public Overridable Sub Commit(path As String, type As String) Implements IGisData.ITable.Commit
    End Sub

    Public Overridable Sub Commit(interactive As Boolean, commitAutomatic As IGisData.ITable.CommitAutomatic, convertObjects As IGisData.ITable.ConvertObjects) Implements IGisData.ITable.Commit
    End Sub

#Region " ISelection - Not Implemented "

    ''' <summary>
    ''' These members throw NotImplementedException in the base class; a backend must override them
    ''' before callers can rely on them.
    ''' </summary>
    Public Overridable ReadOnly Property CoordSysEpsgCode() As Integer Implements IGisData.ITable.CoordSysEpsgCode
      Get
        Throw New NotImplementedException("CoordSysEpsgCode")
      End Get
    End Property

    Public Overridable Sub ExportCsv(csvFileName As String) Implements IGisData.ITable.ExportCsv
      Throw New NotImplementedException("TableInfo.ExportCSV(csvFileName)")
    End Sub

    Public Overridable Function ToXml(columnNames As List(Of String)) As Xml.Linq.XElement Implements IGisData.ITable.ToXml
      Throw New NotImplementedException("TableInfo.ToXml(columnNames)")
    End Function

    Public Overridable Function ToDataTable(columnNames As List(Of String)) As DataTable Implements IGisData.ITable.ToDataTable
      Throw New NotImplementedException("TableInfo.ToDataTable(columnNames)")
    End Function

#End Region

    ''' <summary>
    ''' Returns the private _FileName, which this class never assigns, so the result is Nothing
    ''' unless overridden.
    ''' </summary>
    Public Overridable ReadOnly Property FileName As String Implements IGisData.ITable.FileName
      Get
        Return _FileName
      End Get
    End Property

    Public Overridable ReadOnly Property FilePath As String Implements IGisData.ITable.FilePath
      Get
        Return _FilePath
      End Get
    End Property

    ''' <summary>
    ''' Lets callers pass column names inline. The array is copied into a list and handed to the
    ''' abstract list overload.
    ''' </summary>
    Public Function GetDataTable(ParamArray colList As String()) As DataTable Implements IGisData.ITable.GetDataTable
      Return GetDataTable(colList.ToList)
    End Function

    ''' <summary>
    ''' Same as the ParamArray overload above, with a row-id range added.
    ''' </summary>
    Public Function GetDataTable(startRowId As Integer, endRowId As Integer, ParamArray colList As String()) As DataTable Implements IGisData.ITable.GetDataTable
      Return GetDataTable(startRowId, endRowId, colList.ToList)
    End Function

    ''' <summary>
    ''' Picks, in order, up to the first five source columns to sort or group by. Geometry columns
    ''' are skipped, and picking stops at the first column that would push the summed Width over
    ''' 254. With widths 100, 100 and 60, the first two are taken (200), and the third would make
    ''' 260, so the loop ends. A later narrower column is not tried.
    ''' </summary>
    Public Overridable Function GetMaxSortGroupColumns(sourceCols As List(Of String)) As List(Of String) Implements IGisData.ITable.GetMaxSortGroupColumns
      Dim lst As New List(Of String)
      Dim maxWidth As Integer = 0
      ' Max. 5 Columns abprüfen
      For Each colname In sourceCols.Take(5)
        Dim col As IGisData.ITable.IColumn = Column(colname)

        ' Geometry columns add no width and are not returned, but they still count toward the five
        ' columns examined.
        If Not {IGisData.ITable.IColumn.ColDataType.Geometry}.Contains(col.DataTyp) Then
          Dim colW = col.Width
          If maxWidth + colW > 254 Then
            Exit For
          Else
            lst.Add(colname)
            maxWidth += colW
          End If
        End If
      Next
      Return lst
    End Function

    Public Overridable ReadOnly Property HasChanged() As Boolean Implements IGisData.ITable.HasChanged
      Get
        Return _HasChanged
      End Get
    End Property

    Public Overridable ReadOnly Property HasDeletedRows() As Boolean Implements IGisData.ITable.HasDeletedRows
      Get
        Return _HasDeletedRows
      End Get
    End Property

    Public Overridable ReadOnly Property NameSql() As String Implements IGisData.ITable.NameSql
      Get
        ' Delegates to the owning backend's HandleTableName, using Schema and UserTableName (not
        ' Name). For example, schema "gis" gives "gis.<UserTableName>" under the default hook.
        Return DirectCast(DataGis, BaseDataGis).HandleTableName(Schema, UserTableName)
      End Get
    End Property

    ''' <summary>
    ''' Throws in the base class. The ITable overload below only unpacks UserTableName and Schema,
    ''' so it throws too unless this one is overridden.
    ''' </summary>
    Public Overridable Function MakeMappable(baseTableName As String, baseTableSchema As String) As Boolean Implements IGisData.ITable.MakeMappable
      Throw New NotImplementedException("MakeMappable")
    End Function

    Public Overridable Function MakeMappable(baseTbl As IGisData.ITable) As Boolean Implements IGisData.ITable.MakeMappable
      Return MakeMappable(baseTbl.UserTableName, baseTbl.Schema)
    End Function

    Public Overridable Function RemoveMappable() As Boolean Implements IGisData.ITable.RemoveMappable
      Throw New NotImplementedException("RemoveMappable")
    End Function

    Public Overridable Function OpenTable(params As IGisData.ITable.TableParams) As Boolean Implements IGisData.ITable.OpenTable
      Throw New NotImplementedException("OpenTable")
    End Function

    ''' <summary>
    ''' Convenience overload that opens the table without hiding it.
    ''' </summary>
    Public Function OpenTable(tblPath As String, autoAddMap As Boolean, isTemporary As Boolean) As Boolean Implements IGisData.ITable.OpenTable
      Return OpenTable(tblPath, autoAddMap, isTemporary, False)
    End Function

    ''' <summary>
    ''' Packs the flags into TableParams, always with ReadOnly False, and calls the params overload.
    ''' That overload throws in the base class, so all three OpenTable overloads need a backend
    ''' override.
    ''' </summary>
    Public Function OpenTable(tblPath As String, autoAddMap As Boolean, isTemporary As Boolean, hide As Boolean) As Boolean Implements IGisData.ITable.OpenTable
      Dim params As New IGisData.ITable.TableParams With {
          .Path = tblPath,
          .AddMap = autoAddMap,
          .AddToTempTabListe = isTemporary,
          .Hide = hide,
          .ReadOnly = False}
      Return OpenTable(params)
    End Function

    ''' <summary>
    ''' Returns the private _ReadOnly, which is never set here, so it is False unless a backend
    ''' overrides the property.
    ''' </summary>
    Public Overridable ReadOnly Property [ReadOnly]() As Boolean Implements IGisData.ITable.ReadOnly
      Get
        Return _ReadOnly
      End Get
    End Property

    ''' <summary>
    ''' No-op in the base class; backends that cache data override it to reload.
    ''' </summary>
    Public Overridable Sub Refresh() Implements IGisData.ITable.Refresh
    End Sub

    Public Overridable Sub Rollback() Implements IGisData.ITable.Rollback
      ' No Roll back here
    End Sub

    Public Overridable Function SaveAsDbmsTable(baseTableName As String, destinationTableName As String, dbmsId As Integer, ByRef message As String) As Boolean Implements IGisData.ITable.SaveAsDbmsTable
      Throw New NotImplementedException("SaveAsDbmsTable")
    End Function

    ''' <summary>
    ''' Extra overload with a connection id that is not bound to the interface, so it is reachable
    ''' only through this class type.
    ''' </summary>
    Public Overridable Function SaveAsDbmsTable(baseTableName As String, destinationTableName As String, dbmsId As Integer, dbmsConnId As Integer, ByRef message As String) As Boolean
      Throw New NotImplementedException("SaveAsDbmsTable")
    End Function

    Public Overridable Function SaveAsDbmsTable(tableParams As IGisData.ITable.TableParams, ByRef message As String) As Boolean Implements IGisData.ITable.SaveAsDbmsTable
      Throw New NotImplementedException("SaveAsDbmsTable")
    End Function

    Public Overridable Function SetTable(setting As IGisData.TableSet, setOn As Boolean) As Boolean Implements IGisData.ITable.SetTable
      Throw New NotImplementedException("SetTable")
    End Function

    ''' <summary>
    ''' Returns _Schema, which is empty by default. It feeds NameSql and MakeMappable(baseTbl).
    ''' </summary>
    Public Overridable ReadOnly Property Schema As String Implements IGisData.ITable.Schema
      Get
        Return _Schema
      End Get
    End Property

    Public Overridable ReadOnly Property BaseTable() As IGisData.ITable Implements IGisData.ITable.BaseTable
      Get
        ' Resolves this table's base table through the shared TableManager. The lookup key is
        ' Name, not NameSql or UserTableName.
        Return DirectCast(DataGis, BaseDataGis).TableManager.GetBaseTableInternal(Name)
      End Get
    End Property

    Public Overridable Function RunUpdateCommand(cmd As String, commit As Boolean) As Boolean Implements IGisData.ITable.RunUpdateCommand
      Throw New NotImplementedException()
    End Function

    Public Overridable Sub UpdateTableObjectWithFirstSelTabObject(selectionTableName As String) Implements IGisData.ITable.UpdateTableObjectWithFirstSelTabObject
      Throw New NotImplementedException()
    End Sub

#Region "BaseColumnInfo"

    ''' <summary>
    ''' Abstract base for a column handle. It keeps both the owning table and the backend, so SQL
    ''' names come from the backend's HandleColumnName and queries run through the table's
    ''' ExecuteScalar.
    ''' </summary>
    Public MustInherit Class BaseColumnInfo
      Implements IGisData.ITable.IColumn

#Region " Variables "

      Protected ReadOnly BaseDataGis As BaseDataGis
      Protected ReadOnly BaseTableInfo As BaseTableInfo

#End Region

      ''' <summary>
      ''' The table and the backend are fixed at construction. Table, NameSql and the SQL helpers
      ''' below all read them without null checks.
      ''' </summary>
      Public Sub New(table As BaseTableInfo, dataGis As BaseDataGis)
        BaseDataGis = dataGis
        BaseTableInfo = table
      End Sub

#Region "Interface IColumn"

      Public MustOverride ReadOnly Property Caption() As String Implements IGisData.ITable.IColumn.Caption
      Public MustOverride ReadOnly Property DataTyp() As IGisData.ITable.IColumn.ColDataType Implements IGisData.ITable.IColumn.DataTyp
      Public MustOverride ReadOnly Property DecPlaces() As Integer Implements IGisData.ITable.IColumn.DecPlaces

      ''' <summary>
      ''' The four ExecuteScalarAggregate* members run the same kind of aggregate and differ only in
      ''' result type.
      ''' </summary>
      Public MustOverride Function ExecuteScalarAggregateDouble(funktion As IGisData.ITable.IColumn.AggregateFunction) As Double Implements IGisData.ITable.IColumn.ExecuteScalarAggregateDouble

      Public MustOverride Function ExecuteScalarAggregateInteger(funktion As IGisData.ITable.IColumn.AggregateFunction) As Integer Implements IGisData.ITable.IColumn.ExecuteScalarAggregateInteger

      Public MustOverride Function ExecuteScalarAggregateLong(funktion As IGisData.ITable.IColumn.AggregateFunction) As Long Implements IGisData.ITable.IColumn.ExecuteScalarAggregateLong

      Public MustOverride Function ExecuteScalarAggregateString(funktion As IGisData.ITable.IColumn.AggregateFunction) As String Implements IGisData.ITable.IColumn.ExecuteScalarAggregateString

      Public MustOverride ReadOnly Property Exists() As Boolean Implements IGisData.ITable.IColumn.Exists

      Public MustOverride Function GetAutoValue() As String Implements IGisData.ITable.IColumn.GetAutoValue
      Public MustOverride Function GetValueList() As ArrayList Implements IGisData.ITable.IColumn.GetValueList
      Public MustOverride Function GetMaxValue() As String Implements IGisData.ITable.IColumn.GetMaxValue
      Public MustOverride Function GetMinValue() As String Implements IGisData.ITable.IColumn.GetMinValue

      Public ReadOnly Property Table() As IGisData.ITable Implements IGisData.ITable.IColumn.Table
        Get
          Return BaseTableInfo
        End Get
      End Property

      Public MustOverride ReadOnly Property Index() As Integer Implements IGisData.ITable.IColumn.Index
      Public MustOverride ReadOnly Property IsIndexed() As Boolean Implements IGisData.ITable.IColumn.IsIndexed
      Public MustOverride ReadOnly Property Name() As String Implements IGisData.ITable.IColumn.Name
      Public MustOverride Function PrepareFunctionValue(fkt As String) As String Implements IGisData.ITable.IColumn.PrepareFunctionValue
      Public MustOverride Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo) As String Implements IGisData.ITable.IColumn.PrepareFunctionValue
      Public MustOverride Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo, [dynamic] As Boolean) As String Implements IGisData.ITable.IColumn.PrepareFunctionValue
      Public MustOverride Sub UpdateWithFunction(fkt As String) Implements IGisData.ITable.IColumn.UpdateWithFunction
      Public MustOverride Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo) Implements IGisData.ITable.IColumn.UpdateWithFunction
      Public MustOverride Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo, [dynamic] As Boolean) Implements IGisData.ITable.IColumn.UpdateWithFunction
      Public MustOverride Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos() As ILink.LinkInfo) Implements IGisData.ITable.IColumn.UpdateWithTableColumn
      Public MustOverride Sub UpdateWithValue(value As String) Implements IGisData.ITable.IColumn.UpdateWithValue
      Public MustOverride ReadOnly Property Width() As Integer Implements IGisData.ITable.IColumn.Width

#End Region

      ''' <summary>
      ''' Routes the plain column name through the backend's HandleColumnName, so quoting rules stay
      ''' in one place per backend.
      ''' </summary>
      Public Overridable ReadOnly Property NameSql() As String Implements IGisData.ITable.IColumn.NameSql
        Get
          Return BaseDataGis.HandleColumnName(Name)
        End Get
      End Property

      ''' <summary>
      ''' Qualifies the column with the table's SQL name. For example, table NameSql "gis.roads" and
      ''' column NameSql "name" give "gis.roads.name".
      ''' </summary>
      Public Overridable ReadOnly Property FullNameSql() As String Implements IGisData.ITable.IColumn.FullNameSql
        Get
          Return $"{Table.NameSql}.{NameSql}"
        End Get
      End Property

      ''' <summary>
      ''' Runs a single query of the form SELECT Max(Len(col)) FROM table, but spelled through the
      ''' table's own GetExpression, so each backend supplies its own function names. The scalar
      ''' text is then converted to an integer.
      ''' </summary>
      Public Overridable ReadOnly Property MaxDataLength As Integer Implements IGisData.ITable.IColumn.MaxDataLength
        'Get Maxvalue length
        Get
          Return Table.ExecuteScalar($"SELECT {Table.GetExpression(IGisData.DbExpression.Max, Table.GetExpression(IGisData.DbExpression.Len, NameSql))} FROM {Table.NameSql}").ConvertToInt()
        End Get
      End Property

      ''' <summary>
      ''' Queries the column value whose length equals len and returns whatever the table's
      ''' ExecuteScalar yields for that query. len is written into the SQL as an integer literal.
      ''' </summary>
      Public Overridable Function GetDataWithLength(len As Integer) As String Implements IGisData.ITable.IColumn.GetDataWithLength
        Return Table.ExecuteScalar($"SELECT {NameSql} FROM {Table.NameSql} WHERE {Table.GetExpression(IGisData.DbExpression.Len, NameSql)} = {len}")
      End Function

      ''' <summary>
      ''' Maps a .NET full type name to the column data-type enum. All integer widths, including
      ''' Byte, map to Integer, and Guid maps to String. Types not listed, such as "System.Single",
      ''' throw NotImplementedException unless their lower-cased name is a geometry type name.
      ''' </summary>
      Protected Function GetColDataTypeMapping(dataType As String) As IGisData.ITable.IColumn.ColDataType
        Select Case dataType
          Case GetType(Int16).FullName, GetType(Int32).FullName, GetType(Int64).FullName, GetType(Byte).FullName
            Return IGisData.ITable.IColumn.ColDataType.Integer
          Case GetType(String).FullName
            Return IGisData.ITable.IColumn.ColDataType.String
          Case GetType(Double).FullName
            Return IGisData.ITable.IColumn.ColDataType.Double
          Case GetType(Decimal).FullName
            Return IGisData.ITable.IColumn.ColDataType.Decimal
          Case GetType(DateTime).FullName
            Return IGisData.ITable.IColumn.ColDataType.DateTime
          Case GetType(Boolean).FullName
            Return IGisData.ITable.IColumn.ColDataType.Boolean
          Case GetType(Guid).FullName
            Return IGisData.ITable.IColumn.ColDataType.String
          Case Else
            ' The name is lower-cased before the lookup, so geometry type names are matched in
            ' lower case.
            If Contracts.Data.DataTypeNames.GeometryTypeFullNames.Contains(dataType.ToLower()) Then
              Return IGisData.ITable.IColumn.ColDataType.Geometry
            End If
            Throw New NotImplementedException($"{dataType.Highlight} nicht implementiert!")
        End Select
      End Function

    End Class

    ''' <summary>
    ''' Abstract base for a table's column collection. The Protected constructor means only derived
    ''' classes can create one.
    ''' </summary>
    Protected MustInherit Class BaseColumnsInfo
      Implements IGisData.ITable.IColumns

#Region " Variables "

      Protected Sub New()
      End Sub

#End Region

#Region "Interface IColumns"

      ''' <summary>
      ''' Adds a column of the given type, width and decimal places. showMsg controls whether the
      ''' backend reports problems to the user.
      ''' </summary>
      Public MustOverride Sub Add(colName As String, dataType As IGisData.ITable.IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean) Implements IGisData.ITable.IColumns.Add
      Public MustOverride ReadOnly Property Count() As Integer Implements IGisData.ITable.IColumns.Count
      Public MustOverride Function GetList() As List(Of String) Implements IGisData.ITable.IColumns.GetList

#End Region

    End Class

#End Region

#Region "BaseRowsInfo"

    ''' <summary>
    ''' Abstract base for a table's row collection. It exposes the owning table, the row count and
    ''' adding a row, optionally selecting the new record.
    ''' </summary>
    Public MustInherit Class BaseRowsInfo
      Implements IGisData.ITable.IRows

      Public MustOverride ReadOnly Property Table() As IGisData.ITable Implements IGisData.ITable.IRows.Table
      Public MustOverride ReadOnly Property Count() As Integer Implements IGisData.ITable.IRows.Count
      Public MustOverride Sub Add(selectNewRecord As Boolean) Implements IGisData.ITable.IRows.Add

#Region " IRowsX - Not Implemented "

      ''' <summary>
      ''' Protected constructor, so row collections are created only by derived backend classes.
      ''' </summary>
      Protected Sub New()
      End Sub

#End Region

    End Class

#End Region

#End Region

  End Class

#End Region

End Class
