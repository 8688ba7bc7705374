' Puts one MiDataGis source and any number of database-backed sources behind a single IGisData,
' and sends each call to the source that owns the table involved. TableManager is the shared
' registry: most temp tables made here are recorded against the table they came from, and later
' calls resolve a name through it to find the owning source, schema and type. When a link or
' selection spans two kinds of source, key values or rows are copied across, DBMS tables are
' opened live in MiDataGis, and either MiDataGis or the target source finishes the work. SessionId
' lives in Globals, so session suffixes and %SESSIONID% placeholders follow the last constructor
' call. The nested TableInfo, ColumnInfo, ColumnsInfo and RowsInfo wrappers find their real table
' lazily, by name, through TableManager.
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.IGis
Imports CynoDor.Contracts.Gis.IGisData
Imports CynoDor.Extensions

Namespace Gis.Mix
''' <summary>
''' Dispatcher over all registered sources. It holds no table data itself, only MiDataGis, the
''' selection wrapper and the multi-join counter, and it looks up everything else in TableManager on
''' each call.
''' </summary>
Public Class Data
    Inherits BaseDataGis

    ''' <summary>
    ''' Reads the process-wide Globals.SessionId, not a field, so every instance sees the value the
    ''' latest constructor stored. The value is used as the "_"-prefixed suffix of session tables
    ''' and as the %SESSIONID% replacement.
    ''' </summary>
    Public ReadOnly Property SessionId As String
        Get
            Return Globals.SessionId
        End Get
    End Property

    ''' <summary>
    ''' The key column name always comes from MiDataGis, whichever source owns the table at hand.
    ''' </summary>
    Public Overrides ReadOnly Property KeyColName As String
        Get
            Return MiDataGis.KeyColName
        End Get
    End Property

    Public Overrides ReadOnly Property Selection As ISelection
        Get
            Return _Selection
        End Get
    End Property
    ''' <summary>
    ''' Built with Me so the wrapper can reach TableManager and MiDataGis; on each access it decides
    ''' which source's selection is the live one.
    ''' </summary>
    Private _Selection As SelectionInfo = New SelectionInfo(Me)
    Public ReadOnly Property MiDataGis As CynoDor.Gis.MapInfo.Data
        Get
            Return _MiDataGis
        End Get
    End Property
    Private _MiDataGis As CynoDor.Gis.MapInfo.Data
    ''' <summary>
    ''' Running number for intermediate multi-join tables. Each chained call advances it by the
    ''' number of links, so a later call in this instance numbers its intermediates after the
    ''' previous call's last one.
    ''' </summary>
    Private Property MultiJoinId As Integer = 0

    ''' <summary>
    ''' MiDataGis is registered in TableManager before any other source, so lookups that end at it
    ''' work even when no database tables are given.
    ''' </summary>
    Public Sub New(miDataGis As CynoDor.Gis.MapInfo.Data, sessionId As String)
        _MiDataGis = miDataGis
        Globals.SessionId = sessionId
        ' Add Mi-Gis to TableManager
        TableManager.AddGis(miDataGis)
    End Sub

    ''' <summary>
    ''' Each TableInfo entry becomes a base table in TableManager. Passing Nothing registers only
    ''' MiDataGis, the same as the two-argument constructor.
    ''' </summary>
    Public Sub New(tables As IEnumerable(Of TableManager.TableInfo), miDataGis As CynoDor.Gis.MapInfo.Data, sessionId As String)
        _MiDataGis = miDataGis
        Globals.SessionId = sessionId
        ' Add Mi-Gis to TableManager
        TableManager.AddGis(miDataGis)
        If tables Is Nothing Then Return
        ' Add Db-Gis to TableManager
        For Each tbl In tables
            TableManager.AddBaseTable(tbl)
        Next
    End Sub

    Private Function GetBaseTableGis(tblName As String) As IGisData
        Return TableManager.GetBaseTableGis(tblName, True)
    End Function

    Private Function GetTempTableGis(tblName As String) As IGisData
        Return TableManager.GetTempTableGis(tblName)
    End Function

    Private Function GetBaseTable(tblName As String) As ITable
        Return TableManager.GetBaseTable(tblName, True)
    End Function

    Private Function GetTempTable(tblName As String) As ITable
        Return TableManager.GetTempTable(tblName)
    End Function

    ''' <summary>
    ''' Builds only a wrapper that holds the name. The real table is found through TableManager the
    ''' first time a member is used, so naming a table that is not yet registered does not fail
    ''' here.
    ''' </summary>
    Public Overrides Function Table(name As String) As ITable
        Return Table(name, "")
    End Function
    Public Overrides Function Table(name As String, schema As String) As ITable
        Return New TableInfo(name, schema, Me)
    End Function

    ''' <summary>
    ''' Defaults fixQuotes to True, so where clauses written in double-quote style are converted for
    ''' database tables.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String) As ITable
        Return CreateTempTable(sourceTab, resultTab, sqlWhere, True)
    End Function
    ''' <summary>
    ''' Resolves the base table behind sourceTab and lets that base table's source build the
    ''' filtered copy. resultTab is then registered against the same base, so later calls on
    ''' resultTab reach that source. For Dbms and View tables with fixQuotes set, single quotes are
    ''' doubled first and double quotes then become single: NAME = "O'Hara" turns into NAME =
    ''' 'O''Hara'. Doing the steps in the other order would double the new delimiters as well.
    ''' </summary>
    Public Overloads Function CreateTempTable(sourceTab As String, resultTab As String, sqlWhere As String, fixQuotes As Boolean) As ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim tabInf As IGisData = TableManager.GetBaseTableGis(baseTableName, False)

        If fixQuotes AndAlso {TableType.Dbms, TableType.View}.Contains(tabInf.Table(baseTableName).TableType) Then
            sqlWhere = sqlWhere.Replace("'", "''").Replace("""", "'")
        End If

        Dim res = tabInf.CreateTempTable(sourceTab, resultTab, sqlWhere)
        ' A Nothing result is not registered, so a failed copy leaves no name in TableManager.
        If res.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' Passes keyColumnName, keyValue and isEqual unchanged to the source owning the base table of
    ''' sourceTab, then ties resultTab to that base.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, keyColumnName As String, keyValue As String, isEqual As Boolean) As ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim res = GetBaseTableGis(baseTableName).CreateTempTable(sourceTab, resultTab, keyColumnName, keyValue, isEqual)
        If res.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' Unlike the other overloads, the owner is found from sourceTab as a temp table, and resultTab
    ''' is registered against sourceTab itself rather than a resolved base name.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, index As Integer) As ITable
        Dim res = GetTempTableGis(sourceTab).CreateTempTable(sourceTab, resultTab, index)
        If res.IsNotNull Then TableManager.Add(resultTab, sourceTab)
        Return res
    End Function

    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo) As ITable
        ' Passes orderBy as Nothing; the next overload then supplies an empty where.
        Return CreateTempTable(sourceTab, resultTab, linkInfos, CStr(Nothing))
    End Function

    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, orderBy As String) As ITable
        Return CreateTempTable(sourceTab, resultTab, linkInfos, "", orderBy)
    End Function

    ''' <summary>
    ''' Central link dispatcher. A single link between tables with the same GisId is handed whole to
    ''' that source. A single link across sources goes to the join path or the graphical path,
    ''' chosen by Verbindung. Two or more links, or none at all, are chained one at a time by
    ''' CreateTempTableMultijoin. where must not be Nothing, because it is searched for %SESSIONID%.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, linkInfos() As ILink.LinkInfo, ByVal where As String, orderBy As String) As ITable
        If linkInfos.IsNull Then Throw New NullReferenceException(Resources.Resources.ERR_0065)
        If sourceTab.IsNull Then Throw New NullReferenceException(Resources.Resources.ERR_0066)

        ' Example with SessionId 42: a where of "T.NAME = 'TAB%SESSIONID%'" becomes "T.NAME =
        ' 'TAB_42'".
        where = where.Replace("%SESSIONID%", "_" & SessionId)

        Dim res As ITable
        If linkInfos.Length = 1 Then
            Dim linkInfo As ILink.LinkInfo = linkInfos.First
            Dim vonTab = TableManager.GetTempTable(linkInfo.VonTab)
            Dim nachTab = TableManager.GetTempTable(linkInfo.NachTab)

            ' Read before the link runs, because a newly registered cross-source resultTab takes
            ' its schema from NachTab.
            Dim nachTabSchema = TableManager.GetTableSchema(linkInfo.NachTab)

            ' Equal GisId means both ends live in one source, which can run the whole link itself
            ' with the unchanged where and orderBy.
            If vonTab.GisId = nachTab.GisId Then
                ' Verknüpfung zu Tabelle des gleichen DbmsType
                res = vonTab.DataGis.CreateTempTable(sourceTab, resultTab, linkInfos, where, orderBy)
            Else
                ' Verknüpfung zwischen verschiedenen Tabellen-Typen
                If linkInfo.Verbindung = ILink.LinkVerbindung.Join Then
                    res = CreateTempTableMixJoin(sourceTab, resultTab, linkInfo, where, orderBy)
                Else
                    res = CreateTempTableMixGraphical(sourceTab, resultTab, linkInfo, where, orderBy)
                End If
                ' A cross-source result that TableManager does not yet know as a temp table is
                ' registered as a base table. It gets NachTab's schema and NachTab's source, so
                ' resultTab later resolves to the source holding the NachTab side.
                If res.IsNotNull AndAlso Not TableManager.ContainsTempTable(resultTab) Then
                    TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = resultTab, .Schema = nachTabSchema, .DataGis = nachTab.DataGis})
                End If
            End If

            ' The result is tied to NachTab, not to sourceTab, in both the same-source and
            ' cross-source cases.
            If res.IsNotNull Then TableManager.Add(resultTab, linkInfo.NachTab)

        Else
            res = CreateTempTableMultijoin(sourceTab, resultTab, linkInfos, where, orderBy)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Splits a chain of links into single-link calls, each reading the previous step's output.
    ''' Example with MultiJoinId 0 and three links: step 1 reads sourceTab into TmpMultiJoin
    ''' followed by 1; step 2 reads that into TmpMultiJoin followed by 2; step 3 reads that into
    ''' resultTab. MultiJoinId then ends at 3. The same where and orderBy go to every step, and an
    ''' empty array runs no step at all.
    ''' </summary>
    Private Function CreateTempTableMultijoin(sourceTab As String, resultTab As String,
                                              linkInfos() As ILink.LinkInfo, where As String, orderBy As String) As ITable
        Dim counter = 0
        Dim newId As Integer = MultiJoinId
        Dim vonSourceTab As String
        Dim nachSourceTab As String
        Dim todropTabs As New List(Of String)
        For Each linkInfo In linkInfos
            counter += 1
            newId += 1

            If counter = 1 AndAlso linkInfos.Length > 1 Then
                vonSourceTab = sourceTab
                nachSourceTab = TmpMultiJoin & newId
                todropTabs.Add(nachSourceTab)
            ElseIf counter < linkInfos.Length Then
                vonSourceTab = TmpMultiJoin & (newId - 1)
                nachSourceTab = TmpMultiJoin & newId
                todropTabs.Add(nachSourceTab)
            Else
                vonSourceTab = TmpMultiJoin & (newId - 1)
                nachSourceTab = resultTab

            End If

            ' Each link is wrapped in a one-element array, so every step takes the dispatcher's
            ' single-link branch with its own same-source or cross-source handling.
            CreateTempTable(vonSourceTab, nachSourceTab, linkInfo.ToNewArray, where, orderBy)
        Next

        ' Stored after the loop, so the next multi-join call starts numbering after this call's
        ' last step.
        MultiJoinId = newId

        ' Returns a new wrapper for resultTab by name instead of the last step's return value.
        Return Table(resultTab)
    End Function

    ''' <summary>
    ''' Joins across sources by moving key data to the side that can run the join. The link is
    ''' cloned because VonTab is rewritten below to point at an intermediate table, and the caller's
    ''' array must keep the original name. Only the three von/nach pairings below are handled; any
    ''' other pairing returns Nothing.
    ''' </summary>
    Private Function CreateTempTableMixJoin(sourceTab As String, resultTab As String,
                                            linkInfo As ILink.LinkInfo, where As String, orderBy As String) As ITable

        Dim res As ITable = Nothing

        Dim sourceLinkInf As ILink.LinkInfo = linkInfo.Clone

        Dim vonTableName As String = sourceLinkInf.VonTab
        Dim nachTableName As String = sourceLinkInf.NachTab
        Dim vonTabInf As ITable = TableManager.GetTempTable(vonTableName)
        Dim nachTabInf As ITable = TableManager.GetTempTable(nachTableName)
        Dim sourceTabInf As ITable = TableManager.GetTempTable(sourceTab)
        Dim vonTableKey As String = sourceLinkInf.VonTabKey
        Dim nachTableKey As String = sourceLinkInf.NachTabKey
        Dim tmpTab As ITable = Nothing

        ' The intermediate name comes from VonTab; for example, VonTab Roads gives Roads_Sel. A
        ' table left under that name in VonTab's source is dropped before the name is reused
        ' below.
        Dim selTabName As String = $"{vonTableName}_Sel"
        vonTabInf.DataGis.Table(selTabName).Drop()
        If vonTabInf.TableType.IsDb AndAlso nachTabInf.TableType.IsMi Then
            ' With exactly one source row, the join reduces to a key lookup. The VonTabKey value
            ' is read with a scalar query that honours where, and MiDataGis copies the NachTab
            ' rows whose NachTabKey equals it. Zero rows or several rows take the selection route
            ' instead.
            Dim keyValueCount = sourceTabInf.Rows.Count
            If keyValueCount = 1 Then
                '======================================
                ' Temporärer MapInfo-Table:
                '======================================
                Dim vonTableKeyValue As String = sourceTabInf.ExecuteScalar($"SELECT {sourceTabInf.Column(vonTableKey).NameSql} FROM {sourceTabInf.NameSql}{If(where.IsNotEmpty(True), $" WHERE {where}", "")}", True).ConvertToString("")
                res = MiDataGis.CreateTempTable(nachTableName, resultTab, nachTableKey, vonTableKeyValue, True)
            Else
                '=========================================
                '  Select 
                '=========================================

                ' Selection table in vonTableInfo-Dbms anlegen

                Try
                    ' The filtered source copy goes through this class's own CreateTempTable, so
                    ' it is built in the von source, converted for quotes and registered in
                    ' TableManager.
                    Dim tmpSelT As ITable = CreateTempTable(sourceTab, selTabName, where)
                    ' The copy is opened live in MiDataGis with only VonTabKey as its query, and
                    ' NoAddToBaseTableList keeps it out of the base-table list.
                    Dim tblParams As New ITable.TableParams With
                    {
                        .CloseIfOpen = True,
                        .AddToTempTabListe = True,
                        .TableType = vonTabInf.TableType,
                        .DbmsId = vonTabInf.GisId,
                        .DbmsOpenType = ITable.DbmsOpenType.Live,
                        .DbmsTable = tmpSelT.UserTableName,
                        .DbmsSchema = tmpSelT.Schema,
                        .DbmsQuery = vonTableKey,
                        .NoAddToBaseTableList = True
                    }
                    Table(selTabName).OpenTable(tblParams)

                    ' Join-Info Von-Tabellenname umbenennen (_SEL)
                    sourceLinkInf.VonTab = selTabName

                    ' With VonTab now pointing at the live copy, MiDataGis runs the join between
                    ' two tables it has open.
                    res = MiDataGis.CreateTempTable(selTabName, resultTab, {sourceLinkInf}, where, orderBy)
                Finally
                End Try
            End If
        ElseIf vonTabInf.TableType.IsMi AndAlso nachTabInf.TableType.IsDb Then
            '==============================================
            ' Dbms-Selection Table in Mi einlesen
            '==============================================
            tmpTab = nachTabInf.DataGis.Table(selTabName)
            ' The table of that name in NachTab's source is closed before it is overwritten by the
            ' save below.
            tmpTab.Close()
            ' Only the VonTabKey column of the where-filtered source is copied into the
            ' sourceTabKeys temp table.
            Dim tmpSelBase As ITable = CreateTempTable(sourceTab, "sourceTabKeys", {vonTableKey}.ToList, where)
            Dim message As String = ""
            Dim tableParams As New ITable.TableParams With {.TableType = tmpTab.TableType,
            .Name = tmpSelBase.Name,
            .DbmsTable = tmpTab.UserTableName,
            .DbmsSchema = tmpTab.Schema,
            .DbmsId = tmpTab.GisId}
            ' Writes the key table into NachTab's source under tmpTab's user table name, so the
            ' keys and NachTab sit in one source; the key table is closed right after.
            tmpSelBase.SaveAsDbmsTable(tableParams, message)
            tmpSelBase.Close()

            '=========================================
            '  Select
            '=========================================

            ' Join-Info Von-Tabellenname umbenennen (_SEL)
            sourceLinkInf.VonTab = tmpTab.UserTableName

            ' NachTab's own source now joins the key copy against NachTab.
            res = nachTabInf.DataGis.CreateTempTable(tmpTab.UserTableName, resultTab, {sourceLinkInf}, where, orderBy)
        ElseIf vonTabInf.TableType.IsDb AndAlso nachTabInf.TableType.IsDb Then
            '==============================================
            ' Beide Tabellen sind Dbms-Tabellen
            '==============================================
            Try
                ' Database to database across sources: the filtered source is copied, read into
                ' memory and recreated in NachTab's source. When both sides have the same table
                ' type, every column is carried; otherwise only VonTabKey is. RowId is stripped
                ' from the DataTable before it is written into the other source.
                tmpTab = CreateTempTable(sourceTab, "tmpViewJoinDb", where)
                Dim dt = tmpTab.GetDataTable(If(vonTabInf.TableType = nachTabInf.TableType, Nothing, {vonTableKey})).RemoveColumn(RowId)
                tmpTab.Close()

                ' tmpTblJoinDb is created in the source that owns NachTab's base table.
                Dim newTabInf = TableManager.GetBaseTableGis(nachTabInf.Name, False).CreateTableFromDataTable("tmpTblJoinDb", dt)

                sourceLinkInf.VonTab = newTabInf.UserTableName

                ' Re-enters the dispatcher with the copy as VonTab, so the link now starts from a
                ' table in NachTab's own source.
                res = CreateTempTable(newTabInf.UserTableName, resultTab, {sourceLinkInf}, where, orderBy)

            Finally
                ' The filtered copy is dropped even when the transfer above throws.
                If tmpTab IsNot Nothing Then tmpTab.Drop()
            End Try
        End If

        Return res
    End Function

    ''' <summary>
    ''' Handles links whose Verbindung is not Join. As in the join path, the link is cloned before
    ''' VonTab is rewritten. Pairings other than the three below return Nothing.
    ''' </summary>
    Private Function CreateTempTableMixGraphical(sourceTab As String, resultTab As String,
                                             linkInfo As ILink.LinkInfo, where As String, orderBy As String) As ITable
        Dim res As ITable = Nothing

        Dim sourceLinkInf As ILink.LinkInfo = linkInfo.Clone

        Dim vonTableName As String = sourceLinkInf.VonTab
        Dim nachTableName As String = sourceLinkInf.NachTab
        Dim vonTabInf As ITable = TableManager.GetTempTable(vonTableName)
        Dim nachTabInf As ITable = TableManager.GetTempTable(nachTableName)
        Dim tmpSourceTab As ITable = Nothing
        Dim tmpTab As ITable = Nothing

        If vonTabInf.TableType.IsDb AndAlso nachTabInf.TableType.IsMi Then
            '==============================================
            ' Filtern der Tabelle über Sql
            ' sourceTab wird nach resultTab kopiert
            ' selektierte Rows werden geometrisch gefiltert
            ' Umwandeln in Mix-Filterung
            '==============================================

            Dim vonTableKeyInf As ITable.IColumn = vonTabInf.GetPrimaryKey(True)
            Try
                ' zu verknüpfende Tantabelle ist eine DB-Tab
                tmpSourceTab = CreateTempTable(sourceTab, "tmpViewSelDb", where)
                ' The filtered copy tmpViewSelDb is opened live in MiDataGis with the von primary
                ' key as its query, plus the Object column when the copy is mappable.
                Dim tblParams As New ITable.TableParams With
                {
                    .CloseIfOpen = True,
                    .AddToTempTabListe = True,
                    .TableType = tmpSourceTab.TableType,
                    .DbmsId = tmpSourceTab.GisId,
                    .DbmsOpenType = ITable.DbmsOpenType.Live,
                    .DbmsTable = tmpSourceTab.UserTableName,
                    .DbmsSchema = tmpSourceTab.Schema,
                    .DbmsQuery = vonTableKeyInf.NameSql & If(tmpSourceTab.Mappable, ",Object", ""),
                    .NoAddToBaseTableList = True
                }
                Table(tmpSourceTab.Name).OpenTable(tblParams)

                sourceLinkInf.VonTab = tmpSourceTab.Name

                ' MiDataGis builds resultTab from the live copy; the dispatcher then registers it
                ' against NachTab.
                res = MiDataGis.CreateTempTable(tmpSourceTab.Name, resultTab, {sourceLinkInf}, where, orderBy)
            Finally
            End Try

        ElseIf vonTabInf.TableType.IsMi AndAlso nachTabInf.TableType.IsDb Then
            '==============================================
            ' Filtern der Tabelle graphisch
            ' sourceTab wird nach resultTab kopiert
            ' selektierte Rows werden nach ALLEN Dbms 
            ' kopiert und über Sql gefiltert
            '==============================================
            Dim nachTableKeyInf As ITable.IColumn = nachTabInf.GetPrimaryKey(True)
            Try
                ' VonTab is a Mi table, so MiDataGis evaluates the link itself into tmpMISel. Only
                ' NachTab's primary-key values are kept from it, marked as the DataTable's primary
                ' key, with RowId removed.
                tmpSourceTab = MiDataGis.CreateTempTable(sourceTab, "tmpMISel", {sourceLinkInf}, where, orderBy)
                Dim dt = tmpSourceTab.GetDataTable({nachTableKeyInf.Name}).SetPrimaryKey(nachTableKeyInf.Name).RemoveColumn(RowId)

                ' The key rows become resultTab in NachTab's source through
                ' CreateTempTableFromDataTable, which also strips RowId for Access sources.
                res = CreateTempTableFromDataTable(resultTab, nachTableName, dt)

            Finally
                ' tmpMISel is dropped whether or not building the result succeeded.
                If tmpSourceTab IsNot Nothing Then tmpSourceTab.Drop()
            End Try
        ElseIf vonTabInf.TableType.IsDb AndAlso nachTabInf.TableType.IsDb Then
            '==============================================
            ' zu verknüpfende Tabellen sind DB-Tabs
            ' Alle selektierten Rows werden nach resultTab
            ' kopiert und geometrisch gefiltert
            ' Umwandeln in Mix-Filterung
            '==============================================
            Dim vonTableKeyInf As ITable.IColumn = vonTabInf.GetPrimaryKey(True)
            Dim nachTableKeyInf As ITable.IColumn = nachTabInf.GetPrimaryKey(True)

            ' Both ends are database tables in different sources; the where-filtered source is
            ' copied to tmpViewGeomDb in both sub-cases below.
            tmpSourceTab = CreateTempTable(sourceTab, "tmpViewGeomDb", where)

            ' With the same table type, all filtered rows are copied into tmpTblGeomDb in
            ' NachTab's source and the link is rerun there. With different types, MiDataGis
            ' evaluates the link and only NachTab's keys are carried over.
            If vonTabInf.TableType = nachTabInf.TableType Then
                ' select in Dbms-Table sourceTab -> nachTab(Dbms)
                Try
                    ' The source copy is closed once its rows are in memory; the Finally drops it.
                    Dim dt = tmpSourceTab.GetDataTable.SetPrimaryKey(vonTableKeyInf.Name).RemoveColumn(RowId)
                    tmpSourceTab.Close()

                    ' Dbms-Table von nachTableName mit Selektion einlesen
                    Dim newTabInf = TableManager.GetBaseTableGis(nachTabInf.Name, False).CreateTableFromDataTable("tmpTblGeomDb", dt)

                    sourceLinkInf.VonTab = newTabInf.UserTableName

                    ' Re-enters the dispatcher from the copy that now lives in NachTab's source.
                    res = CreateTempTable(newTabInf.UserTableName, resultTab, {sourceLinkInf}, where, orderBy)

                Finally
                    If tmpSourceTab IsNot Nothing Then tmpSourceTab.Drop()
                End Try
            Else
                ' select von Dbms-Table sourceTab -> nachTab(MapInfo)
                Try
                    ' Dbms-Table von sourceTabInfo in MapInfo öffnen
                    ' Bei Views muss der PrimaryKey ausgegeben werden, auch wenn damit kein Index möglich ist (max. 255 Characters)
                    Dim tableParams As New ITable.TableParams With
                    {
                        .CloseIfOpen = True,
                        .AddToTempTabListe = True,
                        .TableType = tmpSourceTab.TableType,
                        .DbmsId = tmpSourceTab.GisId,
                        .DbmsOpenType = ITable.DbmsOpenType.Live,
                        .DbmsTable = tmpSourceTab.UserTableName,
                        .DbmsSchema = tmpSourceTab.Schema,
                        .DbmsQuery = vonTableKeyInf.NameSql & If(tmpSourceTab.Mappable, ",Object", ""),
                        .NoAddToBaseTableList = True
                    }
                    ' The filtered copy is opened live in MiDataGis by the von key, plus Object
                    ' when mappable. The link then runs there into tmpMISel.
                    Table(tmpSourceTab.Name).OpenTable(tableParams)

                    sourceLinkInf.VonTab = tmpSourceTab.Name

                    ' Temporäre Selection mit Rows der sourceTab-Dbms-Sql Daten
                    tmpTab = MiDataGis.CreateTempTable(tmpSourceTab.Name, "tmpMISel", {sourceLinkInf}, where, orderBy)

                    ' Den Dbms-Table von nachTableName mit den Dbms-Rows der Mi-Selection hinzufügen
                    Dim dt = tmpTab.GetDataTable({nachTableKeyInf.Name}).SetPrimaryKey(nachTableKeyInf.Name).RemoveColumn(RowId)

                    ' Both temporary tables are dropped as soon as the NachTab keys are in memory.
                    If tmpTab IsNot Nothing Then tmpTab.Drop()
                    If tmpSourceTab IsNot Nothing Then tmpSourceTab.Drop()

                    ' Sql-Table in nachTableName einfügen
                    res = CreateTempTableFromDataTable(resultTab, nachTableName, dt)

                Finally
                    ' Also reached when a step above throws, so the temporary tables do not
                    ' outlive the call.
                    If tmpTab IsNot Nothing Then tmpTab.Drop()
                    If tmpSourceTab IsNot Nothing Then tmpSourceTab.Drop()
                End Try

            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Copies only the listed columns of sourceTab, in the source owning its base table, and ties
    ''' resultTab to that base.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String)) As ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim res = GetBaseTableGis(baseTableName).CreateTempTable(sourceTab, resultTab, colList)
        If res.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' Same as above with a filter. where is passed unchanged, without the quote conversion that
    ''' the fixQuotes overload applies.
    ''' </summary>
    Public Overrides Function CreateTempTable(sourceTab As String, resultTab As String, colList As List(Of String), where As String) As ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim res = GetBaseTableGis(baseTableName).CreateTempTable(sourceTab, resultTab, colList, where)
        If res.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' Both tables must have the same GisId, and that source builds the link table. Tables from
    ''' different sources raise NotImplementedException. The result is registered against
    ''' sourceTab1.
    ''' </summary>
    Public Overrides Function CreateTempTableLink(sourceTab1 As String, sourceTab2 As String, linkCols() As CreateTempTableLinkCols, resultTab As String) As ITable
        Dim res As ITable
        Dim sourceTabInf1 As ITable = TableManager.GetTempTable(sourceTab1)
        Dim sourceTabInf2 As ITable = TableManager.GetTempTable(sourceTab2)
        If sourceTabInf1.GisId = sourceTabInf2.GisId Then
            ' Tabellen des gleichen DbmsTypes
            res = sourceTabInf1.DataGis.CreateTempTableLink(sourceTab1, sourceTab2, linkCols, resultTab)
        Else
            ' Tabellen unterschiedlichen DbmsTypes
            Throw New NotImplementedException("CreateTempTableTableLink mit unterschiedlicher Datenherkunft")
        End If
        If res.IsNotNull Then TableManager.Add(resultTab, sourceTab1)
        Return res
    End Function

    ''' <summary>
    ''' Builds resultTab from an in-memory DataTable in the source owning baseTableName. For an
    ''' Access source the RowId column is removed first; Dbms and any other type get the DataTable
    ''' as given. The result is not registered in TableManager here; callers such as CopySelection
    ''' do that themselves.
    ''' </summary>
    Public Overrides Function CreateTempTableFromDataTable(resultTab As String, baseTableName As String, resultTabDt As DataTable) As ITable
        Dim dataGis As IGisData = GetBaseTableGis(baseTableName)
        Select Case dataGis.GisType
            Case IGis.GisType.Dbms
                ' Tabellen des gleichen DbmsTypes
            Case IGis.GisType.Access
                ' row_id aus resultTab entfernen, wird von MapInfo wieder erzeugt
                resultTabDt.RemoveColumn(RowId)
        End Select

        Return dataGis.CreateTempTableFromDataTable(resultTab, baseTableName, resultTabDt)
    End Function


    ''' <summary>
    ''' Builds a one-record table in the source of sourceTab's base table and ties the result to
    ''' that base.
    ''' </summary>
    Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, valKeyColName As String, keyValue As Object, isEqual As Boolean) As ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim res = GetBaseTableGis(baseTableName).CreateTempTableFromNewRecord(sourceTab, resultTab, valKeyColName, keyValue, isEqual)
        If res.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' Same with several column and value pairs, passed through as the ParamArray.
    ''' </summary>
    Public Overrides Function CreateTempTableFromNewRecord(sourceTab As String, resultTab As String, ParamArray keyValues As KeyValuePair(Of String, Object)()) As ITable
        Dim baseTableName As String = TableManager.GetBaseTableName(sourceTab, False)
        Dim res = GetBaseTableGis(baseTableName).CreateTempTableFromNewRecord(sourceTab, resultTab, keyValues)
        If res.IsNotNull Then TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' Uses the source of the current selection's base table and registers the result under that
    ''' base name. When no base table has been set, that name comes from the MiDataGis selection.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String) As ITable
        Dim res = TableManager.GetBaseTableGis(Selection.BaseTableName, False).CreateTempTableFromSelection(resultTab)
        If res.IsNotNull Then TableManager.Add(resultTab, Selection.BaseTableName)
        Return res
    End Function

    Public Overrides Function CreateTempTableFromSelection(resultTab As String, colList As List(Of String)) As ITable
        Dim res = TableManager.GetBaseTableGis(Selection.BaseTableName, False).CreateTempTableFromSelection(resultTab, colList)
        If res.IsNotNull Then TableManager.Add(resultTab, Selection.BaseTableName)
        Return res
    End Function

    ''' <summary>
    ''' How the selection becomes resultTab depends on the requested tableType. A Mi type copies the
    ''' MiDataGis selection directly. Otherwise, a selection held by a database source is copied
    ''' there, while a Mi selection over a database table is reduced to its key values and written
    ''' into the database as a new table.
    ''' </summary>
    Public Overrides Function CreateTempTableFromSelection(resultTab As String, primaryKeyCol As String, tableType As TableType) As ITable
        Dim res As ITable
        If tableType.IsMi Then
            res = MiDataGis.CreateTempTableFromSelection(resultTab)
        Else
            Dim dataGis = GetBaseTableGis(Selection.BaseTableName)
            If Selection.BaseTableType.IsDb Then
                res = dataGis.CreateTempTableFromSelection(resultTab)
            Else
                ' Example: with primaryKeyCol empty and a base table keyed on ID, only the ID
                ' column of the MiDataGis selection is copied.
                If primaryKeyCol.IsEmpty Then primaryKeyCol = dataGis.Table(MiDataGis.Selection.BaseTableName).PrimaryKeyColumn
                Dim dt As DataTable = MiDataGis.Selection.Data(New List(Of String) From {primaryKeyCol})
                res = CreateTempTableFromDataTable(resultTab, MiDataGis.Selection.BaseTableName, dt)
            End If
            ' The database source's default selection table is registered against the selection's
            ' base table too, so it resolves by name later.
            TableManager.Add(dataGis.DefaultSelectionTableName, Selection.BaseTableName)
        End If

        If res.IsNotNull Then TableManager.Add(resultTab, Selection.BaseTableName)
        Return res
    End Function

    Public Overrides Function CreateTempTableFromTable(sourceTab As String, resultTab As String, baseTableName As String) As ITable
        ' The source of baseTableName copies sourceTab, and resultTab is tied to baseTableName.
        Dim res = TableManager.GetBaseTableGis(baseTableName, True).CreateTempTableFromTable(sourceTab, resultTab, baseTableName)
        TableManager.Add(resultTab, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' On success the selection wrapper records that source's table type and the base name, which
    ''' makes that source's selection the one reported.
    ''' </summary>
    Public Overrides Function CreateSelectionFromTable(tableName As String, baseTableName As String) As Boolean
        Dim dataGis As IGisData = TableManager.GetBaseTableGis(baseTableName, False)
        Dim res As Boolean = dataGis.CreateSelectionFromTable(tableName, baseTableName)
        If res Then Selection.Set(dataGis.GetTableType, baseTableName)
        Return res
    End Function

    ''' <summary>
    ''' The owner is found through the temp table's source, and the base name recorded is the one
    ''' TableManager resolves for tableName.
    ''' </summary>
    Public Overrides Function CreateSelectionFromTable(tableName As String, keyCol As String, indList As ArrayList) As Boolean
        Dim sourceTabInf As ITable = TableManager.GetTempTable(tableName)
        Dim res As Boolean = sourceTabInf.DataGis.CreateSelectionFromTable(tableName, keyCol, indList)
        If res Then Selection.Set(sourceTabInf.TableType, TableManager.GetBaseTableName(tableName, False))
        Return res
    End Function

    ''' <summary>
    ''' Builds a Mi selection from the rows of tableName whose keyCol value is in indList. Mi tables
    ''' go straight to MiDataGis. Database tables are first opened live in MiDataGis, or refreshed
    ''' when already open, with the base key column plus OBJECT when mappable. A mappable base is
    ''' then selected graphically from the row matching the first indList value, so indList needs at
    ''' least one entry there; a non-mappable base is selected by key values.
    ''' </summary>
    Public Overrides Function CreateSelectionMiFromTable(tableName As String, keyCol As String, indList As ArrayList) As Boolean
        Dim res As Boolean
        Dim tmpTabInf = TableManager.GetTempTable(tableName)
        If tmpTabInf.TableType.IsMi Then
            res = MiDataGis.CreateSelectionMiFromTable(tableName, keyCol, indList)
        Else
            Dim baseTableName As ITable = TableManager.GetBaseTable(tableName, True)
            Dim miTab = MiDataGis.Table(tableName)
            If Not miTab.Open Then
                Dim tableParams As New ITable.TableParams With {.TableType = tmpTabInf.TableType,
                                                            .DbmsOpenType = ITable.DbmsOpenType.Live,
                                                            .DbmsSchema = tmpTabInf.Schema,
                                                            .DbmsQuery = baseTableName.Column(baseTableName.PrimaryKeyColumn).NameSql & If(tmpTabInf.Mappable, ",OBJECT", ""),
                                                            .DbmsId = tmpTabInf.GisId}
                Select Case tmpTabInf.TableType
                    Case TableType.Dbms, TableType.TempMix
                        tableParams.DbmsTable = tmpTabInf.UserTableName
                    Case TableType.View
                        ' View names are passed in upper case, Dbms and TempMix names as they are;
                        ' any other type leaves DbmsTable unset.
                        tableParams.DbmsTable = tmpTabInf.UserTableName.ToUpper
                End Select
                tableParams.NoAddToBaseTableList = True ' Tabelle wird nicht in die BaseTableList aufgenommen, weil dieses bereits schon in TableManager.GetTempTable(baseTable) geschehen ist
                miTab.OpenTable(tableParams)
            Else
                miTab.Refresh()
            End If

            If baseTableName.Mappable Then
                Dim val As String = indList(0).ToString
                ' Filter by geometry
                Dim tmpSourceTab As ITable = MiDataGis.CreateTempTable(tableName, "tmpCreateSelectionFromTable", keyCol, val, True)
                res = MiDataGis.CreateSelectionFromTableGraphical(tmpSourceTab.Name, baseTableName.Name, Nothing, False)
                tmpSourceTab.Close()
            Else
                ' Filter by KeyValues
                res = MiDataGis.CreateSelectionMiFromTable(tableName, keyCol, indList)
            End If
        End If

        ' Whatever the source, a successful call marks the selection as MapInfo type, so the
        ' wrapper reads it from MiDataGis afterwards.
        If res Then
            Selection.Set(TableType.MapInfo, TableManager.GetBaseTableName(tableName, False))
        End If
        Return res
    End Function

    Public Overrides Function CreateSelectionMiFromTable(tableName As String, baseTableName As String) As Boolean
        ' Passes an empty resultTab.
        Return CreateSelectionMiFromTable(tableName, baseTableName, String.Empty)
    End Function
    ''' <summary>
    ''' For a MapInfo base table, MiDataGis selects directly. Otherwise tableName is resolved in the
    ''' base table's source and opened live in MiDataGis under the same name, with the base key
    ''' column plus OBJECT when mappable, unless it is already open. The selection is then made
    ''' graphically for mappable tables and by key column for the rest; resultTab is handed to
    ''' MiDataGis in both cases.
    ''' </summary>
    Public Overloads Function CreateSelectionMiFromTable(tableName As String, baseTableName As String, resultTab As String) As Boolean
        ' Dbms: tableName = BaseTabName; Replace with original
        Dim baseTabInf As ITable = TableManager.GetBaseTable(baseTableName, True)
        Dim res As Boolean

        Select Case baseTabInf.TableType
            Case TableType.MapInfo
                res = MiDataGis.CreateSelectionMiFromTable(tableName, baseTableName)
            Case Else
                Dim tmpTabInf As ITable = baseTabInf.DataGis.Table(tableName)
                Dim mappable As Boolean = tmpTabInf.Mappable
                Dim keyCol As String = baseTabInf.PrimaryKeyColumn

                If Not MiDataGis.Table(tableName).Open Then
                    Dim tableParams As New ITable.TableParams With {.TableType = baseTabInf.TableType,
                                                                    .DbmsOpenType = ITable.DbmsOpenType.Live,
                                                                    .DbmsTable = tmpTabInf.UserTableName,
                                                                    .DbmsQuery = baseTabInf.Column(keyCol).NameSql & If(mappable, ",OBJECT", ""),
                                                                    .DbmsSchema = tmpTabInf.Schema,
                                                                    .DbmsId = baseTabInf.GisId,
                                                                    .NoAddToBaseTableList = True}
                    MiDataGis.Table(tableName).OpenTable(tableParams)
                Else
                    MiDataGis.Table(tableName).Refresh()
                End If
                If mappable Then
                    res = MiDataGis.CreateSelectionFromTableGraphical(tableName, baseTableName, resultTab, True)
                Else
                    res = MiDataGis.CreateSelectionFromTable(tableName, baseTableName, keyCol, resultTab)
                End If

        End Select


        If res Then
            Selection.Set(TableType.MapInfo, baseTableName)
        End If
        Return res
    End Function

    ''' <summary>
    ''' An iterator, so nothing is looked up until the caller enumerates. All Mi tables are exported
    ''' in one MiDataGis call and yielded first. Each database table is then read on its own, with
    ''' RemoveHiddenColumns applied, so the output follows the kind of source, not the order of
    ''' lstTables. Nothing results are skipped, and a table whose type is neither Mi nor Db is left
    ''' out.
    ''' </summary>
    Public Overrides Iterator Function ExportData(lstTables As List(Of String)) As IEnumerable(Of DataTable)
        Dim tabs = lstTables.Select(Function(tableName) TableManager.GetTempTable(tableName)).
            Select(Function(tblInf) New KeyValuePair(Of TableType, ITable)(tblInf.TableType, tblInf)).ToList
        Dim miTableNames = tabs.Where(Function(tab) tab.Key.IsMi).Select(Function(tab) tab.Value.Name).ToList
        Dim dbTables = tabs.Where(Function(tab) tab.Key.IsDb).Select(Function(tab) tab.Value)

        For Each dt In MiDataGis.ExportData(miTableNames)
            If dt.IsNull Then Continue For
            Yield dt
        Next

        For Each tblInf In dbTables
            Dim dt = tblInf.GetDataTable
            If dt.IsNull Then Continue For
            Yield RemoveHiddenColumns(dt)
        Next
    End Function

    ''' <summary>
    ''' Writes an obsolete note to the protocol on every call. The command is tried on each database
    ''' source in TableManager's order, with FixCommand applied, and the first source that does not
    ''' throw gives the result. A source that throws just moves the loop on. MiDataGis runs the
    ''' command as written only when every database source throws or none exists.
    ''' </summary>
    Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
        Globals.Protocol.Write(New CynoDor.Shared.Error.Base.Info(New Exception($"MixDataGis.Execute is Obsolete! Command: {command}")))

        For Each dataGis In TableManager.GetGisList.Where(Function(g) g.GetTableType.IsDb)
            Try
                Return dataGis.Execute(FixCommand(command), showErrMsg)
            Catch ex As Exception
            End Try
        Next

        Return MiDataGis.Execute(command, showErrMsg)
    End Function

    ''' <summary>
    ''' With a base table, the owning source is targeted directly. A MapInfo-type source gets the
    ''' command as written; all other sources get it through FixCommand. An empty baseTable falls
    ''' back to the try-each overload.
    ''' </summary>
    Public Overrides Function Execute(command As String, baseTable As String, Optional showErrMsg As Boolean = True) As Boolean
        If baseTable.IsEmpty Then Return Execute(command, showErrMsg)
        Dim dataGis As IGisData = TableManager.GetBaseTableGis(baseTable, True)
        Select Case dataGis.GisType
            Case IGis.GisType.MapInfo
                Return dataGis.Execute(command, showErrMsg)
            Case Else
                Return dataGis.Execute(FixCommand(command), showErrMsg)
        End Select
    End Function

    ''' <summary>
    ''' Same routing as the first Execute overload, returning the scalar as a string.
    ''' </summary>
    Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
        Globals.Protocol.Write(New CynoDor.Shared.Error.Base.Info(New Exception($"MixDataGis.ExecuteScalar is Obsolete! Command: {command}")))

        For Each dataGis In TableManager.GetGisList.Where(Function(g) g.GetTableType.IsDb)
            Try
                Return dataGis.ExecuteScalar(FixCommand(command), showErrMsg)
            Catch ex As Exception
            End Try
        Next

        Return MiDataGis.ExecuteScalar(command, showErrMsg)
    End Function

    Public Overrides Function ExecuteScalar(command As String, baseTable As String, Optional showErrMsg As Boolean = True) As String
        ' Same base-table routing as the matching Execute overload.
        If baseTable.IsEmpty Then Return ExecuteScalar(command, showErrMsg)
        Dim dataGis As IGisData = TableManager.GetBaseTableGis(baseTable, True)
        Select Case dataGis.GisType
            Case IGis.GisType.MapInfo
                Return dataGis.ExecuteScalar(command, showErrMsg)
            Case Else
                Return dataGis.ExecuteScalar(FixCommand(command), showErrMsg)
        End Select
    End Function

    ''' <summary>
    ''' Converts a double-quoted command for a database and fills in the session suffix. Example
    ''' with SessionId 42: SELECT * FROM T%SESSIONID% WHERE N = "O'Hara" becomes SELECT * FROM T_42
    ''' WHERE N = 'O''Hara'. Single quotes are doubled before double quotes become single, or the
    ''' new delimiters would be doubled too.
    ''' </summary>
    Private Function FixCommand(command As String) As String
        Return command.Replace("'", "''").Replace(""""c, "'"c).Replace("%SESSIONID%", "_" & SessionId)
    End Function

    ''' <summary>
    ''' Literals are built in double quotes with embedded ones doubled, as MapInfo expects; FixCommand
    ''' and fixQuotes turn them into single quotes, doubling the single quotes inside, for DBMS sources.
    ''' </summary>
    Public Overrides Function HandleQuotes(val As String) As String
        ' Example: Main St gives "Main St", an embedded double quote is doubled, and Nothing
        ' yields an empty pair of quotes.
        Return $"""{val?.Replace("""", """""")}"""
    End Function


    Public Overrides ReadOnly Property GisId As Integer
        Get
            ' Taken from GisType.Mix, so every instance of this class reports the same id.
            Return CInt(GisType)
        End Get
    End Property

    Public Overrides ReadOnly Property GisType As GisType
        Get
            Return IGis.GisType.Mix
        End Get
    End Property

    Public Overrides Function GetColumnFunctionTempValue(selTableName As String, baseTableName As String, columnName As String, fkt As String) As Object
        ' Delegates the aggregate to the source that owns baseTableName.
        Dim res = GetBaseTableGis(baseTableName).GetColumnFunctionTempValue(selTableName, baseTableName, columnName, fkt)
        Return res
    End Function

    ''' <summary>
    ''' Each name goes through the lazy TableInfo wrapper, so every DataTable comes from whichever
    ''' source owns that table.
    ''' </summary>
    Public Overrides Function GetDataSet(lstTables As List(Of String)) As DataSet
        Dim dst As New DataSet
        For Each tabName As String In lstTables
            Dim dt As DataTable = Table(tabName).GetDataTable()
            CynoDor.Data.ADO.Tools.AddDataTable(dt, dst)
        Next
        Return dst
    End Function

    ''' <summary>
    ''' Both base tables must share a GisId, and that one source computes the value. Tables from
    ''' different sources raise NotImplementedException.
    ''' </summary>
    Public Overrides Function GetColumnFromTableFunctionTempValue(selTableName As String, baseTableName As String, fromSelTableName As String, fromBaseTableName As String, columnName As String, fkt As String, linkInfos() As ILink.LinkInfo) As Object
        Dim baseTableGis As IGisData = TableManager.GetBaseTableGis(baseTableName, False)
        Dim fromBaseTableGis As IGisData = TableManager.GetBaseTableGis(fromBaseTableName, False)
        If baseTableGis.GisId <> fromBaseTableGis.GisId Then
            Throw New NotImplementedException("GetColumnFromTableFunctionTempValue mit unterschiedlichen TableTypes")
        End If

        Return baseTableGis.GetColumnFromTableFunctionTempValue(selTableName, baseTableName, fromSelTableName, fromBaseTableName, columnName, fkt, linkInfos)
    End Function

    ''' <summary>
    ''' Runs in two passes. First, each temp table registered in TableManager is closed in
    ''' MiDataGis, its table is dropped only when its user table name ends with the session id, and
    ''' its registration is removed. Then each registered source closes its own temporaries. An
    ''' exception ends the whole sequence and is written to the protocol.
    ''' </summary>
    Public Overrides Sub CloseTempTables()
        ' Alle MI-Tabellen welche kopiert wurden löschen
        Try
            ' ToList takes a snapshot because TableManager.Remove changes the collection inside
            ' the loop.
            For Each entry In TableManager.GetTempTableNames.ToList
                MiDataGis.Table(entry.Key).Close()
                Dim tmpTab = TableManager.GetTempTable(entry.Key)
                If tmpTab.UserTableName.EndsWithIC(SessionId) Then tmpTab.Drop()
                TableManager.Remove(entry.Key)
            Next

            For Each dataGis In TableManager.GetGisList()
                dataGis.CloseTempTables()
            Next
        Catch ex As Exception
            Globals.Protocol.Write(New Exception("Fehler in CloseTempTables()", ex))
        End Try
    End Sub


    ''' <summary>
    ''' Acts only when the selected base table is a database table while MiDataGis holds the active
    ''' selection. The selected key values are copied into a database table named SelectionSQL and
    ''' registered against the base table. The selection is then switched to that table under the
    ''' SelectionSQL name. Every other combination returns without doing anything.
    ''' </summary>
    Public Overrides Sub CopySelection()
        Dim baseTableName As String = Selection.BaseTableName
        Dim tblType As TableType = Table(baseTableName).TableType
        Select Case tblType
            Case TableType.MapInfo
                Return
        End Select

        Select Case Selection.BaseTableType

            Case TableType.MapInfo
                ' Tabelle kopieren und Objekte anhängen
                Dim tabInf As ITable = GetBaseTable(baseTableName)
                Dim col1 As String = tabInf.PrimaryKeyColumn
                Dim dt = MiDataGis.Selection.Data(New List(Of String) From {col1})
                ' The key column is marked as the DataTable's primary key before the table is
                ' written out.
                dt.PrimaryKey = {dt.Columns.Item(col1)}
                CreateTempTableFromDataTable("SelectionSQL", baseTableName, dt)
                Me.TableManager.Add("SelectionSQL", baseTableName)
                ' tblType is a database type here, so Set also passes the new selection name to
                ' the database source.
                Selection.Set(tblType, baseTableName, "SelectionSQL")
        End Select
    End Sub

    ''' <summary>
    ''' Example with SessionId 42: Parcels becomes Parcels_42, while Parcels_42 is returned
    ''' unchanged, so the suffix is never added twice.
    ''' </summary>
    Public Function FormatUserTableName(tablename As String) As String
        Dim addStr As String = $"_{SessionId}"
        If tablename.EndsWithIC(addStr) Then
            Return tablename
        Else
            Return $"{tablename}{addStr}"
        End If
    End Function

    Public Sub OpenOrRefreshInMi(tableName As String, tableType As TableType)
        OpenOrRefreshInMi(tableName, tableType, False)
    End Sub
    ''' <summary>
    ''' With onlyGeom, the query is limited to the primary key column, plus Object for mappable
    ''' tables, for example ID,Object. Otherwise an empty query leaves DbmsQuery unset.
    ''' </summary>
    Public Sub OpenOrRefreshInMi(tableName As String, tableType As TableType, onlyGeom As Boolean)
        Dim dbmsQuery As String = ""
        If onlyGeom Then
            Dim sourceTabInfo = TableManager.GetTempTable(tableName)
            dbmsQuery = $"{sourceTabInfo.PrimaryKeyColumn}{If(sourceTabInfo.Mappable, ",Object", "")}"
        End If
        OpenOrRefreshInMi(tableName, tableType, dbmsQuery)
    End Sub
    Public Sub OpenOrRefreshInMi(tableName As String, tableType As TableType, dbmsQuery As String)
        ' Uses the source table's name as the MiDataGis name as well.
        OpenOrRefreshInMi(tableName, tableName, tableType, dbmsQuery)
    End Sub
    Public Sub OpenOrRefreshInMi(sourceTableName As String, destTableName As String, tableType As TableType, dbmsQuery As String)
        OpenOrRefreshInMi(sourceTableName, destTableName, tableType, dbmsQuery, "")
    End Sub
    ''' <summary>
    ''' A table not yet open in MiDataGis is opened live with the source table's user name, schema
    ''' and GisId. dbmsQuery and destTablePath are applied only when they are not empty. A table
    ''' that is already open is only refreshed, so a different query has no effect on it.
    ''' </summary>
    Public Sub OpenOrRefreshInMi(sourceTableName As String, destTableName As String, tableType As TableType, dbmsQuery As String, destTablePath As String)
        Dim destTabInfo As ITable = MiDataGis.Table(destTableName)
        If Not destTabInfo.Open Then
            Dim tblParams = GetTableParams(sourceTableName, tableType)
            If dbmsQuery.IsNotEmpty Then tblParams.DbmsQuery = dbmsQuery
            If destTablePath.IsNotEmpty Then tblParams.Path = destTablePath
            tblParams.NoAddToBaseTableList = True ' Tabelle wird nicht in die BaseTableList aufgenommen, weil dieses bereits schon in TableManager.GetTempTable(baseTable) geschehen ist
            destTabInfo.OpenTable(tblParams)
        Else
            destTabInfo.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Builds live-open parameters from the temp table's registration. DbmsQuery is left unset so
    ''' callers can narrow the columns.
    ''' </summary>
    Private Function GetTableParams(tableName As String, tableType As TableType) As ITable.TableParams
        Dim tabInf As ITable = TableManager.GetTempTable(tableName)
        Return New ITable.TableParams With {.TableType = tableType,
                                    .DbmsOpenType = ITable.DbmsOpenType.Live,
                                    .DbmsTable = tabInf.UserTableName,
                                    .DbmsSchema = tabInf.Schema,
                                    .DbmsId = tabInf.GisId}
    End Function

    ''' <summary>
    ''' Records the selected base table and its type, and forwards every read to the selection of
    ''' whichever source GetSelection picks.
    ''' </summary>
    Private Class SelectionInfo
        Inherits BaseDataGis.BaseSelectionInfo

        Private _MixDataGis As Data
        Private _BaseTableType As TableType
        Private _baseTableName As String

        Public Sub New(dataGis As Data)
            _MixDataGis = dataGis
        End Sub

        Public Overrides ReadOnly Property BaseTableName As String
            Get
                Return GetSelection.BaseTableName
            End Get
        End Property

        Public Overrides ReadOnly Property BaseTableType As TableType
            Get
                Return _BaseTableType
            End Get
        End Property

        Public Overrides ReadOnly Property FirstRowHasObject As Boolean
            Get
                ' Always read from the MiDataGis selection, whichever source holds the selection.
                Return MixDataGis.MiDataGis.Selection.FirstRowHasObject
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return GetSelection.Name
            End Get
        End Property

        Public Overrides ReadOnly Property RowCount As Integer
            Get
                Return GetSelection.RowCount
            End Get
        End Property

        Public Overrides ReadOnly Property Data As DataTable
            Get
                Return GetSelection.Data
            End Get
        End Property

        Public Overrides ReadOnly Property Data(colList As List(Of String)) As DataTable
            Get
                Return GetSelection.Data(colList)
            End Get
        End Property

        Private ReadOnly Property MixDataGis As Data
            Get
                Return _MixDataGis
            End Get
        End Property

        Public Overrides Sub CopyObjectIntoTable(tableName As String, selectNewRecord As Boolean)
            Select Case BaseTableType
                Case TableType.MapInfo
                    GetSelection.CopyObjectIntoTable(tableName, selectNewRecord)
                Case Else
                    Throw New NotImplementedException("CopyObjectIntoTable")
            End Select

        End Sub

        ''' <summary>
        ''' For database types, the owning source's selection is set as well; for other types only
        ''' the name and type are kept here.
        ''' </summary>
        Public Overrides Sub [Set](tableType As TableType, baseTblName As String)
            _BaseTableType = tableType
            _baseTableName = baseTblName
            If tableType.IsDb Then GetSelection.Set(tableType, baseTblName)
        End Sub

        Public Overrides Sub [Set](tableType As TableType, baseTblName As String, selectionName As String)
            _BaseTableType = tableType
            _baseTableName = baseTblName
            If tableType.IsDb Then GetSelection.Set(tableType, baseTblName, selectionName)
        End Sub

        Public Overrides Sub Close()
            GetSelection.Close()
        End Sub
        ''' <summary>
        ''' With no base table recorded, the MiDataGis selection is used. Otherwise the base table's
        ''' source is used only when its table type matches BaseTableType. A mismatch, such as a
        ''' MapInfo-type selection over a database table, falls back to MiDataGis.
        ''' </summary>
        Private Function GetSelection() As ISelection
            If _baseTableName.IsEmpty Then
                Return MixDataGis.TableManager.GetMiGis.Selection
            Else
                Dim gis As IGisData = MixDataGis.TableManager.GetBaseTableGis(_baseTableName, False)
                If gis.GetTableType <> BaseTableType Then
                    gis = MixDataGis.TableManager.GetMiGis
                End If
                Return gis.Selection
            End If
        End Function
    End Class

    ''' <summary>
    ''' Name-based proxy for one table. Most members resolve the real table through TableManager and
    ''' forward to it, while Close, Drop, Commit, Refresh and OpenTable also act on the table of the
    ''' same name in MiDataGis.
    ''' </summary>
    Private Class TableInfo
        Inherits BaseDataGis.BaseTableInfo

        Private _Name As String
        Private _tableInfo As ITable
        Private _colsInfo As ColumnsInfo
        Private _rows As RowsInfo
        Private _colInfo As ColumnInfo

        Public Sub New(name As String, schema As String, dataGis As Data)
            MyBase.New(dataGis)
            _Name = name
        End Sub

        ''' <summary>
        ''' Resolved on first use and cached; a later change to the name's registration in
        ''' TableManager is not seen by this wrapper.
        ''' </summary>
        Private ReadOnly Property TableInfo As ITable
            Get
                If _tableInfo.IsNull Then _tableInfo = MixDataGis.GetTempTable(Name)
                Return _tableInfo
            End Get
        End Property

        Public Overrides ReadOnly Property Columns As ITable.IColumns
            Get
                If _colsInfo.IsNull Then _colsInfo = New ColumnsInfo(Me, MixDataGis)
                Return _colsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSysString As String
            Get
                Return TableInfo.CoordSysString
            End Get
        End Property

        Public Overrides ReadOnly Property FilePath As String
            Get
                Return TableInfo.FilePath
            End Get
        End Property

        Public Overrides ReadOnly Property FileName As String
            Get
                Return TableInfo.FileName
            End Get
        End Property

        Public Overrides ReadOnly Property HasChanged As Boolean
            Get
                Return TableInfo.HasChanged
            End Get
        End Property

        Public Overrides ReadOnly Property HasDeletedRows As Boolean
            Get
                Return TableInfo.HasDeletedRows
            End Get
        End Property

        Public Overrides ReadOnly Property Mappable As Boolean
            Get
                Return TableInfo.Mappable
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property


        Public Overrides ReadOnly Property NameSql As String
            Get
                Return TableInfo.NameSql
            End Get
        End Property

        Public Overrides ReadOnly Property Open As Boolean
            Get
                Return TableInfo.Open
            End Get
        End Property
        Public Overrides ReadOnly Property [ReadOnly] As Boolean
            Get
                Return TableInfo.ReadOnly
            End Get
        End Property
        Public Overrides ReadOnly Property Rows As ITable.IRows
            Get
                If _rows.IsNull Then _rows = New RowsInfo(Me, MixDataGis)
                Return _rows
            End Get
        End Property
        Public Overrides ReadOnly Property Temporary As Boolean
            Get
                Return TableInfo.Temporary
            End Get
        End Property

        Public Overrides ReadOnly Property UserTableName As String
            Get
                Return TableInfo.UserTableName
            End Get
        End Property

        Public Overrides ReadOnly Property Schema As String
            Get
                Return TableInfo.Schema
            End Get
        End Property

        Public Overrides ReadOnly Property TableType As TableType
            Get
                Return TableInfo.TableType
            End Get
        End Property

        ''' <summary>
        ''' Only the most recently requested column is cached; asking for a different name or index
        ''' replaces it.
        ''' </summary>
        Public Overrides Function Column(colName As String) As ITable.IColumn
            If _colInfo Is Nothing OrElse _colInfo.Name <> colName Then _
                _colInfo = New ColumnInfo(Me, colName, MixDataGis)
            Return _colInfo
        End Function

        Public Overrides Function Column(index As Integer) As ITable.IColumn
            If _colInfo Is Nothing OrElse _colInfo.Index <> index Then _
                _colInfo = New ColumnInfo(Me, index, MixDataGis)
            Return _colInfo
        End Function

        Public Overrides Function GetDataTable() As DataTable
            Return TableInfo.GetDataTable()
        End Function

        Public Overrides Function GetDataTable(colList As List(Of String)) As DataTable
            Return TableInfo.GetDataTable(colList)
        End Function
        Public Overrides Function GetDataTable(colList As List(Of String), sqlWhere As String) As DataTable
            Return TableInfo.GetDataTable(colList, sqlWhere)
        End Function
        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer) As DataTable
            Return TableInfo.GetDataTable(startRowId, endRowId)
        End Function
        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String)) As DataTable
            Return TableInfo.GetDataTable(startRowId, endRowId, colList)
        End Function
        Public Overrides Function GetDataTable(startRowId As Integer, endRowId As Integer, colList As List(Of String), sqlWhere As String) As DataTable
            Return TableInfo.GetDataTable(startRowId, endRowId, colList, sqlWhere)
        End Function
        Public Overrides Sub SaveDataTable(dt As DataTable)
            TableInfo.SaveDataTable(dt)
        End Sub
        ''' <summary>
        ''' MapInfo-type tables run the command in MiDataGis unchanged. Other tables first convert
        ''' its quotes with the underlying table's ReplaceQuotes.
        ''' </summary>
        Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
            Select Case TableType
                Case TableType.MapInfo
                    Return MixDataGis.MiDataGis.Execute(command, showErrMsg)
                Case Else
                    With TableInfo
                        Return .Execute(.ReplaceQuotes(command), showErrMsg)
                    End With
            End Select
        End Function

        ''' <summary>
        ''' Same routing as Execute, for a scalar result.
        ''' </summary>
        Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
            Select Case TableType
                Case TableType.MapInfo
                    Return MixDataGis.MiDataGis.ExecuteScalar(command, showErrMsg)
                Case Else
                    With TableInfo
                        Return .ExecuteScalar(.ReplaceQuotes(command), showErrMsg)
                    End With
            End Select
        End Function

        ''' <summary>
        ''' The MiDataGis view is closed for every type, a database table is closed in its own
        ''' source too, and the name is always removed from TableManager.
        ''' </summary>
        Public Overrides Sub Close()
            Select Case TableType
                Case TableType.MapInfo
                    MixDataGis.MiDataGis.Table(Name).Close()
                Case Else
                    MixDataGis.MiDataGis.Table(Name).Close()
                    If TableType.IsDb Then TableInfo.Close()
            End Select
            MixDataGis.TableManager.Remove(Name)
        End Sub

        ''' <summary>
        ''' For non-MapInfo types only the MiDataGis view is committed, and only when it is open
        ''' there.
        ''' </summary>
        Public Overrides Sub Commit()
            With MixDataGis.MiDataGis.Table(Name)
                Select Case TableType
                    Case TableType.MapInfo
                        .Commit()
                    Case Else
                        If .Open Then .Commit(False, ITable.CommitAutomatic.ApplyUpdates, ITable.ConvertObjects.On)
                End Select
            End With
        End Sub

        Public Overrides Sub Commit(path As String)
            TableInfo.Commit(path)
        End Sub

        Public Overrides Sub Commit(path As String, type As String)
            TableInfo.Commit(path, type)
        End Sub

        Public Overrides Sub DeleteAllRows()
            TableInfo.DeleteAllRows()
        End Sub

        ''' <summary>
        ''' The MiDataGis view is dropped. A database table is only closed in its own source, not
        ''' dropped, and the registration is removed.
        ''' </summary>
        Public Overrides Sub Drop()
            MixDataGis.MiDataGis.Table(Name).Drop()
            If TableType.IsDb Then TableInfo.Close()
            MixDataGis.TableManager.Remove(Name)
        End Sub

        Public Overrides Sub Export2Mdb(fileName As String, tblName As String)
            TableInfo.Export2Mdb(fileName, tblName)
        End Sub

        Public Overrides Sub ExportCsv(csvFileName As String)
            TableInfo.ExportCsv(csvFileName)
        End Sub

        Public Overrides Function ToXml(columnNames As List(Of String)) As XElement
            Return TableInfo.ToXml(columnNames)
        End Function

        Public Overrides Function ToDataTable(columnNames As List(Of String)) As DataTable
            Return TableInfo.ToDataTable(columnNames)
        End Function

        Public Overrides Function GetMaxSortGroupColumns(sourceCols As List(Of String)) As List(Of String)
            Return TableInfo.GetMaxSortGroupColumns(sourceCols)
        End Function

        Public Overrides Function GetRawValue(colName As String, index As Integer) As Object
            Return TableInfo.GetRawValue(colName, index)
        End Function

        Public Overrides Function MakeMappable(baseTableInf As ITable) As Boolean
            Return TableInfo.MakeMappable(baseTableInf)
        End Function

        Public Overrides Function MakeMappable(baseTableName As String, baseTableSchema As String) As Boolean
            Return TableInfo.MakeMappable(baseTableName, baseTableSchema)
        End Function

        Public Overrides Function RemoveMappable() As Boolean
            Return TableInfo.RemoveMappable()
        End Function

        ''' <summary>
        ''' MapInfo-type parameters open the table directly in MiDataGis. Other types need
        ''' DbmsConnSettings or a nonzero DbmsId to find their source. A missing DbmsTable or
        ''' DbmsSchema is filled from that source's table, and a given DbmsBaseTable makes the table
        ''' mappable first. The table is then opened in MiDataGis under this wrapper's name.
        ''' </summary>
        Public Overrides Function OpenTable(params As ITable.TableParams) As Boolean
            Dim res As Boolean
            Select Case params.TableType
                Case TableType.MapInfo
                    res = MixDataGis.MiDataGis.Table(Name).OpenTable(params)
                Case Else
                    If params.DbmsConnSettings.IsNull AndAlso params.DbmsId = 0 Then Throw New ArgumentException("OpenTable: DbmsConnSettings oder DbmsId müssen angegeben werden")
                    Dim otherDataGis = MixDataGis.TableManager.GetGis(params).Table(params.Name)
                    ' Immer mit original Tabellennamen öffnen (kein session)
                    If params.DbmsTable.IsEmpty Then params.DbmsTable = otherDataGis.UserTableName
                    If params.DbmsSchema.IsEmpty Then params.DbmsSchema = otherDataGis.Schema
                    If params.DbmsBaseTable.IsNotEmpty Then otherDataGis.MakeMappable(params.DbmsBaseTable, params.DbmsSchema)
                    res = MixDataGis.MiDataGis.Table(Name).OpenTable(params)
                    ' A DbmsTable ending with the session id is a session temp table and is not
                    ' registered. Any other is added as a base table with its schema, settings and
                    ' base name.
                    If Not params.DbmsTable.EndsWithIC(MixDataGis.SessionId) Then MixDataGis.TableManager.AddBaseTable(New TableManager.TableInfo With {.Name = Name, .TableType = params.TableType, .Schema = params.DbmsSchema, .DbSettings = params.DbmsConnSettings, .BaseName = params.DbmsTable})
            End Select
            Return res
        End Function

        Public Overrides Function TableExists(params As ITable.TableParams) As Boolean
            Return TableInfo.TableExists(params)
        End Function

        Public Overrides Sub Refresh()
            ' Refreshes only the MiDataGis view.
            MixDataGis.MiDataGis.Table(Name).Refresh()
        End Sub

        Public Overrides Sub Rollback()
            ' Only Mi tables roll back; for other types the call does nothing.
            If TableType.IsMi Then MixDataGis.MiDataGis.Table(Name).Rollback()
        End Sub

        Public Overrides Sub SaveAsAccess(mdbFile As String, tabFile As String)
            TableInfo.SaveAsAccess(mdbFile, tabFile)
        End Sub

        ''' <summary>
        ''' Builds save parameters for the source identified by dbmsId, taking the schema of its
        ''' destinationTableName table.
        ''' </summary>
        Public Overrides Function SaveAsDbmsTable(sourceTableName As String, destinationTableName As String, dbmsId As Integer, ByRef message As String) As Boolean
            Dim dataGis = MixDataGis.TableManager.GetGis(dbmsId)
            Dim tableParams As New ITable.TableParams With {
                .TableType = dataGis.GetTableType,
                .Name = sourceTableName,
                .DbmsTable = destinationTableName,
                .DbmsSchema = dataGis.Table(destinationTableName).Schema,
                .DbmsId = dbmsId}
            Return SaveAsDbmsTable(tableParams, message)
        End Function

        ''' <summary>
        ''' The target name gets the session suffix from FormatUserTableName. The unsuffixed name is
        ''' dropped in the target source before MiDataGis writes its table of the same name there.
        ''' </summary>
        Public Overrides Function SaveAsDbmsTable(tableParams As ITable.TableParams, ByRef message As String) As Boolean
            Dim resTableName As String = tableParams.DbmsTable
            tableParams.DbmsTable = MixDataGis.FormatUserTableName(resTableName)
            ' Falls Dbms-Table bereits vorhanden, löschen, auf alle Fälle soll die existierende Tabelle überschrieben werden, es kann keine Rückfrage im Gis zugelassen werden!
            MixDataGis.TableManager.GetGis(tableParams.DbmsId).Table(resTableName).Drop()

            Dim res = MixDataGis.MiDataGis.Table(tableParams.Name).SaveAsDbmsTable(tableParams, message)
            Return res
        End Function

        Public Overrides Function SetTable(setting As TableSet, setOn As Boolean) As Boolean
            Return TableInfo.SetTable(setting, setOn)
        End Function

        ''' <summary>
        ''' MapInfo-type tables read their keys from MiDataGis by user table name. Others read them
        ''' from the base table registered in TableManager, so a temp table reports its base table's
        ''' keys.
        ''' </summary>
        Public Overrides ReadOnly Property PrimaryKeyColumns As List(Of ITable.IColumn)
            Get
                Select Case TableType
                    Case TableType.MapInfo
                        Return MixDataGis.MiDataGis.Table(UserTableName).PrimaryKeyColumns
                    Case Else
                        Return MixDataGis.TableManager.GetBaseTable(Name, True).PrimaryKeyColumns
                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property PrimaryKeyColumn As String
            Get
                ' Returns the first key column's name, or an empty string when there is no key
                ' column.
                Dim col = PrimaryKeyColumns.FirstOrDefault
                Return If(col.IsNotNull, col.Name, "")
            End Get
        End Property

        Private ReadOnly Property MixDataGis As Data
            Get
                Return CType(DataGis, Data)
            End Get
        End Property

        Public Overrides Function RunUpdateCommand(cmd As String, commit As Boolean) As Boolean
            Return TableInfo.RunUpdateCommand(cmd, commit)
        End Function

        Public Overrides Sub UpdateTableObjectWithFirstSelTabObject(selectionTableName As String)
            TableInfo.UpdateTableObjectWithFirstSelTabObject(selectionTableName)
        End Sub

        Public Overrides Function HandleQuotes(val As String) As String
            Return TableInfo.HandleQuotes(val)
        End Function

        Public Overrides Function ReplaceQuotes(val As String) As String
            Return TableInfo.ReplaceQuotes(val)
        End Function

        Public Overrides Function GetExpression(expression As DbExpression, ParamArray arguments() As String) As String
            Return TableInfo.GetExpression(expression, arguments)
        End Function

        ''' <summary>
        ''' Column proxy that finds the real column lazily, by name when one was given and by index
        ''' otherwise. Most members forward to it; the update members route across sources.
        ''' </summary>
        Private Class ColumnInfo
            Inherits BaseDataGis.BaseTableInfo.BaseColumnInfo

            Private _name As String
            Private _tableInfo As ITable
            Private _columnInfo As ITable.IColumn

            Public Sub New(table As TableInfo, name As String, dataGis As Data)
                MyBase.New(table, dataGis)
                _name = name
                _Index = -1
            End Sub
            Public Sub New(table As TableInfo, index As Integer, dataGis As Data)
                MyBase.New(table, dataGis)
                _Index = index
            End Sub

            Private ReadOnly Property TableInfo As ITable
                Get
                    If _tableInfo.IsNull Then _tableInfo = MixDataGis.GetTempTable(Table.Name)
                    Return _tableInfo
                End Get
            End Property

            Private ReadOnly Property ColInfo As ITable.IColumn
                Get
                    If _columnInfo.IsNull Then
                        If _name.IsNotEmpty Then
                            _columnInfo = TableInfo.Column(Name)
                        Else
                            _columnInfo = TableInfo.Column(Index)
                        End If
                    End If
                    Return _columnInfo
                End Get
            End Property


            Public Overrides ReadOnly Property Caption As String
                Get
                    Return ColInfo.Caption
                End Get
            End Property

            Public Overrides ReadOnly Property DataTyp As ITable.IColumn.ColDataType
                Get
                    Return ColInfo.DataTyp
                End Get
            End Property

            Public Overrides ReadOnly Property DecPlaces As Integer
                Get
                    Return ColInfo.DecPlaces
                End Get
            End Property

            Public Overrides ReadOnly Property Exists As Boolean
                Get
                    Return ColInfo.Exists
                End Get
            End Property

            ''' <summary>
            ''' Set once by a constructor; -1 for a column built by name.
            ''' </summary>
            Public Overrides ReadOnly Property Index As Integer
            Public Overrides ReadOnly Property IsIndexed As Boolean
                Get
                    Return ColInfo.IsIndexed
                End Get
            End Property


            Public Overrides ReadOnly Property Name As String
                Get
                    ' A column built by index learns its name from the real column on first
                    ' request.
                    If _name Is Nothing Then _name = ColInfo.Name
                    Return _name
                End Get
            End Property

            Public Overrides ReadOnly Property NameSql As String
                Get
                    Return ColInfo.NameSql
                End Get
            End Property

            Public Overrides ReadOnly Property FullNameSql As String
                Get
                    Return ColInfo.FullNameSql
                End Get
            End Property

            Public Overrides ReadOnly Property Width As Integer
                Get
                    Return ColInfo.Width
                End Get
            End Property

            Private ReadOnly Property MixDataGis As Data
                Get
                    Return CType(BaseDataGis, Data)
                End Get
            End Property

            Public Overrides Function ExecuteScalarAggregateDouble(funktion As ITable.IColumn.AggregateFunction) As Double
                Return ColInfo.ExecuteScalarAggregateDouble(funktion)
            End Function
            Public Overrides Function ExecuteScalarAggregateInteger(funktion As ITable.IColumn.AggregateFunction) As Integer
                Return ColInfo.ExecuteScalarAggregateInteger(funktion)
            End Function
            Public Overrides Function ExecuteScalarAggregateLong(funktion As ITable.IColumn.AggregateFunction) As Long
                Return ColInfo.ExecuteScalarAggregateLong(funktion)
            End Function
            Public Overrides Function ExecuteScalarAggregateString(funktion As ITable.IColumn.AggregateFunction) As String
                Return ColInfo.ExecuteScalarAggregateString(funktion)
            End Function
            ''' <summary>
            ''' For non-MapInfo tables, the result table made by the column is registered against
            ''' this table's name, so later calls can resolve its source.
            ''' </summary>
            Public Overrides Function PrepareFunctionValue(fkt As String) As String
                Dim resTabName As String
                Dim baseTabName As String = Table.Name
                Dim dbTableType = TableInfo.TableType
                If dbTableType = TableType.MapInfo Then
                    resTabName = ColInfo.PrepareFunctionValue(fkt)
                Else
                    resTabName = ColInfo.PrepareFunctionValue(fkt)
                    MixDataGis.TableManager.Add(resTabName, baseTabName)
                End If
                Return resTabName
            End Function
            Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo) As String
                Return PrepareFunctionValue(fkt, fromTableName, linkInfos, False)
            End Function
            Public Overrides Function PrepareFunctionValue(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo, dynamic As Boolean) As String
                Return ColInfo.PrepareFunctionValue(fkt, fromTableName, linkInfos, dynamic)
            End Function

            Public Overrides Sub UpdateWithFunction(fkt As String)
                ColInfo.UpdateWithFunction(fkt)
            End Sub
            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo)
                ' When the source table is this same table, the plain single-table update is used.
                If fromTableName = Table.Name Then
                    UpdateWithFunction(fkt)
                Else
                    UpdateWithFunction(fkt, fromTableName, linkInfos, False)
                End If
            End Sub
            ''' <summary>
            ''' Compares the GisId of both tables. Equal ids let the column run the update itself;
            ''' different ids take the mix path.
            ''' </summary>
            Public Overrides Sub UpdateWithFunction(fkt As String, fromTableName As String, linkInfos() As ILink.LinkInfo, dynamic As Boolean)
                Dim dbTableType = TableInfo.GisId
                Dim fromTableType = GetTableInfo(fromTableName).GisId
                If dbTableType = fromTableType Then
                    ColInfo.UpdateWithFunction(fkt, fromTableName, linkInfos, dynamic)
                Else
                    UpdateWithFunctionMix(fkt, fromTableName)
                End If
            End Sub

            ''' <summary>
            ''' Supported only for a MapInfo-type source holding at most one row: the function value
            ''' is read with a scalar query and written with UpdateWithValue. Other cases raise
            ''' NotImplementedException.
            ''' </summary>
            Private Sub UpdateWithFunctionMix(fkt As String, fromTableName As String)
                Dim tabInf As ITable = GetTableInfo(fromTableName)
                Select Case tabInf.TableType
                    Case TableType.MapInfo
                        If tabInf.Rows.Count > 1 Then Throw New NotImplementedException("UpdateWithFunctionMix mit mehr als einer Zeile ist noch nicht implementiert!")
                        Dim val As String = tabInf.ExecuteScalar($"SELECT {fkt} FROM {fromTableName}", True)
                        TableInfo.Column(Name).UpdateWithValue(val)
                    Case Else
                        Throw New NotImplementedException("UpdateWithFunctionMix von Datenbank nach MapInfo ist noch nicht implementiert!")
                End Select
            End Sub

            Public Overrides Sub UpdateWithTableColumn(fromSelTableName As String, linkInfos() As ILink.LinkInfo)
                Dim fromTabInf As ITable = GetTableInfo(fromSelTableName)

                ' alle mit der Update-Funktion auf MI notwendigen Dbms-Tabellen öffnen oder aktualisieren
                ' The update runs in MapInfo, so every DBMS table taking part must be open there
                ' and refreshed.
                If Table.TableType.IsDb Then
                    MixDataGis.OpenOrRefreshInMi(Table.Name, Table.TableType)
                End If
                If fromTabInf.TableType.IsDb Then
                    MixDataGis.OpenOrRefreshInMi(fromSelTableName, fromTabInf.TableType)
                End If

                ' MI-Update immer von MI aus sonst wird mit dem Verknüpfen nur die Dbms-Update-Funktion verwendet
                MixDataGis.MiDataGis.Table(Table.Name).Column(Name).UpdateWithTableColumn(fromSelTableName, linkInfos)
            End Sub

            Public Overrides Sub UpdateWithValue(value As String)
                ColInfo.UpdateWithValue(value)
            End Sub

            Public Overrides Function GetAutoValue() As String
                Return ColInfo.GetAutoValue
            End Function
            Public Overrides Function GetValueList() As ArrayList
                Return ColInfo.GetValueList
            End Function

            Public Overrides Function GetMaxValue() As String
                Return ColInfo.GetMaxValue
            End Function

            Public Overrides Function GetMinValue() As String
                Return ColInfo.GetMinValue
            End Function
            Private Function GetTableInfo(tblName As String) As ITable
                Return MixDataGis.GetTempTable(tblName)
            End Function
        End Class

        ''' <summary>
        ''' Forwards to the Columns of the temp table registered under the table's name, looked up
        ''' again on every call rather than cached.
        ''' </summary>
        Protected Class ColumnsInfo
            Inherits BaseDataGis.BaseTableInfo.BaseColumnsInfo

            Private _Table As ITable
            Private _MixDataGis As Data

            Public Sub New(table As TableInfo, dataGis As Data)
                _Table = table
                _MixDataGis = dataGis
            End Sub
            Public Overrides ReadOnly Property Count As Integer
                Get
                    Return GetColumnsInfo.Count
                End Get
            End Property

            Public Overrides Sub Add(colName As String, dataType As ITable.IColumn.ColDataType, width As Integer, decimalplaces As Integer, showMsg As Boolean)
                GetColumnsInfo.Add(colName, dataType, width, decimalplaces, showMsg)
            End Sub

            Private ReadOnly Property Table As ITable
                Get
                    Return _Table
                End Get
            End Property

            Private ReadOnly Property MixDataGis As Data
                Get
                    Return _MixDataGis
                End Get
            End Property
            Public Overrides Function GetList() As List(Of String)
                Return GetColumnsInfo().GetList()
            End Function
            Private Function GetColumnsInfo() As ITable.IColumns
                Return MixDataGis.GetTempTable(Table.Name).Columns
            End Function

        End Class

        ''' <summary>
        ''' Forwards to the Rows of the temp table registered under the table's name, looked up
        ''' again on every call.
        ''' </summary>
        Protected Class RowsInfo
            Inherits BaseDataGis.BaseTableInfo.BaseRowsInfo

            Private _Table As ITable
            Private _MixDataGis As Data

            Public Sub New(table As TableInfo, dataGis As Data)
                _Table = table
                _MixDataGis = dataGis
            End Sub
            Public Overrides ReadOnly Property Count As Integer
                Get
                    Return GetRowsInfo.Count
                End Get
            End Property


            Public Overrides Sub Add(selectNewRecord As Boolean)
                GetRowsInfo.Add(selectNewRecord)
            End Sub

            Public Overrides ReadOnly Property Table As ITable
                Get
                    Return _Table
                End Get
            End Property

            Private ReadOnly Property MixDataGis As Data
                Get
                    Return _MixDataGis
                End Get
            End Property
            Private Function GetRowsInfo() As ITable.IRows
                Return MixDataGis.GetTempTable(Table.Name).Rows
            End Function

        End Class

    End Class

End Class
End Namespace
