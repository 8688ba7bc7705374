' Routes table, selection and command calls across several data backends that are registered in
' TableManager, with MiDataGis as the MapInfo.Data backend to which cross-backend work is often
' handed. Most CreateTempTable variants find the backend that owns the source's base table, let it
' build the result, and on success register resultTab in TableManager under a parent name, so
' later lookups on resultTab reach the same backend. When a link joins tables on different
' backends, intermediate tables are staged: selections are opened in MiDataGis, or copied through
' a DataTable into the NachTab backend, and the link is then run again there. The nested
' TableInfo, ColumnInfo, ColumnsInfo and RowsInfo classes hold only names and resolve the real
' table through TableManager when used. SelectionInfo picks the selection of the backend that
' matches the stored base table type. A constructor must run first, because it writes the shared
' session id and registers MiDataGis.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.IGis
' (VB imports no interface: its nested types the file uses are imported by alias)
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable
Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung
Imports CynoDor.Project.Contracts
Imports CynoDor.Contracts
Imports CynoDor.Extensions
Imports CynoDor.Resources.Resources

Namespace Mix
''' <summary>
''' Holds the shared state that every nested wrapper reaches through its Data reference. That state
''' is the selection wrapper, MiDataGis and the multi-join counter.
''' </summary>
Public Class Data

    Inherits CynoDor.Gis.BaseDataGis

#Region "Fields"
    ''' <summary>
    ''' The field initializer passes Me before the constructor has assigned _MiDataGis. This works
    ''' because SelectionInfo only stores the reference and resolves the real selection on each
    ''' access.
    ''' </summary>
    Private _Selection As IGisData.ISelection = New SelectionInfo(Me)
    Private _MiDataGis As MapInfo.Data
    ''' <summary>
    ''' Numbers the intermediate TmpMultiJoin tables. CreateTempTableMultijoin writes the counter
    ''' back after each chain, so the next chain continues from the last number and does not reuse
    ''' names.
    ''' </summary>
    Private _MultiJoinId As Integer = 0
#End Region

#Region "Properties"
    ''' <summary>
    ''' Reads the value that the constructors store in Globals.Info. Every instance therefore sees
    ''' the session id set last. It is appended to table names in FormatUserTableName, matched in
    ''' CloseTempTables and TableInfo.OpenTable, and substituted for %SESSIONID%.
    ''' </summary>
    Public ReadOnly Property SessionId() As String
        Get
            Return Globals.Info.SessionId
        End Get
    End Property

    Public Overrides ReadOnly Property KeyColName() As String
        Get
            ' Comes entirely from MiDataGis, whatever backend a given table lives on.
            Return MiDataGis.KeyColName
        End Get
    End Property

    Public Overrides ReadOnly Property Selection() As IGisData.ISelection
        Get
            Return _Selection
        End Get
    End Property

    Public ReadOnly Property MiDataGis() As MapInfo.Data
        Get
            Return _MiDataGis
        End Get
    End Property

    Private Property MultiJoinId() As Integer
        Get
            Return _MultiJoinId
        End Get
        Set(value As Integer)
            _MultiJoinId = value
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Stores the session id globally and registers miDataGis with TableManager. No base tables are
    ''' registered here, so table lookups by name only succeed once tables are added by later calls
    ''' such as OpenTable or the link methods.
    ''' </summary>
    Public Sub New(ByVal miDataGis As MapInfo.Data, ByVal sessionId As String)
        _MiDataGis = miDataGis
        Globals.Info.SessionId = sessionId
        TableManager.AddGis(miDataGis)
    End Sub

    ''' <summary>
    ''' Does the same as the other constructor, then registers each passed TableInfo as a base table
    ''' in the order given. A tables value of Nothing is allowed and simply registers no tables.
    ''' </summary>
    Public Sub New(ByVal tables As IEnumerable(Of TableManager.TableInfo), ByVal miDataGis As MapInfo.Data, ByVal sessionId As String)
        _MiDataGis = miDataGis
        Globals.Info.SessionId = sessionId
        TableManager.AddGis(miDataGis)
        If Not tables Is Nothing Then
            For Each tbl As TableManager.TableInfo In tables
                TableManager.AddBaseTable(tbl)
            Next
        End If
    End Sub

#End Region

#Region "Private methods"
    ''' <summary>
    ''' The private lookups call TableManager with True as the second argument. Several public
    ''' methods below call TableManager directly with False instead.
    ''' </summary>
    Private Function GetBaseTableGis(ByVal tblName As String) As IGisData
        Return TableManager.GetBaseTableGis(tblName, True)
    End Function

    Private Function GetTempTableGis(ByVal tblName As String) As IGisData
        Return TableManager.GetTempTableGis(tblName)
    End Function

    Private Function GetBaseTable(ByVal tblName As String) As IGisData.ITable
        Return TableManager.GetBaseTable(tblName, True)
    End Function

    Private Function GetTempTable(ByVal tblName As String) As IGisData.ITable
        Return TableManager.GetTempTable(tblName)
    End Function

    ''' <summary>
    ''' Looks in the temp-table registry first and falls back to the base-table lookup only when
    ''' that result IsNull. TableInfo.SourceTable depends on this order, so a temp table hides a
    ''' base table of the same name.
    ''' </summary>
    Private Function GetTempOrBaseTable(tblName As String) As IGisData.ITable
        Dim localTable = TableManager.GetTempTable(tblName)
        If localTable.IsNull Then localTable = GetBaseTable(tblName)
        Return localTable
    End Function

#End Region

#Region "Public Methods"
    Public Overrides Function Table(ByVal name As String) As IGisData.ITable
        ' Passes an empty schema and so ends in TableMix like the two-argument overload.
        Return Table(name, "")
    End Function

    Public Overrides Function Table(ByVal name As String, ByVal schema As String) As IGisData.ITable
        Return TableMix(name, schema)
    End Function

    ''' <summary>
    ''' Returns a new wrapper on every call without touching any backend. A name that is not
    ''' registered only causes trouble when a member that needs SourceTable is used.
    ''' </summary>
    Public Function TableMix(ByVal name As String, Optional schema As String = "") As TableInfo
        Return New TableInfo(name, schema, Me)
    End Function

    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal sqlWhere As String) As IGisData.ITable
        ' Defaults fixQuotes to True, so callers of the three-argument form get the quote
        ' conversion for Db and View base tables.
        Return CreateTempTable(sourceTab, resultTab, sqlWhere, True)
    End Function

    ''' <summary>
    ''' fixQuotes turns double quotes in sqlWhere into single quotes (doubling the single quotes
    ''' inside), but only when the base table is a database table or a view. MapInfo queries keep
    ''' their double quotes.
    ''' </summary>
    Public Overloads Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal sqlWhere As String, ByVal fixQuotes As Boolean) As IGisData.ITable
        ' Resolves the base table of sourceTab first, so a temp table built from another temp
        ' table still reaches the backend of the original base table.
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim gisDataGis As IGisData = TableManager.GetBaseTableGis(baseTableName, False)
        ' Korrektur der Anführungszeichen für Attributabfrage
        If fixQuotes AndAlso {TableType.Db, TableType.View}.Contains(gisDataGis.Table(baseTableName).TableType) Then
            ' Order matters. Single quotes are doubled first and double quotes become single
            ' quotes second, otherwise the new quotes would be doubled too. Example: Name =
            ' "O'Neil" becomes Name = "O''Neil" and then Name = 'O''Neil'.
            sqlWhere = sqlWhere.Replace(Chr(39), "''").Replace(Chr(34), Chr(39))
        End If

        Dim tempTab = gisDataGis.CreateTempTable(sourceTab, resultTab, sqlWhere)
        ' Registers resultTab under baseTableName only when the backend returned a table.
        ' GetBaseTableName(resultTab) then yields the same base as sourceTab did.
        If tempTab.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal keyColumnName As String, ByVal keyValue As String, ByVal isEqual As Boolean) As IGisData.ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        ' The key-based filter passes keyValue and isEqual straight to the backend. No quote
        ' conversion is done here.
        Dim tempTab = GetBaseTableGis(baseTableName).CreateTempTable(sourceTab, resultTab, keyColumnName, keyValue, isEqual)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal index As Integer) As IGisData.ITable
        ' Unlike the other variants, the backend is found from sourceTab itself as a temp table,
        ' and resultTab is registered with sourceTab rather than its base name as parent.
        Dim tempTable = GetTempTableGis(sourceTab).CreateTempTable(sourceTab, resultTab, index)
        If tempTable.IsNotNull Then TableManager.Add(resultTab, sourceTab)
        Return tempTable
    End Function

    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos() As LinkInfo) As IGisData.ITable
        ' Leaves orderBy as Nothing and then passes an empty where through the four-argument
        ' overload.
        Return CreateTempTable(sourceTab, resultTab, linkInfos, Nothing)
    End Function

    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos() As LinkInfo, ByVal orderBy As String) As IGisData.ITable
        Return CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
    End Function

    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfos() As LinkInfo, ByVal where As String, ByVal orderBy As String) As IGisData.ITable
        ' Both checks run before any lookup, and each throws NullReferenceException with a
        ' resource message rather than ArgumentNullException.
        If (linkInfos.IsNull) Then Throw New NullReferenceException(ERR_0065)
        If (sourceTab.IsNull) Then Throw New NullReferenceException(ERR_0066)

        ' Example: with SessionId 42, a where of id = 'tmp%SESSIONID%' becomes id = 'tmp_42'. The
        ' replaced string is also what each multi-join step receives.
        where = where.Replace("%SESSIONID%", "_" & SessionId)

        ' Exactly one link is handled here. Any other length, including an empty array, goes to
        ' the chained multi-join, which for an empty array creates nothing and returns
        ' Table(resultTab).
        If (linkInfos.Length = 1) Then
            Dim linkInfo As LinkInfo = linkInfos.First
            Dim vonTable = TableManager.GetTempTable(linkInfo.VonTab)
            Dim nachTable = TableManager.GetTempTable(linkInfo.NachTab)
            ' The value from GetTableSchema for NachTab is used only as the Schema of the
            ' base-table registration made below for a cross-backend result.
            Dim baseTableName = TableManager.GetTableSchema(linkInfo.NachTab)

            Dim tempTable As IGisData.ITable
            ' Equal GisId values mean both ends share one backend, which then runs the link itself
            ' with the original linkInfos array.
            If (vonTable.GisId = nachTable.GisId) Then
                tempTable = vonTable.DataGis.CreateTempTable(sourceTab, resultTab, linkInfos, [where], orderBy)
            Else
                ' Across backends, the Verbindung value picks the strategy. Join uses key matching
                ' through CreateTempTableMixJoin, and every other value goes to
                ' CreateTempTableMixGraphical.
                If linkInfo.Verbindung = LinkVerbindung.Join Then
                    tempTable = CreateTempTableMixJoin(sourceTab, resultTab, linkInfo, [where], orderBy)
                Else
                    tempTable = CreateTempTableMixGraphical(sourceTab, resultTab, linkInfo, [where], orderBy)
                End If
                ' A cross-backend result is registered as a base table bound to NachTab's backend
                ' unless it already exists as a temp table. Without this, later lookups of
                ' resultTab would not find its backend.
                If tempTable.IsNotNull AndAlso Not TableManager.ContainsTempTable(resultTab) Then
                    TableManager.AddBaseTable(New TableManager.TableInfo() With {.Name = resultTab, .Schema = baseTableName, .DataGis = nachTable.DataGis})
                End If
            End If

            ' The result's parent is NachTab, so its base table name resolves through the link
            ' target, not through sourceTab.
            If tempTable.IsNotNull Then TableManager.Add(resultTab, linkInfo.NachTab)

            Return tempTable
        Else
            Return CreateTempTableMultijoin(sourceTab, resultTab, linkInfos, [where], [orderBy])
        End If
    End Function

    ''' <summary>
    ''' Turns n links into n single-link steps. Example with three links and MultiJoinId 5:
    ''' sourceTab to TmpMultiJoin6, TmpMultiJoin6 to TmpMultiJoin7, then TmpMultiJoin7 to resultTab.
    ''' MultiJoinId ends at 8.
    ''' </summary>
    Private Function CreateTempTableMultijoin(sourceTab As String, resultTab As String, linkInfos() As LinkInfo, where As String, orderBy As String) As IGisData.ITable
        Dim countId As Integer = 0
        Dim multiJoinId As Integer = Me.MultiJoinId
        Dim multiJoinTabs As New List(Of String)

        For Each linkInfo As LinkInfo In linkInfos
            countId += 1
            multiJoinId += 1

            Dim source As String
            Dim dest As String

            ' The first link reads from sourceTab. Every later link reads the table the previous
            ' step wrote, which is why the source name uses multiJoinId - 1.
            If (countId = 1 AndAlso linkInfos.Length > 1) Then
                source = sourceTab
                dest = TmpMultiJoin & multiJoinId
                multiJoinTabs.Add(dest)
            ElseIf (countId < linkInfos.Length) Then
                source = TmpMultiJoin & (multiJoinId - 1)
                dest = TmpMultiJoin & multiJoinId
                multiJoinTabs.Add(dest)
            Else
                source = TmpMultiJoin & (multiJoinId - 1)
                dest = resultTab
            End If

            ' Calls back into the public overload with linkInfo.ToNewArray(). Each step passes
            ' through the single-link code, including its cross-backend handling and registration,
            ' and gets the same where and orderBy.
            CreateTempTable(source, dest, linkInfo.ToNewArray(), where, orderBy)
        Next
        ' The counter is saved only after the whole loop. If a step throws, the numbers used so
        ' far are not recorded.
        Me.MultiJoinId = multiJoinId
        ' Returns a new wrapper for resultTab rather than the object produced by the last step.
        Return Table(resultTab)
    End Function

    Private Function CreateTempTableMixJoin(ByVal sourceTab As String, ByVal resultTab As String, ByVal linkInfo As LinkInfo,
                                            ByVal where As String, ByVal orderBy As String) As IGisData.ITable
        Dim tempTable As IGisData.ITable = Nothing
        ' VonTab is reassigned below on linkInf, the result of Clone, and not on the linkInfo
        ' parameter.
        Dim linkInf = linkInfo.Clone
        Dim vonTabName = linkInf.VonTab
        Dim nachTabName = linkInf.NachTab
        Dim vonTab = TableManager.GetTempTable(vonTabName)
        Dim nachTab = TableManager.GetTempTable(nachTabName)
        Dim sourceTable = TableManager.GetTempTable(sourceTab)
        Dim key As String = linkInf.VonTabKey
        Dim column As String = linkInf.NachTabKey
        Dim keyValue As String
        ' Example: a VonTab of Parcels gives Parcels_Sel. The Drop on VonTab's backend clears a
        ' table left by an earlier call before the name is reused.
        Dim tmpTableName As String = $"{vonTabName}_Sel"
        vonTab.DataGis.Table(tmpTableName).Drop()

        ' Db to Mi has two paths. A single source row is turned into a key-equality filter.
        ' Otherwise the source rows are staged and opened in MiDataGis so the link can run there.
        If (vonTab.TableType.IsDb AndAlso nachTab.TableType.IsMi) Then
            If (sourceTable.Rows.Count = 1) Then
                ' Builds a scalar query on the source, for example SELECT "Id" FROM "Src" WHERE x
                ' = 1. The WHERE part is added only when where is not empty.
                Dim whereDbms = $"SELECT {sourceTable.Column(key).NameSql} FROM {sourceTable.NameSql}{If([where].IsNotEmpty(True), $" WHERE {[where]}", "")}"
                keyValue = sourceTable.ExecuteScalar(whereDbms, True).ConvertToString("")
                ' MiDataGis filters NachTab on NachTabKey equal to the value read, which gives the
                ' same rows as the join for that single key.
                tempTable = MiDataGis.CreateTempTable(nachTabName, resultTab, column, keyValue, True)
            Else
                ' Stages the filtered source rows on their own backend under the _Sel name through
                ' the public overload, so they are also registered.
                Dim dbTable As IGisData.ITable = CreateTempTable(sourceTab, tmpTableName, [where])

                Dim tableParams As New IGisData.ITable.TableParams
                tableParams.CloseIfOpen = True
                tableParams.AddToTempTabListe = True
                tableParams.TableType = vonTab.TableType
                tableParams.DbmsId = vonTab.GisId
                tableParams.DbmsOpenType = IGisData.ITable.DbmsOpenType.Tab

                'Primärschlüssel und Spalten aus Vo, die für die Suchbedinung benötigt werden
                tableParams.DbmsTable = dbTable.UserTableName
                tableParams.DbmsSchema = dbTable.Schema
                ' Transfers only the VonTabKey column into MiDataGis, since the join needs nothing
                ' else.
                tableParams.DbmsQuery = key

                tableParams.NoAddToBaseTableList = True
                ' Table returns a mix TableInfo, whose OpenTable requires a nonzero DbmsId for
                ' non-Mi types, fills the missing table and schema, and opens the table in
                ' MiDataGis.
                Table(tmpTableName).OpenTable(tableParams)
                linkInf.VonTab = tmpTableName
                ' VonTab now names the copy opened in MiDataGis, so both link ends are visible to
                ' MiDataGis when it builds resultTab.
                tempTable = MiDataGis.CreateTempTable(tmpTableName, resultTab, {linkInf}, [where], [orderBy])
            End If
        ElseIf (vonTab.TableType.IsMi AndAlso nachTab.TableType.IsDb) OrElse (vonTab.TableType.IsDb AndAlso nachTab.TableType.IsDb) Then
            Dim tabel_vis As IGisData.ITable = Nothing
            Try
                tabel_vis = CreateTempTable(sourceTab, "tmpViewJoinDb", [where])

                Dim dtOwner As DataTable = Nothing
                ' Asks for the key column only when the two TableType values differ. When they are
                ' equal, Nothing is passed instead of a column name.
                With tabel_vis.GetDataTable(If(vonTab.TableType = nachTab.TableType, Nothing, key))
                    ' The RowId column is removed before the rows are written into another
                    ' backend.
                    dtOwner = .RemoveColumn(RowId)
                    tabel_vis.Close()
                End With

                ' The copy is created on the backend of NachTab, so the recursive call below finds
                ' VonTab and NachTab on one backend.
                Dim vonTab_dbInfo = TableManager.GetBaseTableGis(nachTab.Name, False).CreateTableFromDataTable("tmpTblJoinDb", dtOwner)
                linkInf.VonTab = vonTab_dbInfo.UserTableName

                ' Recursion through the public overload. Whether the same-backend branch is taken
                ' depends on the GisId compare made there.
                tempTable = CreateTempTable(vonTab_dbInfo.UserTableName, resultTab, {linkInf}, [where], [orderBy])
            Finally
                If tabel_vis IsNot Nothing Then
                    tabel_vis.Drop()
                    tabel_vis = Nothing
                End If
            End Try
        End If

        Return tempTable
    End Function

    Private Function CreateTempTableMixGraphical(ByVal sourceTab As String, ByVal resultTab As String,
                                                 ByVal linkInfo As LinkInfo, ByVal where As String,
                                                 ByVal orderBy As String) As IGisData.ITable
        Dim tmpTable As IGisData.ITable = Nothing
        ' As in CreateTempTableMixJoin, VonTab is changed only on linkInf.
        Dim linkInf = linkInfo.Clone
        Dim vonTabName = linkInf.VonTab
        Dim nachTabName = linkInf.NachTab
        Dim vonTab = TableManager.GetTempTable(vonTabName)
        Dim nachTab = TableManager.GetTempTable(nachTabName)
        Dim tabelViewSel As IGisData.ITable = Nothing
        Dim tabelGeomSel As IGisData.ITable = Nothing

        ' Db to Mi: stage the filtered source, open its key column and, when Mappable, the Object
        ' column in MiDataGis, then let MiDataGis run the link.
        If vonTab.TableType.IsDb AndAlso nachTab.TableType.IsMi Then
            Dim primKeyCol = vonTab.GetPrimaryKey(True)
            tabelViewSel = CreateTempTable(sourceTab, "tmpViewSelDb", [where])

            Dim tableParams As New IGisData.ITable.TableParams
            tableParams.CloseIfOpen = True
            tableParams.AddToTempTabListe = True
            tableParams.TableType = tabelViewSel.TableType
            tableParams.DbmsId = tabelViewSel.GisId
            tableParams.DbmsOpenType = IGisData.ITable.DbmsOpenType.Tab

            'Primärschlüssel und Spalten aus Vo, die für die Suchbedinung benötigt werden
            tableParams.DbmsTable = tabelViewSel.UserTableName
            tableParams.DbmsSchema = tabelViewSel.Schema
            ' Example: key "Id" on a Mappable selection gives the query "Id",Object. Without the
            ' Object column, MiDataGis would have no geometry to link on.
            tableParams.DbmsQuery = primKeyCol.NameSql & If(tabelViewSel.Mappable, ",Object", "")

            tableParams.NoAddToBaseTableList = True
            Table(tabelViewSel.Name).OpenTable(tableParams)
            linkInf.VonTab = tabelViewSel.Name
            tmpTable = MiDataGis.CreateTempTable(tabelViewSel.Name, resultTab, {linkInf}, [where], [orderBy])
        ElseIf vonTab.TableType.IsMi AndAlso nachTab.TableType.IsDb Then
            Dim primKeyCol = nachTab.GetPrimaryKey(True)
            Try
                tabelViewSel = MiDataGis.CreateTempTable(sourceTab, "tmpMISel", {linkInf}, [where], [orderBy])
                Dim dt As DataTable = tabelViewSel.GetDataTable(primKeyCol.Name).SetPrimaryKey(primKeyCol.Name)
                ' CreateTempTableFromDataTable finds the backend from nachTabName and strips RowId
                ' before writing.
                tmpTable = CreateTempTableFromDataTable(resultTab, nachTabName, dt)
            Finally
                If tabelViewSel IsNot Nothing Then
                    tabelViewSel.Drop()
                End If
            End Try

        ElseIf vonTab.TableType.IsDb AndAlso nachTab.TableType.IsDb Then
            'Falls vonTabDb dieselalbe ist wie nachTabDb, dann zuerst Select erstellen (Ineffizient, aber geht auch)

            Dim primKeyColVon = vonTab.GetPrimaryKey(True)
            ' Both primary keys are read before staging. primKeyColVon identifies rows of the
            ' staged source and primKeyColNach those of the result.
            Dim primKeyColNach = nachTab.GetPrimaryKey(True)

            tabelViewSel = CreateTempTable(sourceTab, "tmpViewGeomDb", [where])

            ' With equal TableType values, the whole staged selection is copied into NachTab's
            ' backend and the link is run again there. With different types, the link is run in
            ' MiDataGis.
            If (vonTab.TableType = nachTab.TableType) Then
                Try
                    ' The DataTable is keyed on VonTab's primary key before being written to the
                    ' other backend.
                    Dim dt As DataTable = tabelViewSel.GetDataTable.SetPrimaryKey(primKeyColVon.Name)
                    tabelViewSel.Close()
                    Dim vonTab_dbInfo = TableManager.GetBaseTableGis(nachTab.Name, False).CreateTableFromDataTable("tmpTblGeomDb", dt)
                    linkInf.VonTab = vonTab_dbInfo.UserTableName

                    tmpTable = CreateTempTable(vonTab_dbInfo.UserTableName, resultTab, {linkInf}, [where], [orderBy])
                Finally
                    If tabelViewSel IsNot Nothing Then
                        tabelViewSel.Drop()
                    End If
                End Try
            Else
                Try
                    Dim tableParams As New IGisData.ITable.TableParams
                    tableParams.CloseIfOpen = True
                    tableParams.AddToTempTabListe = True
                    tableParams.TableType = tabelViewSel.TableType
                    tableParams.DbmsId = tabelViewSel.GisId
                    tableParams.DbmsOpenType = IGisData.ITable.DbmsOpenType.Tab

                    'Primärschlüssel und Spalten aus Vo, die für die Suchbedinung benötigt werden
                    tableParams.DbmsTable = tabelViewSel.UserTableName
                    tableParams.DbmsSchema = tabelViewSel.Schema
                    tableParams.DbmsQuery = primKeyColVon.NameSql & If(tabelViewSel.Mappable, ",Object", "")

                    tableParams.NoAddToBaseTableList = True
                    Table(tabelViewSel.Name).OpenTable(tableParams)
                    linkInf.VonTab = tabelViewSel.Name

                    ' MiDataGis runs the link into tmpMISel, using the staged selection that was
                    ' opened with its key and, when Mappable, its Object column.
                    tabelGeomSel = MiDataGis.CreateTempTable(tabelViewSel.Name, "tmpMISel", {linkInf}, [where], [orderBy])
                    Dim tmpDt As DataTable = tabelGeomSel.GetDataTable(primKeyColNach.Name).SetPrimaryKey(primKeyColNach.Name)

                    ' Both staged tables are dropped before the result is built. The Finally block
                    ' repeats the drops so they also happen when an earlier step throws.
                    If (tabelGeomSel IsNot Nothing) Then tabelGeomSel.Drop()
                    If (tabelViewSel IsNot Nothing) Then tabelViewSel.Drop()

                    tmpTable = CreateTempTableFromDataTable(resultTab, nachTabName, tmpDt)
                Finally
                    If tabelGeomSel IsNot Nothing Then tabelGeomSel.Drop()
                    If tabelViewSel IsNot Nothing Then tabelViewSel.Drop()
                End Try
            End If
        End If

        Return tmpTable
    End Function

    ''' <summary>
    ''' Same pattern as the key variant, but limited to colList. The result is registered under the
    ''' base table name.
    ''' </summary>
    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String)) As IGisData.ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim tempTab = GetBaseTableGis(baseTableName).CreateTempTable(sourceTab, resultTab, colList)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    ''' <summary>
    ''' Adds a where filter to the column-list variant. The filter goes to the backend unchanged,
    ''' without quote conversion or session substitution.
    ''' </summary>
    Public Overrides Function CreateTempTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal colList As List(Of String), ByVal where As String) As IGisData.ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim tempTab = GetBaseTableGis(baseTableName).CreateTempTable(sourceTab, resultTab, colList, where)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTableLink(ByVal sourceTab1 As String, ByVal sourceTab2 As String,
                                                  ByVal linkCols() As CynoDor.Contracts.Gis.IGisData.CreateTempTableLinkCols,
                                                  ByVal resultTab As String) As IGisData.ITable
        Dim linkInfo As IGisData.ITable

        Dim tempTable1 As IGisData.ITable = TableManager.GetTempTable(sourceTab1)
        Dim tempTable2 As IGisData.ITable = TableManager.GetTempTable(sourceTab2)
        ' Only links between tables on one backend are supported. A GisId mismatch throws
        ' NotImplementedException before anything is created.
        If (tempTable1.GisId = tempTable2.GisId) Then
            linkInfo = tempTable1.DataGis.CreateTempTableLink(sourceTab1, sourceTab2, linkCols, resultTab)
        Else
            Throw New NotImplementedException("CreateTempTableTableLink mit unterschiedlicher Datenherkunft")
        End If

        ' The result is registered with sourceTab1 as its parent.
        If (linkInfo.IsNotNull) Then TableManager.Add(resultTab, sourceTab1)

        Return linkInfo
    End Function

    Public Overrides Function CreateTempTableFromDataTable(ByVal resultTab As String, ByVal baseTableName As String, ByVal resultTabDt As DataTable) As IGisData.ITable
        ' Passes Nothing as the intermediate table name.
        Return CreateTempTableFromDataTable(resultTab, baseTableName, resultTabDt, Nothing)
    End Function

    Public Overrides Function CreateTempTableFromDataTable(ByVal resultTab As String, ByVal baseTableName As String, ByVal resultTabDt As DataTable, ByVal intermediateTab As String) As IGisData.ITable
        ' The backend is chosen by baseTableName, not by resultTab, which lets callers build a
        ' result for a base table that lives on another backend.
        Dim sourceGis = GetBaseTableGis(baseTableName)
        ' RowId is removed from the passed DataTable before the backend writes it, so the rows do
        ' not carry it into the new table.
        resultTabDt.RemoveColumn(RowId)
        Return sourceGis.CreateTempTableFromDataTable(resultTab, baseTableName, resultTabDt, intermediateTab)
    End Function

    Public Function CreateTableFromDataTable(resultTab As String, resultTabDt As DataTable, referenceTable As String) As IGisData.ITable
        ' Creates a plain table on the backend of referenceTable without RowId. Unlike the temp
        ' variants, nothing is registered in TableManager here.
        Return TableManager.GetBaseTableGis(referenceTable, True).CreateTableFromDataTable(resultTab, resultTabDt.RemoveColumn(RowId))
    End Function

    Public Overrides Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal valKeyColName As String, ByVal keyValue As Object, ByVal isEqual As Boolean) As IGisData.ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        ' Delegates to the base table's backend and registers resultTab only on success.
        Dim tempTab = GetBaseTableGis(baseTableName).CreateTempTableFromNewRecord(sourceTab, resultTab, valKeyColName, keyValue, isEqual)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTableFromNewRecord(ByVal sourceTab As String, ByVal resultTab As String, ByVal ParamArray keyValues() As KeyValuePair(Of String, Object)) As IGisData.ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        ' keyValues reaches the backend unchanged.
        Dim tempTab = GetBaseTableGis(baseTableName).CreateTempTableFromNewRecord(sourceTab, resultTab, keyValues)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String) As IGisData.ITable
        ' The backend comes from the current selection's base table. The result is parented to
        ' that base name.
        Dim tempTab = TableManager.GetBaseTableGis(Selection.BaseTableName, False).CreateTempTableFromSelection(resultTab)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, Selection.BaseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal colList As List(Of String)) As IGisData.ITable
        ' Same as the single-argument variant, limited to colList.
        Dim tempTab = TableManager.GetBaseTableGis(Selection.BaseTableName, False).CreateTempTableFromSelection(resultTab, colList)
        If tempTab.IsNotNull Then TableManager.Add(resultTab, Selection.BaseTableName)
        Return tempTab
    End Function

    ''' <summary>
    ''' When tableType IsMi, MiDataGis builds the result. Otherwise a Db selection is handled by its
    ''' backend, and a selection held in MiDataGis is copied out by key values into the backend of
    ''' its base table.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(ByVal resultTab As String, ByVal primaryKeyCol As String, ByVal tableType As TableType) As IGisData.ITable
        Dim tempTab As IGisData.ITable
        If (tableType.IsMi) Then
            tempTab = MiDataGis.CreateTempTableFromSelection(resultTab)
        Else
            Dim dataGisBase = GetBaseTableGis(Selection.BaseTableName)
            If Selection.BaseTableType.IsDb Then
                tempTab = dataGisBase.CreateTempTableFromSelection(resultTab)
            Else
                Dim cols As New List(Of String)
                ' Collects the requested key and the base table's primary key with AddUnique, so
                ' when both name the same column it appears once.
                cols.AddUnique(primaryKeyCol, True)
                cols.AddUnique(dataGisBase.Table(MiDataGis.Selection.BaseTableName).PrimaryKeyColumn, True)
                Dim dt = MiDataGis.Selection.Data(cols)
                ' The DataTable is read from MiDataGis's selection, and the result is built for
                ' the base table named by that same selection.
                tempTab = CreateTempTableFromDataTable(resultTab, MiDataGis.Selection.BaseTableName, dt)
            End If

            ' Registers the backend's DefaultSelectionTableName under the selection base on every
            ' non-Mi path, even when tempTab is Nothing.
            TableManager.Add(dataGisBase.DefaultSelectionTableName, Selection.BaseTableName)
        End If
        If tempTab.IsNotNull Then TableManager.Add(resultTab, Selection.BaseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateTempTableFromTable(ByVal sourceTab As String, ByVal resultTab As String, ByVal baseTableName As String) As IGisData.ITable
        Dim tempTab = TableManager.GetBaseTableGis(baseTableName, True).CreateTempTableFromTable(sourceTab, resultTab, baseTableName)
        ' Registers resultTab unconditionally, even when the backend returned Nothing.
        TableManager.Add(resultTab, baseTableName)
        Return tempTab
    End Function

    Public Overrides Function CreateSelectionFromTable(ByVal tableName As String, ByVal baseTableName As String) As Boolean
        Dim gisBase = TableManager.GetBaseTableGis(baseTableName, False)
        Dim success = gisBase.CreateSelectionFromTable(tableName, baseTableName)
        ' The selection is recorded with the backend's table type, and only when the backend
        ' reports success.
        If success Then Selection.Set(gisBase.GetTableType, baseTableName)

        Return success
    End Function

    Public Overrides Function CreateSelectionFromTable(ByVal tableName As String, ByVal keyCol As String, ByVal indList As ArrayList) As Boolean
        Dim tableGis = TableManager.GetTempTable(tableName)
        ' The backend is found from tableName as a temp table, and the recorded base name comes
        ' from that table's registration.
        Dim success = tableGis.DataGis.CreateSelectionFromTable(tableName, keyCol, indList)

        If success Then Selection.Set(tableGis.TableType, TableManager.GetBaseTableName(tableName, False))

        Return success
    End Function

    Public Overrides Function CreateSelectionMiFromTable(ByVal tableName As String, ByVal keyCol As String, ByVal indList As ArrayList) As Boolean
        Dim success As Boolean

        Dim tempTable As IGisData.ITable = TableManager.GetTempTable(tableName)

        ' A table that IsMi is handled by MiDataGis directly. Any other table is first opened or
        ' refreshed in MiDataGis and then selected there.
        If tempTable.TableType.IsMi Then
            success = MiDataGis.CreateSelectionMiFromTable(tableName, keyCol, indList)
        Else
            Dim baseTable As IGisData.ITable = TableManager.GetBaseTable(tableName, True)
            Dim miTable As IGisData.ITable = MiDataGis.Table(tableName)

            'Mi-Tabelle öffnen
            If (Not miTable.Open) Then
                Dim miOpenInfo As New IGisData.ITable.TableParams
                miOpenInfo.TableType = tempTable.TableType
                miOpenInfo.DbmsOpenType = IGisData.ITable.DbmsOpenType.Tab
                miOpenInfo.DbmsSchema = tempTable.Schema
                ' Opens only the base table's primary key column in MiDataGis, plus OBJECT when
                ' the temp table is Mappable.
                miOpenInfo.DbmsQuery = baseTable.Column(baseTable.PrimaryKeyColumn).NameSql & If(tempTable.Mappable, ",OBJECT", "")
                miOpenInfo.DbmsId = tempTable.GisId
                ' DbmsTable is set for Db, IImportExport and View, with View names upper-cased.
                ' For any other type it is left as TableParams holds it.
                Select Case tempTable.TableType
                    Case TableType.Db, TableType.IImportExport
                        miOpenInfo.DbmsTable = tempTable.UserTableName
                    Case TableType.View
                        miOpenInfo.DbmsTable = tempTable.UserTableName.ToUpper
                End Select
                miOpenInfo.NoAddToBaseTableList = True
                miTable.OpenTable(miOpenInfo)
            Else
                miTable.Refresh()
            End If

            If baseTable.Mappable Then
                ' For a Mappable base table, only the first entry of indList is used. An empty
                ' indList makes indList(0) throw ArgumentOutOfRangeException.
                Dim id = indList(0).ToString
                Dim mapinfoTmp As IGisData.ITable = MiDataGis.CreateTempTable(tableName, "tmpCreateSelectionFromTable", keyCol, id, True)
                ' The one-row tmpCreateSelectionFromTable is used to select graphically in the
                ' base table. It is then closed, not dropped.
                success = MiDataGis.CreateSelectionFromTableGraphical(mapinfoTmp.Name, baseTable.Name, Nothing, False)
                mapinfoTmp.Close()
            Else
                success = MiDataGis.CreateSelectionMiFromTable(tableName, keyCol, indList)
            End If
        End If

        ' Records the selection as Mi whatever the source type was, because every path above
        ' selects in MiDataGis.
        If success Then Selection.Set(TableType.Mi, TableManager.GetBaseTableName(tableName, False))

        Return success
    End Function

    Public Overrides Function CreateSelectionMiFromTable(ByVal tableName As String, ByVal baseTableName As String) As Boolean
        ' Passes String.Empty as resultTab.
        Return CreateSelectionMiFromTable(tableName, baseTableName, String.Empty)
    End Function
    Public Overloads Function CreateSelectionMiFromTable(ByVal tableName As String, ByVal baseTableName As String, ByVal resultTab As String) As Boolean
        Dim success As Boolean
        Dim baseTableInfo As IGisData.ITable = TableManager.GetBaseTable(baseTableName, True)
        Dim tableType As TableType = baseTableInfo.TableType

        ' Only a base table of type Mi skips the opening step. Every other type is opened or
        ' refreshed in MiDataGis first.
        Select Case (tableType)
            Case TableType.Mi
                success = MiDataGis.CreateSelectionMiFromTable(tableName, baseTableName)
            Case Else
                Dim baseTableParamInfo = baseTableInfo.DataGis.Table(tableName)
                Dim mapinfoMappable = baseTableParamInfo.Mappable
                Dim baseTablePrimKeyName = baseTableInfo.PrimaryKeyColumn

                'Mi-Tabelle öffnen
                If (Not MiDataGis.Table(tableName).Open) Then
                    Dim tableParams As New IGisData.ITable.TableParams
                    tableParams.TableType = baseTableInfo.TableType
                    tableParams.DbmsOpenType = IGisData.ITable.DbmsOpenType.Tab
                    tableParams.DbmsTable = baseTableParamInfo.UserTableName
                    tableParams.DbmsQuery = baseTableInfo.Column(baseTablePrimKeyName).NameSql & If(mapinfoMappable, ",OBJECT", "")
                    tableParams.DbmsSchema = baseTableParamInfo.Schema
                    tableParams.DbmsId = baseTableInfo.GisId
                    tableParams.NoAddToBaseTableList = True
                    MiDataGis.Table(tableName).OpenTable(tableParams)
                Else
                    MiDataGis.Table(tableName).Refresh()
                End If

                ' Mappable tables are selected graphically. Others are selected by matching the
                ' base table's primary key column.
                If (mapinfoMappable) Then
                    success = MiDataGis.CreateSelectionFromTableGraphical(tableName, baseTableName, resultTab, True)
                Else
                    success = MiDataGis.CreateSelectionFromTable(tableName, baseTableName, baseTablePrimKeyName, resultTab)
                End If
        End Select

        ' The selection always records Mi after success, since MiDataGis made it.
        If (success) Then Selection.Set(TableType.Mi, baseTableName)

        Return success
    End Function

    ''' <summary>
    ''' Lazy: nothing is looked up until the result is enumerated. Mi tables are exported in one
    ''' MiDataGis call and come first, then each Db table in list order. A table whose type is
    ''' neither IsMi nor IsDb is not exported.
    ''' </summary>
    Public Overrides Iterator Function ExportData(lstTables As List(Of String)) As IEnumerable(Of DataTable)
        Dim tables = lstTables.Select(Function(tableName) TableManager.GetTempTable(tableName)).Select(Function(tblInf) New KeyValuePair(Of TableType, IGisData.ITable)(tblInf.TableType, tblInf)).ToList
        Dim miTableNames = tables.Where(Function(tab) tab.Key.IsMi).Select(Function(tab) tab.Value.Name).ToList
        Dim dbTables = tables.Where(Function(tab) tab.Key.IsDb).Select(Function(tab) tab.Value)

        For Each dt As DataTable In MiDataGis.ExportData(miTableNames)
            ' Nothing results are skipped instead of being yielded.
            If dt.IsNull Then Continue For
            Yield dt
        Next

        For Each tbl As IGisData.ITable In dbTables
            Dim dbDt As DataTable = tbl.GetDataTable()
            If dbDt.IsNull Then Continue For
            ' Db tables pass through RemoveHiddenColumns with False before being yielded.
            Yield RemoveHiddenColumns(dbDt, False)
        Next
    End Function

    ''' <summary>
    ''' Writes an obsolete notice to the protocol, then tries the Db backends in TableManager order.
    ''' The first backend that does not throw decides the result, even a False one.
    ''' </summary>
    Public Overrides Function Execute(ByVal command As String, Optional showErrMsg As Boolean = True) As Boolean
        Globals.Info.Protocol.Write(New CynoDor.[Shared].[Error].Base.Info(New Exception($"MixDataGis.Execute is Obsolete! Command: {command}")))
        'Einmal vorher hier die Execute command ausführen
        Dim success As Boolean

        For Each gis As IGisData In TableManager.GetGisList.Where(Function(g) g.GetTableType.IsDb)
            Try
                ' Exceptions are swallowed so the next backend is tried. Db backends receive the
                ' command through FixCommand.
                success = gis.Execute(FixCommand(command), showErrMsg)
                Return success
            Catch ex As Exception
                'mach nichts, wenn datengis nicht für command zuständig ist
            End Try
        Next

        ' Reached only when every Db backend threw or none exists. MiDataGis gets the command
        ' unchanged.
        success = MiDataGis.Execute(command, showErrMsg)
        Return success
    End Function

    Public Overrides Function Execute(ByVal command As String, ByVal baseTable As String, Optional showErrMsg As Boolean = True) As Boolean
        Dim success As Boolean

        ' An empty baseTable falls back to the obsolete trial over all backends.
        If baseTable.IsEmpty Then
            success = Execute(command, showErrMsg)
        Else
            Dim base As IGisData = TableManager.GetBaseTableGis(baseTable, True)
            ' A Mi backend gets the command as written. Every other backend type gets FixCommand's
            ' conversion.
            Select Case base.GisType
                Case GisType.Mi
                    success = base.Execute(command, showErrMsg)
                Case Else
                    success = base.Execute(FixCommand(command), showErrMsg)
            End Select
        End If

        Return success
    End Function

    Public Overrides Function ExecuteScalar(ByVal command As String, Optional showErrMsg As Boolean = True) As String
        Globals.Info.Protocol.Write(New CynoDor.[Shared].[Error].Base.Info(New Exception($"MixDataGis.ExecuteScalar is Obsolete! Command: {command}")))

        ' Same trial order as Execute. The first value returned without an exception is the
        ' result.
        For Each gis As IGisData In TableManager.GetGisList.Where(Function(g) g.GetTableType.IsDb)
            Try
                Return gis.ExecuteScalar(FixCommand(command), showErrMsg)
            Catch ex As Exception
                'mach nichts, wenn datengis nicht für command zuständig ist
            End Try
        Next

        Return MiDataGis.ExecuteScalar(command, showErrMsg)
    End Function

    Public Overrides Function ExecuteScalar(ByVal command As String, ByVal baseTable As String, Optional showErrMsg As Boolean = True) As String
        ' Same dispatch as the Execute overload with baseTable, but returns the scalar as a
        ' string.
        If baseTable.IsEmpty Then
            Return ExecuteScalar(command, showErrMsg)
        Else
            Dim base As IGisData = TableManager.GetBaseTableGis(baseTable, True)
            Select Case base.GisType
                Case GisType.Mi
                    Return base.ExecuteScalar(command, showErrMsg)
                Case Else
                    Return base.ExecuteScalar(FixCommand(command), showErrMsg)
            End Select
        End If
    End Function

    Private Function FixCommand(command As String) As String
        ' Example with SessionId 42: SET n = "it's" WHERE s = "%SESSIONID%" becomes SET n =
        ' 'it''s' WHERE s = '_42'. The single quotes are doubled before the double quotes turn
        ' into single quotes.
        Return command.Replace(Chr(39), "''").Replace(Chr(34), Chr(39)).Replace("%SESSIONID%", "_" & SessionId)
    End Function

    ''' <summary>
    ''' Values are quoted as MapInfo quotes them (double quotes, embedded ones doubled). Commands
    ''' for database backends pass through FixCommand, which turns these into single quotes and
    ''' doubles the single quotes inside.
    ''' </summary>
    Public Overrides Function HandleQuotes(ByVal val As String) As String
        Return MiDataGis.HandleQuotes(val)
    End Function

    Public Overrides ReadOnly Property GisId As Integer
        Get
            ' The id is the numeric value of GisType.MixDataGis. The GisId compares elsewhere in
            ' this file use it to tell one backend from another.
            Return CInt(GisType)
        End Get
    End Property

    Public Overrides ReadOnly Property GisType As GisType
        Get
            Return GisType.MixDataGis
        End Get
    End Property

    Public Overrides Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String, fkt As String) As Object
        ' Delegates to the backend of baseTableName.
        Return GetBaseTableGis(baseTableName).GetColumnFunctionTempValue(selTableName, baseTableName, columnName, fkt)
    End Function

    Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet
        Dim ds As New DataSet
        ' Each name goes through the mix Table wrapper, so temp tables win over base tables of the
        ' same name.
        For Each dt As DataTable In lstTables.Select(Function(s) Table(s).GetDataTable())
            ds.AddDataTable(dt)
        Next
        Return ds
    End Function

    Public Overrides Function GetColumnFromTableFunctionTempValue(selTableName As String, baseTableName As String, fromSelTableName As String, fromBaseTableName As String, columnName As String, fkt As String, linkInfos() As CynoDor.Contracts.Data.Tables.ILink.LinkInfo) As Object
        Dim baseGis = TableManager.GetBaseTableGis(baseTableName, False)
        Dim fromGis = TableManager.GetBaseTableGis(fromBaseTableName, False)
        ' Only works when both base tables live on the same backend. Otherwise it throws before
        ' any query.
        If (baseGis.GisId <> fromGis.GisId) Then
            Throw New NotImplementedException("GetColumnFromTableFunctionTempValue mit unterschiedlichen TableTypes")
        Else
            Return baseGis.GetColumnFromTableFunctionTempValue(selTableName, baseTableName, fromSelTableName, fromBaseTableName, columnName, fkt, linkInfos)
        End If
    End Function

    Public Overrides Sub CloseTempTables()
        Try
            ' Iterates over a ToList copy, since TableManager.Remove runs inside the loop.
            For Each keypair As KeyValuePair(Of String, String) In (TableManager.GetTempTableNames.ToList)
                'Die Attributabelle schliessen für den Fall das nur eine temptable in MapInfo noch als vissible angezeigt wird
                MiDataGis.Table(keypair.Key).Close()
                Dim tableInfo = TableManager.GetTempTable(keypair.Key)
                ' Drops only tables whose UserTableName ends with the session id. Every listed
                ' temp table is still closed in MiDataGis and unregistered.
                If (tableInfo.UserTableName.EndsWithIC(SessionId)) Then
                    tableInfo.Drop()
                End If
                TableManager.Remove(keypair.Key)
            Next

            ' Each registered backend then closes its own temp tables. An exception anywhere is
            ' logged and ends the whole method.
            For Each gisDataGis As IGisData In TableManager.GetGisList()
                gisDataGis.CloseTempTables()
            Next

        Catch ex As Exception
            Globals.Info.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
        End Try

    End Sub

    Public Overrides Sub CopySelection()
        Dim baseName As String = Selection.BaseTableName
        Dim sourceTableType As TableType = Table(baseName).TableType
        ' Works only when the base table is not Mi but the selection is held as Mi. Its key values
        ' are copied into SelectionSQL on the base table's backend, and the selection is repointed
        ' there.
        If (sourceTableType <> TableType.Mi) Then
            If (Selection.BaseTableType = TableType.Mi) Then
                Dim destKeyCol As String = GetBaseTable(baseName).PrimaryKeyColumn
                ' Without a primary key column the selection cannot be matched, so an exception is
                ' thrown.
                If (destKeyCol.IsEmpty) Then
                    Throw New Exception($"Für die Tabelle {HQ(baseName)} ist keine Primärschlüsselspalte definiert. {Environment.NewLine}Die Karteikarte kann nicht angezeigt werden.")
                End If
                Dim dt As DataTable = MiDataGis.Selection.Data(New List(Of String) From {destKeyCol})
                ' The key column becomes the DataTable's primary key before the rows are written.
                dt.PrimaryKey = {dt.Columns(destKeyCol)}
                CreateTempTableFromDataTable("SelectionSQL", baseName, dt)
                TableManager.Add("SelectionSQL", baseName)
                Selection.Set(sourceTableType, baseName, "SelectionSQL")
            End If
        End If
    End Sub

    Public Function FormatUserTableName(tablename As String) As String
        ' Appends _SessionId when it is not already there. Example with SessionId 42: Roads
        ' becomes Roads_42.
        Dim tmp = tablename.EnsureEndsWith($"_{SessionId}")
        ' Names longer than 32 characters keep their first 23 characters, then get a 4-character
        ' hash of the full name and _SessionId. Example: a 40-character name with SessionId 42
        ' becomes 23 + 4 + 3 = 30 characters.
        If tmp.Length > 32 Then
            Return $"{tablename.Take(23).ToArray.Join("")}{GetHash(tablename)}_{SessionId}"
        End If
        Return tmp
    End Function

    Private Function GetHash(value As String) As String
        Using hasher As New System.Security.Cryptography.SHA1CryptoServiceProvider()
            ' Hashes the UTF-8 bytes with SHA1, Base64-encodes the result and keeps the first four
            ' letters or digits, upper-cased. The same name always gives the same suffix.
            Return System.Convert.ToBase64String(hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes(value))).ToCharArray.Where(AddressOf Char.IsLetterOrDigit).Take(4).ToArray.Join("").ToUpper
        End Using

    End Function

    Public Sub OpenOrRefreshInMi(tableName As String, tableType As TableType)
        ' Opens the whole table, since onlyGeom is False.
        OpenOrRefreshInMi(tableName, tableType, False)
    End Sub

    Public Sub OpenOrRefreshInMi(tableName As String, tableType As TableType, onlyGeom As Boolean)
        Dim dbmsQuery As String = ""
        ' With onlyGeom, only the primary key and, when Mappable, the Object column are opened.
        ' Otherwise the query stays empty and GetTableParams decides.
        If onlyGeom Then
            Dim tabInf = TableManager.GetTempTable(tableName)
            dbmsQuery = tabInf.PrimaryKeyColumn & If(tabInf.Mappable, ",Object", "")
        End If
        OpenOrRefreshInMi(tableName, tableType, dbmsQuery)

    End Sub

    Public Sub OpenOrRefreshInMi(ByVal tableName As String, ByVal tableType As TableType, ByVal dbmsQuery As String)
        ' Source and destination share one name.
        OpenOrRefreshInMi(tableName, tableName, tableType, dbmsQuery)
    End Sub

    Public Sub OpenOrRefreshInMi(ByVal sourceTableName As String, ByVal destTableName As String,
                                 ByVal tableType As TableType, ByVal dbmsQuery As String)
        OpenOrRefreshInMi(sourceTableName, destTableName, tableType, dbmsQuery, "")
    End Sub

    Public Sub OpenOrRefreshInMi(ByVal sourceTableName As String, ByVal destTableName As String,
                                 ByVal tableType As TableType, ByVal dbmsQuery As String, ByVal destTablePath As String)
        ' An open table is only refreshed. dbmsQuery and destTablePath are ignored in that case.
        Dim miTable = MiDataGis.Table(destTableName)
        If Not miTable.Open Then
            Dim tableParams = GetTableParams(sourceTableName, tableType)
            ' Only non-empty arguments override the defaults from GetTableParams.
            If dbmsQuery.IsNotEmpty Then tableParams.DbmsQuery = dbmsQuery
            If destTablePath.IsNotEmpty Then tableParams.Path = destTablePath
            tableParams.NoAddToBaseTableList = True

            miTable.OpenTable(tableParams)
        Else
            miTable.Refresh()
        End If
    End Sub

    Private Function GetTableParams(tableName As String, tableType As TableType) As ITable.TableParams
        ' Table, schema and backend id come from the temp-table registration of tableName, so that
        ' table must be registered.
        Dim tabInf = TableManager.GetTempTable(tableName)
        Return New ITable.TableParams With {.TableType = tableType, .DbmsOpenType = ITable.DbmsOpenType.Tab, .DbmsTable = tabInf.UserTableName, .DbmsSchema = tabInf.Schema, .DbmsId = tabInf.GisId}
    End Function

#End Region

#Region "Table"
    ''' <summary>
    ''' Wraps a table name and resolves the real table through TableManager on first use. Columns
    ''' and rows are handed to wrappers that look the table up again on every call.
    ''' </summary>
    Public Class TableInfo
        Inherits BaseTableInfo

#Region "Fields"
        Private _Name As String
        Private _tableInfo As IGisData.ITable
        Private _colsInfo As ColumnsInfo
        Private _rows As RowsInfo
        Private _colInfo As IGisData.ITable.IColumn

#End Region

#Region "TableInfo Accessor"

        Private ReadOnly Property SourceTable As IGisData.ITable
            Get
                ' Cached after the first lookup. Registry changes made later for this name are not
                ' seen by this wrapper instance.
                If _tableInfo.IsNull Then
                    _tableInfo = MixDataGis.GetTempOrBaseTable(Name)
                End If
                Return _tableInfo
            End Get
        End Property

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Columns As IGisData.ITable.IColumns
            Get
                ' Created once. The ColumnsInfo itself looks the table up again on each call.
                If _colsInfo.IsNull Then _colsInfo = New ColumnsInfo(Me, MixDataGis)
                Return _colsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSysString As String
            Get
                Return SourceTable.CoordSysString
            End Get
        End Property

        Public Overrides ReadOnly Property FilePath As String
            Get
                Return SourceTable.FilePath
            End Get
        End Property

        Public Overrides ReadOnly Property FileName As String
            Get
                Return SourceTable.FileName
            End Get
        End Property

        Public Overrides ReadOnly Property HasChanged As Boolean
            Get
                Return SourceTable.HasChanged
            End Get
        End Property

        Public Overrides ReadOnly Property HasDeletedRows As Boolean
            Get
                Return SourceTable.HasDeletedRows
            End Get
        End Property

        Public Overrides ReadOnly Property Mappable As Boolean
            Get
                Return SourceTable.Mappable
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                ' The name is the only state the wrapper keeps itself. Every other property is
                ' read from SourceTable.
                Return _Name
            End Get
        End Property

        Public Overrides ReadOnly Property NameSql As String
            Get
                Return SourceTable.NameSql
            End Get
        End Property

        Public Overrides ReadOnly Property Open As Boolean
            Get
                Return SourceTable.Open
            End Get
        End Property

        Public Overrides ReadOnly Property [ReadOnly] As Boolean
            Get
                Return SourceTable.ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property Rows As IGisData.ITable.IRows
            Get
                If _rows.IsNull Then _rows = New RowsInfo(Me, MixDataGis)
                Return _rows
            End Get
        End Property

        Public Overrides ReadOnly Property Temporary As Boolean
            Get
                Return SourceTable.Temporary
            End Get
        End Property

        Public Overrides ReadOnly Property UserTableName As String
            Get
                Return SourceTable.UserTableName
            End Get
        End Property

        Public Overrides ReadOnly Property Schema As String
            Get
                Return SourceTable.Schema
            End Get
        End Property

        Public Overrides ReadOnly Property TableType As CynoDor.Contracts.Gis.IGis.TableType
            Get
                Return SourceTable.TableType
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New(name As String, schema As String, dataGis As Data)
            ' Keeps dataGis in the base class. MixDataGis below casts it back to Data.
            MyBase.New(dataGis)
            _Name = name
        End Sub

#End Region

#Region "Methods"

        Public Overrides Function Column(colName As String) As IGisData.ITable.IColumn
            ' A one-entry cache, rebuilt when a different name is asked for. Example: Column("A")
            ' twice returns the same object, and Column("B") then replaces it.
            If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then _colInfo = New ColumnInfo(Me, colName, MixDataGis)
            Return _colInfo
        End Function

        Public Overrides Function Column(index As Integer) As IGisData.ITable.IColumn
            ' A column built by name has Index -1, so an index lookup after a name lookup always
            ' builds a new ColumnInfo.
            If _colInfo Is Nothing OrElse _colInfo.Index <> index Then _colInfo = New ColumnInfo(Me, index, MixDataGis)
            Return _colInfo
        End Function

        Public Overrides Function GetDataTable() As DataTable
            Return SourceTable.GetDataTable
        End Function

        Public Overrides Function GetDataTable(colList As List(Of String)) As DataTable
            Return SourceTable.GetDataTable(colList)
        End Function

        Public Overrides Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
            Return SourceTable.GetDataTable(colList, sqlWhere)
        End Function

        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
            Return SourceTable.GetDataTable(startRowId, endRowId)
        End Function

        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
            Return SourceTable.GetDataTable(startRowId, endRowId, colList)
        End Function

        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable
            Return SourceTable.GetDataTable(startRowId, endRowId, colList, sqlWhere)
        End Function

        Public Overrides Sub SaveDataTable(dt As DataTable)
            SourceTable.SaveDataTable(dt)
        End Sub

        Public Overrides Function Execute(ByVal command As String, Optional showErrMsg As Boolean = True) As Boolean
            ' Mi tables send the command to MiDataGis unchanged. Others pass it through the source
            ' table's ReplaceQuotes first.
            Select Case TableType
                Case CynoDor.Contracts.Gis.IGis.TableType.Mi
                    Return MixDataGis.MiDataGis.Execute(command, showErrMsg)
                Case Else
                    Return SourceTable.Execute(SourceTable.ReplaceQuotes(command), showErrMsg)
            End Select
        End Function

        Public Overrides Function ExecuteScalar(ByVal command As String, Optional showErrMsg As Boolean = True) As String
            ' Same dispatch as Execute, returning the scalar as a string.
            Select Case Me.TableType
                Case CynoDor.Contracts.Gis.IGis.TableType.Mi
                    Return MixDataGis.MiDataGis.ExecuteScalar(command, showErrMsg)
                Case Else
                    Return SourceTable.ExecuteScalar(SourceTable.ReplaceQuotes(command), showErrMsg)
            End Select
        End Function

        Public Overrides Sub Close()
            Select Case TableType
                Case TableType.Mi
                    MixDataGis.MiDataGis.Table(Name).Close()
                Case Else
                    ' The copy in MiDataGis is closed for every type. Db tables also close their
                    ' backend table.
                    MixDataGis.MiDataGis.Table(Name).Close()
                    If TableType.IsDb Then SourceTable.Close()
            End Select
            ' Unregisters the name, so later TableManager lookups for it do not find this table.
            MixDataGis.TableManager.Remove(Name)
        End Sub

        Public Overrides Sub Commit()
            With MixDataGis.MiDataGis.Table(Name)
                Select Case TableType
                    Case TableType.Mi
                        .Commit()
                    Case Else
                        ' Non-Mi tables are committed through their MiDataGis copy only when it is
                        ' open, with the FileOnly and RefVisible options.
                        If .Open Then .Commit(False, CynoDor.Contracts.Gis.IGisData.ITable.CommitAutomatic.FileOnly, CynoDor.Contracts.Gis.IGisData.ITable.ConvertObjects.RefVisible)
                End Select
            End With
        End Sub

        Public Overrides Sub Commit(path As String)
            SourceTable.Commit(path)
        End Sub

        Public Overrides Sub Commit(path As String, type As String)
            SourceTable.Commit(path, type)
        End Sub

        Public Overrides Sub DeleteAllRows()
            SourceTable.DeleteAllRows()
        End Sub

        Public Overrides Sub Drop()
            ' Drops the MiDataGis copy. A Db backend table is only closed, not dropped, before the
            ' name is unregistered.
            MixDataGis.MiDataGis.Table(Name).Drop()
            If TableType.IsDb Then SourceTable.Close()
            MixDataGis.TableManager.Remove(Name)
        End Sub

        Public Overrides Sub Export2Mdb(ByVal mdbFileName As String, ByVal tblName As String)
            SourceTable.Export2Mdb(mdbFileName, tblName)
        End Sub

        Public Overrides Sub ExportCsv(ByVal csvFileName As String)
            SourceTable.ExportCsv(csvFileName)
        End Sub

        Public Overrides Function ToXml(ByVal columnNames As List(Of String)) As XElement
            Return SourceTable.ToXml(columnNames)
        End Function

        Public Overrides Function ToDataTable(ByVal columnNames As List(Of String)) As DataTable
            Return SourceTable.ToDataTable(columnNames)
        End Function

        Public Overrides Function GetMaxSortGroupColumns(ByVal sourceCols As List(Of String)) As List(Of String)
            Return SourceTable.GetMaxSortGroupColumns(sourceCols)
        End Function

        Public Overrides Function GetRawValue(ByVal colName As String, ByVal index As Integer) As Object
            Return SourceTable.GetRawValue(colName, index)
        End Function

        Public Overrides Function MakeMappable(ByVal baseTableInf As IGisData.ITable) As Boolean
            Return SourceTable.MakeMappable(baseTableInf)
        End Function

        Public Overrides Function MakeMappable(ByVal baseTableName As String, ByVal baseTableSchema As String) As Boolean
            Return SourceTable.MakeMappable(baseTableName, baseTableSchema)
        End Function

        Public Overrides Function RemoveMappable() As Boolean
            Return SourceTable.RemoveMappable()
        End Function

        Public Overrides Function OpenTable(ByVal params As IGisData.ITable.TableParams) As Boolean
            Select Case params.TableType
                Case TableType.Mi
                    Return MixDataGis.MiDataGis.Table(Name).OpenTable(params)
                Case Else
                    ' A non-Mi open needs either connection settings or a nonzero DbmsId. Without
                    ' one it throws before any lookup.
                    If params.DbmsConnSettings Is Nothing AndAlso params.DbmsId = 0 Then
                        Throw New ArgumentException("OpenTable: DbmsConnSettings oder DbmsId müssen angegeben werden")
                    End If

                    'UserTableName ist entscheidend, egal ob mit oder ohne Sessionid
                    Dim baseGis = MixDataGis.TableManager.GetGis(params).Table(params.Name)

                    If params.DbmsTable.IsEmpty Then
                        ' An empty DbmsTable is filled from the backend table named params.Name,
                        ' and an empty schema likewise.
                        params.DbmsTable = baseGis.UserTableName
                    End If

                    If (params.DbmsSchema.IsEmpty) Then params.DbmsSchema = baseGis.Schema

                    ' MakeMappable runs on the backend before the MiDataGis open, but only when a
                    ' DbmsBaseTable is given.
                    If params.DbmsBaseTable.IsNotEmpty Then baseGis.MakeMappable(params.DbmsBaseTable, params.DbmsSchema)
                    Dim success = MixDataGis.MiDataGis.Table(Name).OpenTable(params)

                    ' Tables whose DbmsTable ends with the session id are not registered as base
                    ' tables. All other tables are registered under Name with their type, schema,
                    ' settings and DbmsTable.
                    If Not params.DbmsTable.EndsWithIC(MixDataGis.SessionId) Then
                        MixDataGis.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = Name, .TableType = params.TableType, .Schema = params.DbmsSchema, .DbSettings = params.DbmsConnSettings, .BaseName = params.DbmsTable})
                    End If
                    Return success
            End Select
        End Function

        Public Overrides Function TableExists(ByVal params As IGisData.ITable.TableParams) As Boolean
            Return SourceTable.TableExists(params)
        End Function

        Public Overrides Sub Refresh()
            MixDataGis.MiDataGis.Table(Name).Refresh()
        End Sub

        Public Overrides Sub Rollback()
            ' Only Mi tables are rolled back. For other types nothing happens.
            If TableType.IsMi Then MixDataGis.MiDataGis.Table(Name).Rollback()
        End Sub

        Public Overrides Sub SaveAsAccess(ByVal mdbFile As String, ByVal tabFile As String)
            SourceTable.SaveAsAccess(mdbFile, tabFile)
        End Sub

        Public Overrides Function SaveAsDbmsTable(ByVal sourceTableName As String, ByVal destinationTableName As String,
                                                  ByVal dbmsId As Integer, ByRef message As String) As Boolean
            ' Uses 0 as dbmsConnId.
            Return SaveAsDbmsTable(sourceTableName, destinationTableName, dbmsId, 0, message)
        End Function

        Public Overrides Function SaveAsDbmsTable(ByVal sourceTableName As String, ByVal destinationTableName As String,
                                                  ByVal dbmsId As Integer, ByVal dbmsConnId As Integer, ByRef message As String) As Boolean
            ' The backend comes from dbmsId, and the schema is read from that backend's table of
            ' the destination name.
            Dim dataGis As IGisData = MixDataGis.TableManager.GetGis(dbmsId)
            Dim tableParams = New IGisData.ITable.TableParams With {
                .TableType = dataGis.GetTableType,
                .Name = sourceTableName,
                .DbmsTable = destinationTableName, .DbmsSchema = dataGis.Table(destinationTableName).Schema,
                .DbmsId = dbmsId, .DbmsConnId = dbmsConnId}

            Return SaveAsDbmsTable(tableParams, message)
        End Function

        Public Overrides Function SaveAsDbmsTable(ByVal tableParams As IGisData.ITable.TableParams, ByRef message As String) As Boolean
            Dim tblName As String = tableParams.DbmsTable
            ' The destination name gets the session suffix, and is shortened when longer than 32
            ' characters.
            tableParams.DbmsTable = MixDataGis.FormatUserTableName(tblName)

            'Falls Tabelle schon existiert, diese löschen
            MixDataGis.TableManager.GetGis(tableParams.DbmsId).Table(tblName).Drop()

            ' MiDataGis writes the table named tableParams.Name, so the source must be open there.
            Return MixDataGis.MiDataGis.Table(tableParams.Name).SaveAsDbmsTable(tableParams, message)
        End Function

        Public Overrides Function SetTable(ByVal setting As IGisData.TableSet, ByVal setOn As Boolean) As Boolean
            Return SourceTable.SetTable(setting, setOn)
        End Function

        Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of IGisData.ITable.IColumn)
            Get
                Select Case TableType
                    Case TableType.Mi
                        ' Mi tables ask MiDataGis using UserTableName. Other types read the
                        ' base-table registration of Name.
                        Return MixDataGis.MiDataGis.Table(UserTableName).PrimaryKeyColumns
                    Case Else
                        Return MixDataGis.TableManager.GetBaseTable(Name, True).PrimaryKeyColumns
                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property PrimaryKeyColumn As String
            Get
                ' Takes only the first key column. With no key column it returns an empty string,
                ' which callers such as CopySelection test with IsEmpty.
                Dim key = PrimaryKeyColumns.FirstOrDefault
                If key.IsNotNull Then
                    Return key.Name
                End If

                Return ""
            End Get
        End Property

        Private ReadOnly Property MixDataGis As Data
            Get
                Return CType(DataGis, Data)
            End Get
        End Property

        Public Overrides Function RunUpdateCommand(ByVal cmd As String, ByVal commit As Boolean) As Boolean
            Return SourceTable.RunUpdateCommand(cmd, commit)
        End Function

        Public Overrides Sub UpdateTableObjectWithFirstSelTabObject(ByVal selectionTableName As String)
            SourceTable.UpdateTableObjectWithFirstSelTabObject(selectionTableName)
        End Sub

        Public Overrides Function HandleQuotes(ByVal val As String) As String
            Return SourceTable.HandleQuotes(val)
        End Function

        Public Overrides Function ReplaceQuotes(ByVal val As String) As String
            Return SourceTable.ReplaceQuotes(val)
        End Function

        Public Overrides Function GetExpression(ByVal expression As IGisData.DbExpression, ByVal ParamArray arguments() As String) As String
            Return SourceTable.GetExpression(expression, arguments)
        End Function

#End Region

#Region "Class ColumnInfo"

        ''' <summary>
        ''' Either a name or an index is given. The backend column is found on first use through the
        ''' temp table of the owning TableInfo and then cached.
        ''' </summary>
        Private Class ColumnInfo

            Inherits BaseColumnInfo

#Region "Fields"
            Private _Index As Integer
            Private _name As String
            Private _tableInfo As IGisData.ITable
            Private _columnInfo As IGisData.ITable.IColumn
#End Region

#Region "Accessor"

            Private ReadOnly Property MixDataGis As Data
                Get
                    Return CType(BaseDataGis, Data)
                End Get
            End Property

            Private ReadOnly Property TableInfo As IGisData.ITable
                Get
                    If _tableInfo.IsNull Then
                        _tableInfo = MixDataGis.GetTempTable(Table.Name)
                    End If
                    Return _tableInfo
                End Get
            End Property

            Private ReadOnly Property SourceColumn As IGisData.ITable.IColumn
                Get
                    If _columnInfo.IsNull Then
                        If _name.IsNotEmpty Then
                            ' A non-empty name takes priority. The index constructor leaves _name
                            ' as Nothing, so the index path is used.
                            _columnInfo = TableInfo.Column(Name)
                        Else
                            _columnInfo = TableInfo.Column(Index)
                        End If
                    End If
                    Return _columnInfo
                End Get
            End Property

#End Region

#Region "Properties"

            Public Overrides ReadOnly Property Caption As String
                Get
                    Return SourceColumn.Caption
                End Get
            End Property
            Public Overrides ReadOnly Property DataTyp As IGisData.ITable.IColumn.ColDataType
                Get
                    Return SourceColumn.DataTyp
                End Get
            End Property

            Public Overrides ReadOnly Property DecPlaces As Integer
                Get
                    Return SourceColumn.DecPlaces
                End Get
            End Property

            Public Overrides ReadOnly Property Exists As Boolean
                Get
                    Return SourceColumn.Exists
                End Get
            End Property

            Public Overrides ReadOnly Property Index As Integer
                Get
                    Return _Index
                End Get
            End Property

            Public Overrides ReadOnly Property IsIndexed As Boolean
                Get
                    Return SourceColumn.IsIndexed
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String
                Get
                    ' For index-built columns, the name is filled from the backend column on first
                    ' read.
                    If _name.IsNull Then
                        _name = SourceColumn.Name
                    End If
                    Return _name
                End Get
            End Property

            Public Overrides ReadOnly Property NameSql As String
                Get
                    Return SourceColumn.NameSql
                End Get
            End Property

            Public Overrides ReadOnly Property FullNameSql As String
                Get
                    Return SourceColumn.FullNameSql
                End Get
            End Property

            Public Overrides ReadOnly Property Width As Integer
                Get
                    Return SourceColumn.Width
                End Get
            End Property

#End Region


#Region "Constructors"
            Public Sub New(table As TableInfo, name As String, dataGis As Data)
                MyBase.New(table, dataGis)
                _name = name
                ' -1 marks a column built by name. TableInfo.Column(index) relies on it never
                ' matching a real index.
                _Index = -1
            End Sub

            Public Sub New(table As TableInfo, index As Integer, dataGis As Data)
                MyBase.New(table, dataGis)
                _Index = index
            End Sub

#End Region

#Region "Methods"


            Public Overrides Function ExecuteScalarAggregateDouble(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Double
                Return SourceColumn.ExecuteScalarAggregateDouble(funktion)
            End Function

            Public Overrides Function ExecuteScalarAggregateInteger(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Integer
                Return SourceColumn.ExecuteScalarAggregateInteger(funktion)
            End Function

            Public Overrides Function ExecuteScalarAggregateLong(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As Long
                Return SourceColumn.ExecuteScalarAggregateLong(funktion)
            End Function

            Public Overrides Function ExecuteScalarAggregateString(ByVal funktion As IGisData.ITable.IColumn.AggregateFunction) As String
                Return SourceColumn.ExecuteScalarAggregateString(funktion)
            End Function

            Public Overrides Function PrepareFunctionValue(fkt As String) As String
                Dim tableName = Table.Name
                Select Case TableInfo.TableType
                    Case TableType.Mi
                        Return SourceColumn.PrepareFunctionValue(fkt)
                    Case Else
                        ' On non-Mi backends the returned temp table name is registered with this
                        ' table as parent, so it can be found and cleaned up later.
                        Dim tempTabName = SourceColumn.PrepareFunctionValue(fkt)
                        MixDataGis.TableManager.Add(tempTabName, tableName)
                        Return tempTabName
                End Select
            End Function

            Public Overrides Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As CynoDor.Contracts.Data.Tables.ILink.LinkInfo) As String
                Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
            End Function

            Public Overrides Function PrepareFunctionValue(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As CynoDor.Contracts.Data.Tables.ILink.LinkInfo, ByVal dynamic As Boolean) As String
                Return SourceColumn.PrepareFunctionValue(fkt, fromTableName, linkInfos, dynamic)
            End Function

            Public Overrides Sub UpdateWithFunction(fkt As String)
                SourceColumn.UpdateWithFunction(fkt)
            End Sub

            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As CynoDor.Contracts.Data.Tables.ILink.LinkInfo)
                ' When the source is this same table, the link information is not needed.
                If (fromTableName = Table.Name) Then
                    UpdateWithFunction(fkt)
                Else
                    UpdateWithFunction(fkt, fromTableName, linkInfos, False)
                End If
            End Sub

            Public Overrides Sub UpdateWithFunction(ByVal fkt As String, ByVal fromTableName As String, ByVal linkInfos() As CynoDor.Contracts.Data.Tables.ILink.LinkInfo, ByVal dynamic As Boolean)
                ' Same GisId: the backend updates directly. Otherwise the mix fallback runs.
                If TableInfo.GisId = GetTableInfo(fromTableName).GisId Then
                    SourceColumn.UpdateWithFunction(fkt, fromTableName, linkInfos, dynamic)
                Else
                    UpdateWithFunctionMix(fkt, fromTableName)
                End If
            End Sub

            Private Sub UpdateWithFunctionMix(fkt As String, fromTableName As String)
                Dim fromTableInfo = GetTableInfo(fromTableName)
                Select Case fromTableInfo.TableType
                    Case TableType.Mi
                        ' Only a Mi source with at most one row is supported. More rows, or any
                        ' non-Mi source, throw NotImplementedException.
                        If fromTableInfo.Rows.Count > 1 Then
                            Throw New NotImplementedException("UpdateWithFunctionMix mit mehr als einer Zeile ist noch nicht implementiert!")
                        End If
                        ' Example: fkt SUM(Area) from Sel runs SELECT SUM(Area) FROM Sel. The
                        ' single value is then written into this column.
                        Dim value As String = fromTableInfo.ExecuteScalar($"SELECT {fkt} FROM {fromTableName}", True)
                        TableInfo.Column(Name).UpdateWithValue(value)
                    Case Else
                        Throw New NotImplementedException("UpdateWithFunctionMix von Datenbank nach MapInfo ist noch nicht implementiert!")
                End Select
            End Sub

            Public Overrides Sub UpdateWithTableColumn(ByVal fromSelTableName As String, ByVal linkInfos() As CynoDor.Contracts.Data.Tables.ILink.LinkInfo)
                Dim tableType = GetTableInfo(fromSelTableName)
                ' Both tables must be open in MiDataGis before it can update one from the other,
                ' so Db tables are opened or refreshed first.
                If Table.TableType.IsDb Then MixDataGis.OpenOrRefreshInMi(Table.Name, Table.TableType)
                If tableType.TableType.IsDb Then MixDataGis.OpenOrRefreshInMi(fromSelTableName, tableType.TableType)
                MixDataGis.MiDataGis.Table(Table.Name).Column(Name).UpdateWithTableColumn(fromSelTableName, linkInfos)
            End Sub

            Public Overrides Sub UpdateWithValue(ByVal value As String)
                SourceColumn.UpdateWithValue(value)
            End Sub

            Public Overrides Function GetAutoValue() As String
                Return SourceColumn.GetAutoValue()
            End Function

            Public Overrides Function GetValueList() As ArrayList
                Return SourceColumn.GetValueList()
            End Function

            Public Overrides Function GetMaxValue() As String
                Return SourceColumn.GetMaxValue
            End Function

            Public Overrides Function GetMinValue() As String
                Return SourceColumn.GetMinValue
            End Function

            Private Function GetTableInfo(tblName As String) As IGisData.ITable
                Return MixDataGis.GetTempTable(tblName)
            End Function

#End Region

        End Class

#End Region

#Region "Class ColumnsInfo"
        ''' <summary>
        ''' Keeps no column data. Each member looks up the temp table again, so the results follow
        ''' the current registry.
        ''' </summary>
        Protected Class ColumnsInfo
            Inherits BaseColumnsInfo

#Region "Fields"
            Private _Table As IGisData.ITable
            Private _MixDataGis As Data
#End Region

#Region "Properties"

            Public Overrides ReadOnly Property Count As Integer
                Get
                    Return GetColumnsInfo().Count
                End Get
            End Property

            Private ReadOnly Property Table As IGisData.ITable
                Get
                    Return _Table
                End Get
            End Property

            Private ReadOnly Property MixDataGis As Data
                Get
                    Return _MixDataGis
                End Get
            End Property
#End Region

#Region "Constructors"

            Public Sub New(table As TableInfo, dataGis As Data)
                _Table = table
                _MixDataGis = dataGis
            End Sub

#End Region

#Region "Methods"

            Public Overrides Sub Add(ByVal colName As String, ByVal dataType As IGisData.ITable.IColumn.ColDataType, ByVal width As Integer, ByVal decimalplaces As Integer, ByVal showMsg As Boolean)
                GetColumnsInfo().Add(colName, dataType, width, decimalplaces, showMsg)
            End Sub

            Public Overrides Function GetList() As List(Of String)
                Return GetColumnsInfo().GetList
            End Function

            Private Function GetColumnsInfo() As IGisData.ITable.IColumns
                ' Fails if the table is not registered as a temp table.
                Return MixDataGis.GetTempTable(Table.Name).Columns
            End Function

#End Region

        End Class

#End Region

#Region "Class RowsInfo"

        ''' <summary>
        ''' Like ColumnsInfo, it holds only the owning table and looks it up on every call.
        ''' </summary>
        Protected Class RowsInfo
            Inherits BaseRowsInfo

            Private _Table As IGisData.ITable
            Private _MixDataGis As Data

            ''' <summary>
            ''' Constructor für RowsInfo
            ''' </summary>
            ''' <param name="table">Tabelle deren Rows angesprochen werden sollen</param>
            ''' <param name="dataGis">Quelle der Table (Gis)</param>
            Public Sub New(table As TableInfo, dataGis As Data)
                _Table = table
                _MixDataGis = dataGis
            End Sub

            ''' <summary>
            ''' Gibt die Anzahl der Datensätze in der Tabelle zurück.
            ''' </summary>
            ''' <returns>Anzahl der Zeilen der Tabelle</returns>
            Public Overrides ReadOnly Property Count As Integer
                Get
                    ' Recomputed on each read, so the count follows rows added or deleted since
                    ' the last read.
                    Return GetRowsInfo().Count
                End Get
            End Property

            Public Overrides Sub Add(ByVal selectNewRecord As Boolean)
                GetRowsInfo().Add(selectNewRecord)
            End Sub

            Public Overrides ReadOnly Property Table As IGisData.ITable
                Get
                    Return _Table
                End Get
            End Property

            Private ReadOnly Property MixDataGis As Data
                Get
                    Return _MixDataGis
                End Get
            End Property

            Private Function GetRowsInfo() As IGisData.ITable.IRows
                Return MixDataGis.GetTempTable(Table.Name).Rows
            End Function

        End Class

#End Region

    End Class
#End Region

#Region "SelectionInfo"
    ''' <summary>
    ''' Records the base table type and name given to Set. Every query goes to the selection of the
    ''' backend that matches that type, falling back to the Mi backend.
    ''' </summary>
    Private Class SelectionInfo
        Inherits BaseSelectionInfo

#Region "Fields"
        Private _MixDataGis As Data
        Private _BaseTableType As TableType
        Private _baseTableName As String
#End Region

#Region "Acessor"

        Private ReadOnly Property MixDataGis() As Data
            Get
                Return _MixDataGis
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New(ByVal dataGis As Data)
            MyBase.New()
            _MixDataGis = dataGis
        End Sub

#End Region

#Region "Properties"
        Public Overrides ReadOnly Property BaseTableName() As String
            Get
                ' Read from the resolved selection, not from the stored _baseTableName.
                Return GetSelection.BaseTableName
            End Get
        End Property

        Public Overrides ReadOnly Property BaseTableType() As CynoDor.Contracts.Gis.IGis.TableType
            Get
                Return _BaseTableType
            End Get
        End Property

        Public Overrides ReadOnly Property FirstRowHasObject() As Boolean
            Get
                Return MixDataGis.MiDataGis.Selection.FirstRowHasObject
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return GetSelection.Name
            End Get
        End Property

        Public Overrides ReadOnly Property RowCount() As Integer
            Get
                Return GetSelection.RowCount
            End Get
        End Property

#End Region

#Region "Methods"


        Public Overloads Overrides Sub CopyObjectIntoTable(ByVal tableName As String, ByVal selectNewRecord As Boolean)
            ' Only Mi selections can copy objects. Other types throw NotImplementedException.
            Select Case BaseTableType
                Case TableType.Mi
                    GetSelection.CopyObjectIntoTable(tableName, selectNewRecord)
                Case Else
                    Throw New NotImplementedException("CopyObjectIntoTable")
            End Select
        End Sub

        Public Overrides Sub [Set](ByVal tableType As CynoDor.Contracts.Gis.IGis.TableType, ByVal baseTblName As String)
            _BaseTableType = tableType
            _baseTableName = baseTblName
            ' Only Db types are forwarded to the backend selection. For other types only the
            ' stored name and type change.
            If tableType.IsDb Then GetSelection.Set(tableType, baseTblName)
        End Sub

        Public Overrides Sub [Set](ByVal tableType As CynoDor.Contracts.Gis.IGis.TableType, ByVal baseTblName As String, ByVal selectionName As String)
            _BaseTableType = tableType
            _baseTableName = baseTblName
            ' The same as the two-argument Set, with the selection table name also forwarded for
            ' Db types.
            If tableType.IsDb Then GetSelection.Set(tableType, baseTblName, selectionName)
        End Sub

        Public Overrides Sub Close()
            GetSelection.Close()
        End Sub

        Private Function GetSelection() As IGisData.ISelection
            Dim selection As IGisData.ISelection
            ' With no base table set yet, the Mi backend's selection is used.
            If _baseTableName.IsEmpty Then
                selection = MixDataGis.TableManager.GetMiGis.Selection
            Else
                Dim base = MixDataGis.TableManager.GetBaseTableGis(_baseTableName, False)
                ' When the base table's backend type differs from the recorded type, for example a
                ' Db table selected in MiDataGis, the Mi backend's selection is used instead.
                If base.GetTableType <> BaseTableType Then
                    base = MixDataGis.TableManager.GetMiGis()
                End If
                selection = base.Selection
            End If
            Return selection
        End Function

        Public Overrides ReadOnly Property Data As DataTable
            Get
                ' Reads the rows of whichever selection GetSelection resolves at this moment.
                Return GetSelection.Data
            End Get
        End Property

        Public Overrides ReadOnly Property Data(colList As List(Of String)) As DataTable
            Get
                Return GetSelection.Data(colList)
            End Get
        End Property

#End Region

    End Class
#End Region
End Class
End Namespace
