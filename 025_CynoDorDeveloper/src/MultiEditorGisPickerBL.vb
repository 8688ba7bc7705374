' Works out which GIS table a picker dialog should show and builds the file-card configuration
' (Gcf) for it. A caller starts with one of the InitializeBl overloads. The point-and-radius form
' collects open, mappable tables with objects inside the circle, lets a ChooseTable handler pick
' when there are several, and turns the hits into the GIS selection. The other two forms start
' from the current selection, and CheckSelection may move that selection onto a linked table that
' has a multieditor entry. SetGispickerGcf then reads the cached gmMultieditor rows for the chosen
' table, uses MultiEditorInfo to inspect its gmLink joins, and picks the config. Temporary tables
' are closed in Finally blocks, so the fixed temp names are free again for the next call.
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Data.Tables
Imports CynoDor.Project.ManagementData

Imports CynoDor.Project.ManagementData.Tables
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Project.ManagementData.Config.Tables
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Extensions
Imports CynoDor.Contracts.Gis


Public Class MultiEditorGisPickerBL

  ''' <summary>
  ''' Gathers the gmLink rows starting at one table and the gmMultieditor rows that match them
  ''' one-to-one, so SetGispickerGcf can tell whether the table has a single self-join card.
  ''' </summary>
  Private Class MultiEditorInfo
    Public Property MultiEditorLookUp As List(Of DataRow)
    ''' <summary>
    ''' Keyed by gmLink Id. Dictionary.Add throws if the same Id turns up twice.
    ''' </summary>
    Public Property LinkLookUp As Dictionary(Of Integer, ILink.LinkInfo())
    Public Property LinkTable As DataTable
    Private Property MiDataGis As CynoDor.Gis.MapInfo.Data

    Public Sub New(gis As IGisData)
      MiDataGis = gis.ToMiDataGis
    End Sub

    ''' <summary>
    ''' Init must run before the lookups or MultiEditorIsSingleBaseJoin are read, because it creates
    ''' them.
    ''' </summary>
    Public Sub Init(tableName As String, multiEditorDataTable As DataTable)
      MultiEditorLookUp = New List(Of DataRow)
      LinkLookUp = New Dictionary(Of Integer, ILink.LinkInfo())
      Dim multiEditorView As New DataView(multiEditorDataTable)

      ' Takes the links whose Tab1 is this table, except those of kind Connection, in Sortsequence
      ' order. The temp table is closed once its rows have been read into LinkTable.
      LinkTable = MiDataGis.CreateTempTable("gmLink", "tmpLinkME2", $"Tab1={MiDataGis.HandleQuotes(tableName)} AND NOT Verbindung={MiDataGis.HandleQuotes(ILink.LinkVerbindung.Connection.ToString())} ORDER BY Sortsequence").GetDataTable()
      MiDataGis.Table("tmpLinkME2").Close()

      Dim linkConfig As New GcfLink(LinkTable)

      For Each r As DataRow In LinkTable.Rows
        Dim bez As String = DataTools.GetTrimmedRecValueS(r, "Tab1")
        Dim ziel As String = DataTools.GetTrimmedRecValueS(r, "Tab2")
        Dim id As Integer = DataTools.GetRecValueI(r, "Id")

        ' Since every link row has Tab1 equal to tableName, this in effect matches multieditor
        ' rows with Bezug = tableName and Ziel = the link's target.
        multiEditorView.RowFilter = $"Bezug = {bez.HQ()} AND Ziel = {ziel.HQ()}"
        If (multiEditorView.Count > 0) Then
          If (linkConfig.LinkExists(id, tableName)) Then
            ' A link counts only when exactly one multieditor row matches it. Zero or several
            ' matches leave it out of both lookups.
            If multiEditorView.Count = 1 Then
              MultiEditorLookUp.Add(multiEditorView(0).Row)
              LinkLookUp.Add(id, linkConfig.GetLinkInfos(id, tableName))
            End If
          End If
        End If
      Next
    End Sub

    Public ReadOnly Property MultiEditorIsSingleBaseJoin As Boolean
      Get
        ' True only for exactly one kept row that joins a table to itself, for example Bezug =
        ' "Pipes" and Ziel = "Pipes".
        Return MultiEditorLookUp.Count = 1 AndAlso MultiEditorLookUp.First()("Bezug").ToString() = MultiEditorLookUp.First()("Ziel").ToString()
      End Get
    End Property


    ''' <summary>
    ''' Reads the KarteiTyp column of the kept row at index. With no kept rows, index 0 is out of
    ''' range.
    ''' </summary>
    Public Function GetFilecardType(index As Integer) As MultiEditorBoxBL.KarteiTyp
      Return MultiEditorLookUp(index).Item("KarteiTyp")
    End Function

  End Class

  ''' <summary>
  ''' Passed on to GcfBL.GetGisPickerGcf. GisPicker is used for the point pick, Karte for the
  ''' parameterless start, and AutoMenue for the dataTable start or whenever CheckSelection moves
  ''' the selection to a linked table.
  ''' </summary>
  Friend Enum GisPickerType As Byte
    GisPicker = 1
    Karte = 2
    AutoMenue = 3
  End Enum

  ''' <summary>
  ''' Raised when several tables qualify. The handler returns its choice through chosenTable. If it
  ''' leaves it Nothing, InitializeBl stops and IsInitialized is not set.
  ''' </summary>
  Public Event ChooseTable(tablelist As List(Of String), ByRef chosenTable As String)

  Private ReadOnly _appGis As IGisApplication
  ''' <summary>
  ''' Current base table name without the developer suffix. CheckSelection may replace it with a
  ''' linked table.
  ''' </summary>
  Private _gisTab As String
  Private _gispickerCfg As Gcf
  ''' <summary>
  ''' Either the table passed to the AutoMenue overload or, after a join in CheckSelection, the
  ''' table the selection came from.
  ''' </summary>
  Private _dataTable As String
  Private _isInitialized As Boolean
  Private _HeaderTitle As String
  Private _MultieditorDataTable As DataTable
  Private _HeaderColumns As List(Of Config.GcfDialogInfo.Column)
  ''' <summary>
  ''' Marks entries that came from group config files. It is added with a leading space and later
  ''' removed with Replace plus Trim.
  ''' </summary>
  Private Const TBL_SUFFIX_DEVELOPER As String = "(Fachmodul)"

  Public Sub New(mainGis As IGisMain)
    Me._appGis = mainGis.GisApplication
    ' Assigns the backing field of the read-only auto-property DataGis.
    _DataGis = mainGis.GisData
  End Sub

  Public ReadOnly Property IsInitialized As Boolean
    Get
      Return _isInitialized
    End Get
  End Property

  Public ReadOnly Property GisPickerGcf As Gcf
    Get
      Return _gispickerCfg
    End Get
  End Property

  Public Overloads Sub InitializeBl(rechtswert As Double, hochwert As Double, radius As Double, winId As Integer)
    Dim gisTable As String = Nothing
    ' Entries from group configs come first and carry the suffix. Plain link tables follow, so a
    ' table can appear once in each form.
    Dim TablenameList As List(Of String) = GetTableList(rechtswert, hochwert, radius, winId)

    If (TablenameList Is Nothing) Then
      Throw New InfoException(Resources.Resources.WRN_0053)
    End If

    If TablenameList.Count() = 0 Then
      Throw New InfoException(Resources.Resources.WRN_0053)
    ElseIf TablenameList.Count() = 1 Then
      gisTable = TablenameList(0)
    ElseIf TablenameList.Count() > 1 Then
      RaiseEvent ChooseTable(TablenameList, gisTable)
    End If

    If (gisTable IsNot Nothing) Then
      ' The suffix is stripped before the selection is built, because the temp table needs the
      ' real table name.
      _gisTab = gisTable.Replace(TBL_SUFFIX_DEVELOPER, "").Trim()
      CreateGispickerSelection(rechtswert, hochwert, radius)

      ' Suffixed tables use their own config file directly. All others go through the multieditor
      ' logic in SetGispickerGcf.
      If (gisTable.ContainsIC(TBL_SUFFIX_DEVELOPER)) Then
        Dim config As String = Globals.Info.GetConfigFile(_gisTab)
        _gispickerCfg = New Gcf(config)
      Else
        SetGispickerGcf(GisPickerType.GisPicker)
      End If

      _isInitialized = True
    End If
  End Sub

  Public Overloads Sub InitializeBl(dataTable As String)
    Dim pickerType As GisPickerType = GisPickerType.AutoMenue
    ' Works on whatever table the current selection is based on. An empty name means nothing is
    ' selected.
    _gisTab = DataGis.Selection.BaseTableName
    If String.IsNullOrEmpty(_gisTab) Then
      Throw New InfoException(Resources.Resources.WRN_0006)
    End If
    _dataTable = dataTable
    ' CheckSelection can replace _dataTable and _gisTab, so the value passed in may be
    ' overwritten.
    pickerType = CheckSelection(pickerType)
    SetGispickerGcf(pickerType)
    _isInitialized = True
  End Sub

  Public Overloads Sub InitializeBl()
    Dim pickerType As GisPickerType = GisPickerType.Karte
    ' The table name is not checked here. If it is Nothing, SetGispickerGcf returns without
    ' setting a config, but the flag below is still set.
    _gisTab = DataGis.Selection.BaseTableName
    pickerType = CheckSelection(pickerType)
    SetGispickerGcf(pickerType)

    _isInitialized = True
  End Sub

  Private Function GetTableList(rechtswert As Double, hochwert As Double, radius As Double, winId As Integer) As List(Of String)
    ' Returns Nothing only when GetMultieditorLinkDataTable does. InitializeBl treats that the
    ' same as an empty list.
    Dim LinkTable As DataTable = GetMultieditorLinkDataTable()

    If LinkTable Is Nothing Then
      Return Nothing
    End If

    Dim tablelistLinks As New List(Of String)
    ' Only groups with a config file name are searched. Each dialog main table is probed once,
    ' even if several groups list it.
    For Each g As Project.ManagementData.Group In Globals.AppInfo.Groups.Where(Function(g2) Not String.IsNullOrEmpty(g2.ConfigFileName))
      Dim gcf = g.GetGcf()
      For Each tableName As String In gcf.GetDialogMainTables()
        If Not tablelistLinks.Contains(tableName) Then
          If MiDataGIS.Table(tableName).Open AndAlso MiDataGIS.Table(tableName).Mappable Then
            Try
              ' A table qualifies only if the circle around (rechtswert, hochwert) hits at least
              ' one of its rows. The shared temp name is closed each time, even on error.
              Dim tmpTable = MiDataGIS.CreateTempTableByCircle(tableName, "TmpGisPicker", rechtswert, hochwert, radius)
              If tmpTable.Rows.Count > 0 Then
                tablelistLinks.Add(tableName)
              End If
            Finally
              MiDataGIS.Table("TmpGisPicker").Close()
            End Try
          End If
        End If
      Next
    Next

    Dim _gisTableList As New List(Of String)
    If winId > -1 Then
      ' Editable layers are moved to the front before the suffix is added, because
      ' PrepareLayerlist compares plain layer names.
      _gisTableList.AddRange(PrepareLayerlist(winId, tablelistLinks).Select(Function(t) $"{t} {TBL_SUFFIX_DEVELOPER}"))
    Else
      _gisTableList.AddRange(tablelistLinks.Select(Function(t) $"{t} {TBL_SUFFIX_DEVELOPER}"))
    End If

    Dim tablelist As New List(Of String)
    ' One row per Tab1 from the multieditor/link join. These tables are probed the same way but
    ' keep their plain names.
    For Each r As DataRow In LinkTable.Rows
      Dim tableName As String = DataTools.GetTrimmedRecValueS(r, "Tab1")
      If Not tablelist.Contains(tableName) Then
        If MiDataGIS.Table(tableName).Open AndAlso MiDataGIS.Table(tableName).Mappable Then
          Try
            Dim tmpTable = MiDataGIS.CreateTempTableByCircle(tableName, "TmpGisPicker", rechtswert, hochwert, radius)
            If tmpTable.Rows.Count > 0 Then
              tablelist.Add(tableName)
            End If
          Finally
            MiDataGIS.Table("TmpGisPicker").Close()
          End Try
        End If
      End If
    Next

    If winId > -1 Then
      _gisTableList.AddRange(PrepareLayerlist(winId, tablelist))
    Else
      _gisTableList.AddRange(tablelist)
    End If

    Return _gisTableList
  End Function

  Private Sub CreateGispickerSelection(rechtswert As Double, hochwert As Double, radius As Double)
    Try
      ' Fails with WRN_0054 when the chosen table has no object in the circle. Otherwise the hits
      ' become the GIS selection under the temp table's name.
      Dim tmpTable = MiDataGIS.CreateTempTableByCircle(_gisTab, "TmpMEGisPicker", rechtswert, hochwert, radius)
      If tmpTable.Rows.Count = 0 Then
        Throw New InfoException(Resources.Resources.WRN_0054)
      Else
        DataGis.CreateSelectionFromTable("TmpMEGisPicker", "TmpMEGisPicker")
      End If
    Finally
      MiDataGIS.Table("TmpMEGisPicker").Close()
    End Try

  End Sub

  Private ReadOnly Property DataGis As IGisData

  Private ReadOnly Property MiDataGIS As CynoDor.Gis.MapInfo.Data
    Get
      Return DataGis.ToMiDataGis
    End Get
  End Property

  ''' <summary>
  ''' When the selected table has no multieditor row of its own, tries each linked table that has a
  ''' row with Bezug = that linked table and Ziel = the selected table. It converts the selection
  ''' through the link and switches to AutoMenue.
  ''' </summary>
  Private Function CheckSelection(pickerType As GisPickerType) As GisPickerType
    Dim autoTable As IGisData.ITable
    Try
      autoTable = MiDataGIS.CreateTempTable("gmMultieditor", "tmpTableME", $"Bezug = {MiDataGIS.HandleQuotes(_gisTab)}")
      If autoTable.Rows.Count = 0 Then
        Dim multiEdTable As DataTable = MiDataGIS.Table("gmMultieditor").GetDataTable
        Dim linkConfig As New GcfLink(MiDataGIS.Table("gmLink").GetDataTable)
        Dim foundTableName As String
        foundTableName = _gisTab

        ' Matches are not stopped after the first one. Every later match repeats the conversion,
        ' and foundTableName ends as the last matching linked table.
        For Each jointable As String In linkConfig.GetLinkedTables(_gisTab)
          multiEdTable.DefaultView.RowFilter = $"Bezug = {jointable.HQ()} AND Ziel = {_gisTab.HQ()}"

          If multiEdTable.DefaultView.Count > 0 Then
            Try
              Dim linkinfos = linkConfig.GetLinkInfos(_gisTab, jointable)
              DataGis.CreateTempTableFromSelection("tmpTableME2")
              DataGis.CreateTempTable("tmpTableME2", "tmpTableME3", linkinfos)
              DataGis.CreateSelectionFromTable("tmpTableME3", jointable)
              foundTableName = jointable
              pickerType = GisPickerType.AutoMenue
            Finally
              ' The two join temp tables are closed only when the selection is based on a plain
              ' table. For a GIS-type base they stay open.
              Select Case DataGis.Selection.BaseTableType
                Case IGis.TableType.Gis
                Case IGis.TableType.Table
                  DataGis.Table("tmpTableME2").Close()
                  DataGis.Table("tmpTableME3").Close()
              End Select
            End Try
          End If
        Next
        ' After a switch, _dataTable remembers the originally selected table and _gisTab becomes
        ' the linked table that owns the card.
        If (foundTableName <> _gisTab) Then
          _dataTable = _gisTab
          _gisTab = foundTableName
        End If
      End If
    Finally
      MiDataGIS.Table("tmpTableME").Close()
    End Try
    Return pickerType
  End Function

  Private Sub SetGispickerGcf(pickerType As GisPickerType)
    If (_gisTab Is Nothing) Then
      Return
    End If

    ' Reads the cached gmMultieditor rows, so the card must exist for the current _gisTab.
    ' Otherwise WRN_0055 names the table.
    If (MultieditorDataTable.Rows.Count = 0) Then
      Throw New InfoException(String.Format(Resources.Resources.WRN_0055, _gisTab))
    End If

    Dim id As Long

    If DataGis.Table("gmMetaTable").Open Then
      ' Uses the table's MinZoom entry from the metadata table (GetGisPickerGcf takes id as the
      ' card's minimum zoom, as the multieditor row's MinZoom below) and falls back to 0 when the
      ' value cannot be converted.
      id = ObjectExtensions.ConvertTo(Of Integer)(MiDataGIS.Table("gmMetaTable").ExecuteScalar($"Select Value From gmMetaTable WHERE TableName = {MiDataGIS.HandleQuotes(_gisTab)} And Key = {MiDataGIS.HandleQuotes(TableMetaDataKey.MinZoom.ToString())}", True), 0)
    Else
      ' Without the metadata table, the first multieditor row's MinZoom is used instead.
      id = MultieditorDataTable.Rows(0).Item("MinZoom")
    End If


    Dim gcfLogic As New GcfBL()

    ' Built after the MinZoom lookup. Only a single self-join card changes the choice below. Every
    ' other case gets the generic picker config.
    Dim editorInfo As New MultiEditorInfo(DataGis)
    editorInfo.Init(_gisTab, MultieditorDataTable)

    If editorInfo.MultiEditorIsSingleBaseJoin Then
      'Handelt es sich bei der MultiEditorKartei um eine Kartei für die Verlinkte die Minimumskartei satt findet
      'wird diese Kartei als Gispicker-Kartei verwendet
      Select Case editorInfo.GetFilecardType(0)
        Case MultiEditorBoxBL.KarteiTyp.MultiEditor
          Dim configName As String = Globals.Info.GetConfigFile(_gisTab)
          _gispickerCfg = New Gcf(configName)
        Case MultiEditorBoxBL.KarteiTyp.Autokartei
          _gispickerCfg = gcfLogic.GetMultiEditorGcf(_gisTab, editorInfo.MultiEditorLookUp(0), DataGis, 21, editorInfo.LinkLookUp, editorInfo.LinkTable)
        Case Else
          _gispickerCfg = gcfLogic.GetGisPickerGcf(_gisTab, id, HeaderTitleColumnnames, pickerType, _dataTable, HeaderColumns)
      End Select
    Else
      _gispickerCfg = gcfLogic.GetGisPickerGcf(_gisTab, id, HeaderTitleColumnnames, pickerType, _dataTable, HeaderColumns)
    End If
  End Sub

  ''' <summary>
  ''' Computed on first use and again while it stays empty. It relies on _gisTab and the cached
  ''' multieditor rows.
  ''' </summary>
  Private ReadOnly Property HeaderTitleColumnnames As String
    Get
      If (_HeaderTitle.IsEmpty) Then
        _HeaderTitle = GetHeaderTitleColumnnames()
      End If
      Return _HeaderTitle
    End Get
  End Property


  Private ReadOnly Property MultieditorDataTable As DataTable
    Get
      ' Cached at first access for the _gisTab of that moment. A later change of _gisTab does not
      ' refresh it.
      If (_MultieditorDataTable.IsNull) Then
        _MultieditorDataTable = GetMultieditorDataTable()
      End If
      Return _MultieditorDataTable
    End Get
  End Property

  Private ReadOnly Property HeaderTitleColumnIndexes As String
    Get
      ' Column indexes for the header title are taken from the first multieditor row only.
      Return MultieditorDataTable.Rows(0).Item("Spalte")
    End Get
  End Property

  Public ReadOnly Property HeaderDbTablename As String
    Get
      Return MultieditorDataTable.Rows(0).Item("Bezug")
    End Get
  End Property

  Public ReadOnly Property HeaderColumns As List(Of Config.GcfDialogInfo.Column)
    Get
      If (_HeaderColumns.IsNull) Then
        _HeaderColumns = GetHeaderColumns()
      End If
      Return _HeaderColumns
    End Get
  End Property

  ''' <summary>
  ''' An empty Spalte value falls back to the first up to three columns. For example, a table with 2
  ''' columns gives "1,2", and one with 5 columns gives "1,2,3".
  ''' </summary>
  Private Function GetHeaderTitleColumnnames() As String
    Dim headerTitle = HeaderTitleColumnIndexes
    If headerTitle.Trim() = "" Then
      headerTitle = "1"
      Dim cols = DataGis.Table(_gisTab).Columns.Count
      If cols > 1 Then
        headerTitle += ",2"

        If cols > 2 Then
          headerTitle += ",3"
        End If
      End If
    End If
    ' GetHeaderColumns splits this cleaned list on semicolons.
    Return DataGis.Table(_gisTab).GetCleanedColumnList(headerTitle)
  End Function

  ''' <summary>
  ''' Builds one column entry per header name, adding the project's display name as its alias where
  ''' one exists. Returns an empty list when the table id is unknown or the project table is not
  ''' found.
  ''' </summary>
  Private Function GetHeaderColumns() As List(Of Config.GcfDialogInfo.Column)
    Dim columns = New List(Of Config.GcfDialogInfo.Column)()
    Dim tableId = Globals.Info.GetTableId(HeaderDbTablename)

    If (tableId.IsNull() OrElse tableId.Equals(Guid.Empty)) Then
      Return columns
    End If
    Dim headerTitles As List(Of String) = HeaderTitleColumnnames.Split(";"c).ToList
    Using projMan = Globals.Info.ProjektManagementDataStoreBL()
      Dim table = projMan.GetTable(tableId)

      If (table.IsNotNull()) Then
        table.ColumnInfo.LazyLoad()
        For Each col In headerTitles
          Dim column = New Config.GcfDialogInfo.Column()
          column.Name = col
          Dim aliasName = table.ColumnInfo.
                                Where(Function(c) c.Name = col).
                                Select(Function(c) c.DisplayName).
                                FirstOrDefault()
          If (aliasName.IsNotEmpty()) Then
            column.Alias = aliasName
          End If
          columns.Add(column)
        Next
      End If
    End Using
    Return columns
  End Function

  Private Function GetMultieditorDataTable() As DataTable
    Try
      ' The Return value is read into a DataTable before Finally closes the temp table.
      Return MiDataGIS.CreateTempTable("gmMultieditor", "tmpME", $"Bezug = {MiDataGIS.HandleQuotes(_gisTab)}").GetDataTable
    Finally
      MiDataGIS.Table("tmpME").Close()
    End Try
  End Function

  Private Function GetMultieditorLinkDataTable() As DataTable
    Try
      ' Joins gmMultieditor to gmLink on Bezug = Tab1 and Ziel = Tab2. It then keeps the gmLink
      ' rows in that join, grouped so each Tab1 appears once.
      Dim links(1) As IGisData.CreateTempTableLinkCols
      links(0).LinkCol1 = "Bezug"
      links(0).LinkCol2 = "Tab1"
      links(1).LinkCol1 = "Ziel"
      links(1).LinkCol2 = "Tab2"
      DataGis.CreateTempTableLink("gmMultieditor", "gmLink", links, "tmpMELink")
      DataGis.CreateTempTable("gmLink", "tmpMELink2", "Id IN (SELECT Id from tmpMELink) group by Tab1")
      Return DataGis.Table("tmpMELink2").GetDataTable()
    Finally
      DataGis.Table("tmpMELink").Close()
      DataGis.Table("tmpMELink2").Close()
    End Try
  End Function

  ''' <summary>
  ''' Moves the layerlist entries that are editable layers of map window winId to the front, in
  ''' layer order, and returns the same list object. For example, [A,B,C] with editable layers [C,A]
  ''' becomes [C,A,B].
  ''' </summary>
  Private Function PrepareLayerlist(winId As Integer, layerlist As List(Of String)) As List(Of String)
    Dim _gisTableList As New List(Of String)
    Dim i As Integer = 0
    ' Duplicate layer names are dropped so each one is moved only once.
    For Each layer As String In _appGis.Map(winId).Layers.Names(IGisApplication.IMapper.ILayers.LayerStatus.Editable)
      If Not _gisTableList.Contains(layer) Then
        _gisTableList.Add(layer)
      End If
    Next
    For Each layer As String In _gisTableList
      Dim idx As Integer = layerlist.IndexOf(layer)
      If idx > -1 Then
        layerlist.RemoveAt(idx)
        ' Position i counts the entries already moved. Layers not in layerlist leave i unchanged.
        layerlist.Insert(i, layer)
        i += 1
      End If
    Next
    Return layerlist
  End Function

End Class
