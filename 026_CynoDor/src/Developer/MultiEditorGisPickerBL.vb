' Builds the Gcf configuration for a GIS picker dialog, either from the current map selection or
' from a circular search around a point. Each InitializeBl overload settles the base table in
' _gisTab and then calls SetGispickerGcf, which decides how the Gcf is made. On the selection
' paths, CheckSelection may first swap _gisTab for a linked table that has cfg_Multieditor rows
' and move the selection onto it. The nested MultiEditorInfo matches the base table's non-standard
' links against cfg_Multieditor rows. One self-joined match lets that row's KarteiTyp pick a
' stored Gcf file or a multieditor Gcf; every other case builds a generic picker Gcf from header
' columns and a minimum zoom read lazily from the first cfg_Multieditor row.
Imports CynoDor.Resources.Resources
Imports CynoDor.Data
Imports CynoDor.Data.Tables.GCF
Imports CynoDor.Data.GIS
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports System.Linq
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Data.Tables.Database.ProjectManagement
Imports CynoDor.Gis.Mif
Imports CynoDor.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData


Namespace Developer
Public Class MultiEditorGisPickerBL

	''' <summary>
	''' Records which entry path built the picker: GisPicker for the point search, Karte for the
	''' parameterless overload and AutoMenue for the data-table overload. CheckSelection also
	''' switches to AutoMenue when it redirects to a linked table, and the value is passed on to
	''' GcfBL.GetGisPickerGcf.
	''' </summary>
	Friend Enum GisPickerType As Byte
		GisPicker = 1
		Karte = 2
		AutoMenue = 3
	End Enum

    ''' <summary>
    ''' Raised only by the point-search overload and only when more than one table has hits;
    ''' chosenTable is ByRef so the handler returns its pick through it.
    ''' </summary>
    Public Event ChooseTable(tablelist As String(), ByRef chosenTable As String)

    ''' <summary>
    ''' Collects, for one base table, the cfg_Multieditor rows and link infos that belong to its
    ''' non-standard links, so SetGispickerGcf can tell whether a dedicated file card applies.
    ''' </summary>
    Private Class MultiEditorInfo

      Public Property MultiEditorLookUp As List(Of DataRow)
      Public Property LinkLookUp As Dictionary(Of Int32, ILink.LinkInfo())
      Public Property LinkTable As DataTable

      Private Property MiDataGis As Gis.MapInfo.Data

      Public Sub New(gis As IGisData)
        MiDataGis = gis.ToMIDataGis
      End Sub

      ''' <summary>
      ''' Both lookups are reset on each call. For each link row, the cfg_Multieditor rows are
      ''' filtered to Bezug = left join table and Ziel = right join table. A link is kept only when
      ''' exactly one row matches and the link exists for tableName, so ambiguous or unconfigured
      ''' links are dropped. A link id appearing twice among kept links would make Dictionary.Add
      ''' throw.
      ''' </summary>
      Public Sub Init(tableName As String, multiEditorDataTable As DataTable)
        MultiEditorLookUp = New List(Of DataRow)
        LinkLookUp = New Dictionary(Of Int32, ILink.LinkInfo())

        Dim muView As New DataView(multiEditorDataTable)
        LinkTable = MiDataGis.CreateTempTable("Link", "tmpLinkME2", $"{FieldNameConstants.Firstlink}={MiDataGis.HandleQuotes(tableName)} AND NOT {FieldNameConstants.Verbindung}={MiDataGis.HandleQuotes(ILink.LinkVerbindung.Standard.ToString)} ORDER BY Sortsequence").GetDataTable
        Dim link = New Data.Tables.Gcf.Link(LinkTable)

        For Each lr As DataRow In LinkTable.Rows
          Dim Tab1 As String = DataTools.GetTrimmedRecValueS(lr, FieldNameConstants.BaseJoinleft)
          Dim Tab2 As String = DataTools.GetTrimmedRecValueS(lr, FieldNameConstants.BaseJoinright)
          Dim LId As Int32 = DataTools.GetRecValueI(lr, FieldNameConstants.Link_Table_ID)

          muView.RowFilter = $"{FieldNameConstants.Bezug} = {ADO.Tools.HQ(Tab1)} AND {FieldNameConstants.Ziel} = {ADO.Tools.HQ(Tab2)}"
          If muView.Count > 0 Then
            If link.LinkExists(LId, tableName) Then
              If (muView.Count = 1) Then
                MultiEditorLookUp.Add(muView(0).Row)
                LinkLookUp.Add(LId, link.GetLinkInfos(LId, tableName))
              End If
            End If
          End If
        Next
      End Sub

      ''' <summary>
      ''' True only for exactly one kept row whose Bezug and Ziel name the same table, for example
      ''' Bezug = Ziel = "Haus".
      ''' </summary>
      Public ReadOnly Property MultiEditorIsSingleBaseJoin As Boolean
        Get
          Return MultiEditorLookUp.Count = 1 AndAlso MultiEditorLookUp.First().Item("Bezug").ToString = MultiEditorLookUp.First().Item("Ziel").ToString
        End Get
      End Property

      ''' <summary>
      ''' index addresses MultiEditorLookUp, so it must be below its Count; SetGispickerGcf only
      ''' calls it with 0 after MultiEditorIsSingleBaseJoin is true.
      ''' </summary>
      Public Function GetFilecardType(index As Integer) As MultiEditorBoxBL.KarteiTyp
        Return CType(MultiEditorLookUp(index).Item("KarteiTyp"), MultiEditorBoxBL.KarteiTyp)
      End Function

    End Class

    Public Sub New(uGis As IGisMain)
		_mainGis = uGis
	End Sub

	Private ReadOnly Property DataGis As IGisData
		Get
			Return _mainGis.GisData
		End Get
	End Property

	Private ReadOnly Property MiDataGIS As Gis.MapInfo.Data
		Get
			Return DataGis.ToMIDataGis
		End Get
	End Property

#Region "Properties"
	Private ReadOnly _mainGis As IGisMain
	''' <summary>
	''' Base table the picker is built for; set by every InitializeBl overload and possibly replaced
	''' by CheckSelection.
	''' </summary>
	Private _gisTab As String
	Private _gispickerCfg As Gcf
	''' <summary>
	''' Set by the data-table overload, or by CheckSelection to the original table when it
	''' redirects; otherwise it is passed on as Nothing.
	''' </summary>
	Private _dataTable As String
	Private _isInitialized As Boolean
	Private _HeaderTitle As String
	Private _MultieditorDataTable As DataTable
	Private _HeaderColumns As List(Of GcfDialogInfo.Column)


	Public ReadOnly Property IsInitialized As Boolean
		Get
			Return _isInitialized
		End Get
	End Property

	''' <summary>
	''' Computed on first use and then cached for the life of the instance, so a later change of
	''' _gisTab does not refresh it.
	''' </summary>
	Private ReadOnly Property HeaderTitleColumnnames As String
		Get
			If _HeaderTitle.IsEmpty Then
				_HeaderTitle = GetHeaderTitleColumnnames()
			End If
			Return _HeaderTitle
		End Get
	End Property

	Private ReadOnly Property MultieditorDataTable As DataTable
		Get
			' Cached like the header title; all header properties below read its first row.
			If _MultieditorDataTable.IsNull Then
				_MultieditorDataTable = GetMultieditorDataTable()
			End If
			Return _MultieditorDataTable
		End Get
	End Property

	Private ReadOnly Property HeaderTitleColumnIndexes As String
		Get
			' Reads row 0, so at least one cfg_Multieditor row is required; SetGispickerGcf throws
			' WRN_0055 before this can be reached with an empty table.
			Return CStr(MultieditorDataTable.Rows(0).Item("Spalte"))
		End Get
	End Property

	Public ReadOnly Property HeaderDbTablename As String
		Get
			Return CStr(MultieditorDataTable.Rows(0).Item("Bezug"))
		End Get
	End Property



	Public ReadOnly Property GisPickerGcf As Gcf
		Get
			Return _gispickerCfg
		End Get
	End Property

	Public ReadOnly Property HeaderColumns As List(Of GcfDialogInfo.Column)
		Get
			' Built once on first access and reused afterwards.
			If _HeaderColumns.IsNull Then
				_HeaderColumns = GetHeaderColumns()
			End If
			Return _HeaderColumns

		End Get
	End Property
#End Region

#Region "Methods"
	''' <summary>
	''' Searches every multieditor base table for features within radius of (rechtswert, hochwert).
	''' No hits throws WRN_0053, and a single table is used directly. Several tables go to
	''' ChooseTable, with the visible layers of window winId ordered first when winId &gt; -1.
	''' </summary>
	Public Sub InitializeBl(rechtswert As Double, hochwert As Double, radius As Double, winId As Integer)
		Dim tabstr As String = Nothing
		Dim tablist As List(Of String) = GetTableList(rechtswert, hochwert, radius)
		If tablist Is Nothing Then Throw New InfoException(WRN_0053)
		If tablist.Count = 0 Then
			Throw New InfoException(WRN_0053)
		ElseIf tablist.Count = 1 Then
			tabstr = tablist(0)
		ElseIf tablist.Count > 1 Then
			Dim sw As List(Of String), _
					plist As String() = Nothing

			If winId > -1 Then
				sw = PrepareLayerlist(winId, tablist)
				plist = sw.ToArray
			Else
				plist = tablist.ToArray
			End If
			' The handler must set chosenTable. If no handler runs, or it leaves Nothing, nothing
			' is built and IsInitialized stays False.
			RaiseEvent ChooseTable(plist, tabstr)
		End If
		If Not tabstr Is Nothing Then
			_gisTab = tabstr
			SetGispickerGcf(GisPickerType.GisPicker, rechtswert, hochwert, radius)
			_isInitialized = True
		End If
	End Sub

	''' <summary>
	''' Uses the current selection's base table; an empty name throws WRN_0006 before anything is
	''' built.
	''' </summary>
	Public Sub InitializeBl(dataTable As String)
		Dim pickerType As GisPickerType = GisPickerType.AutoMenue
		_gisTab = DataGis.Selection.BaseTableName
		If String.IsNullOrEmpty(_gisTab) Then Throw New InfoException(WRN_0006)
		_dataTable = dataTable
		pickerType = CheckSelection(pickerType)
		SetGispickerGcf(pickerType)
		_isInitialized = True
	End Sub

	Public Sub InitializeBl()
		Dim pickerType As GisPickerType = GisPickerType.Karte

		_gisTab = DataGis.Selection.BaseTableName
		' Unlike the data-table overload, _dataTable is only set here if CheckSelection redirects
		' to a linked table.
		pickerType = CheckSelection(pickerType)
		SetGispickerGcf(pickerType)
		_isInitialized = True
	End Sub


	''' <summary>
	''' Returns Nothing only when GetMultieditorLinkDataTable does. Each distinct Tab1 is tested
	''' once, and only when it is open and mappable, by a circle search into a temp table that is
	''' closed even if the search throws.
	''' </summary>
	Private Function GetTableList(rechtswert As Double, hochwert As Double, radius As Double) As List(Of String)
		Dim lt As DataTable = GetMultieditorLinkDataTable()
		If lt Is Nothing Then Return Nothing

		Dim tabstr As New List(Of String)
		For Each r As DataRow In lt.Rows
			Dim tb1 = DataTools.GetTrimmedRecValueS(r, "Tab1")
			If tabstr.IndexOf(tb1) = -1 Then
				If MiDataGIS.Table(tb1).Open AndAlso MiDataGIS.Table(tb1).Mappable Then
					Try
						Dim it = MiDataGIS.CreateTempTableByCircle(tb1, "TmpGisPicker", rechtswert, hochwert, radius)
						If it.Rows.Count > 0 Then
							tabstr.Add(tb1)
						End If
					Finally
						MiDataGIS.Table("TmpGisPicker").Close()
					End Try
				End If

			End If
		Next
		Return tabstr
	End Function

	''' <summary>
	''' On the point-search path, the hits inside the circle become the current selection before the
	''' Gcf is built, so later steps work on exactly those features; no hits throws WRN_0054.
	''' </summary>
	Private Sub SetGispickerGcf(pickerType As GisPickerType, rechtswert As Double, hochwert As Double, radius As Double)
		If _gisTab Is Nothing Then Return
		Dim it As IGisData.ITable
		If pickerType = GisPickerType.GisPicker Then
			Try
				it = MiDataGIS.CreateTempTableByCircle(_gisTab, "TmpMEGisPicker", rechtswert, hochwert, radius)
				If it.Rows.Count = 0 Then Throw New InfoException(WRN_0054)
				DataGis.CreateSelectionFromTable("TmpMEGisPicker", "TmpMEGisPicker")
			Finally
				MiDataGIS.Table("TmpMEGisPicker").Close()
			End Try
		End If
		SetGispickerGcf(pickerType)
	End Sub

	''' <summary>
	''' Returns pickerType unchanged when _gisTab itself has cfg_Multieditor rows. Otherwise each
	''' linked table a with a row Bezug = a, Ziel = _gisTab gets the current selection projected
	''' through the link infos, and the last such a wins. It becomes _gisTab, the original table
	''' moves to _dataTable and AutoMenue is returned. For example, a selection in "Strasse" with a
	''' row Bezug "Knoten", Ziel "Strasse" gives _gisTab "Knoten" and _dataTable "Strasse".
	''' </summary>
	Private Function CheckSelection(pickerType As GisPickerType) As GisPickerType
		Dim it As IGisData.ITable
		Try
			' Prüfen ob selektierte Tabelle ein Multieditor ist
			it = MiDataGIS.CreateTempTable("cfg_Multieditor", "tmpTableME", $"Bezug ={MiDataGIS.HandleQuotes(_gisTab)}")
			If it.Rows.Count = 0 Then
				' Nicht gefunden, mit Multieditortabelle joinen und erneut prüfen
				Dim mft = MiDataGIS.Table("cfg_Multieditor").GetDataTable
				Dim link = New Data.Tables.Gcf.Link(MiDataGIS.Table("link").GetDataTable)
				Dim basetab = _gisTab
        For Each a As String In link.GetLinkedTables(_gisTab)
          mft.DefaultView.RowFilter = $"Bezug = {ADO.Tools.HQ(a)} AND Ziel = {ADO.Tools.HQ(_gisTab)}"
          If mft.DefaultView.Count > 0 Then
            Try
              Dim lis = link.GetLinkInfos(_gisTab, a)
              DataGis.CreateTempTableFromSelection("tmpTableME2")
              DataGis.CreateTempTable("tmpTableME2", "tmpTableME3", lis)
              DataGis.CreateSelectionFromTable("tmpTableME3", a)
              basetab = a
              pickerType = GisPickerType.AutoMenue
            Finally
              If DataGis.Selection.BaseTableType <> IGis.TableType.AsciiImport Then
              Else
                DataGis.Table("tmpTableME2").Close()
                DataGis.Table("tmpTableME3").Close()
              End If
            End Try

          End If
        Next
				If basetab <> _gisTab Then
					_dataTable = _gisTab
					_gisTab = basetab
				End If
			End If
		Finally
			MiDataGIS.Table("tmpTableME").Close()
		End Try
		Return pickerType
	End Function

	''' <summary>
	''' Throws WRN_0055, naming the table, when cfg_Multieditor has no row for _gisTab; every later
	''' step relies on that first row.
	''' </summary>
	Private Sub SetGispickerGcf(pickerType As GisPickerType)
		If _gisTab Is Nothing Then Return

		If MultieditorDataTable.Rows.Count = 0 Then Throw New InfoException(String.Format(WRN_0055, _gisTab))

		' Stays 0 when CFG_METARELATIONEN is open but has no MinZoom row or more than one. If that
		' table is not open, the value comes from the MinZoom column of the first cfg_Multieditor
		' row.
		Dim minzoom As Int64
		If DataGis.Table("CFG_METARELATIONEN").Open Then
			Dim metaDataTable As DataTable = GetMetaRelationDataTable()
			Dim rows As DataRow() = metaDataTable.Select("Key=" & ADO.Tools.HQ("MinZoom"))
			If rows.Length = 1 Then
				minzoom = DataTools.GetRecValueL(rows(0), "Value")
			End If
		Else
			minzoom = CLng(MultieditorDataTable.Rows(0).Item("MinZoom"))
		End If
		Dim gcfDal As New GcfBL()

    Dim nfo = new MultiEditorInfo(DataGis)
    nfo.Init(_gisTab, MultieditorDataTable)
    ' Only a single self-joined link lets the row's KarteiTyp choose: MultiEditor loads the
    ' table's stored Gcf file and Autokartei builds one from the link data. Any other type, and
    ' every other case, falls back to the generic picker Gcf.
    If (nfo.MultiEditorIsSingleBaseJoin) Then
      Select Case nfo.GetFilecardType(0)
        Case MultiEditorBoxBL.KarteiTyp.MultiEditor
          Dim gcfFilePath As String = ApplicationInfoDev.GetInfoDev.GetGcfPath(_gisTab, False)
          _gispickerCfg = New Gcf(gcfFilePath)
        case MultiEditorBoxBL.KarteiTyp.Autokartei

          _gispickerCfg = gcfDal.GetMultiEditorGcf(_gisTab, nfo.MultiEditorLookUp(0), DataGis, 21, nfo.LinkLookUp, nfo.LinkTable)

        Case Else
          _gispickerCfg = gcfDal.GetGisPickerGcf(_gisTab, minzoom, HeaderTitleColumnnames, pickerType, _dataTable, HeaderColumns)
      End Select
    Else
      _gispickerCfg = gcfDal.GetGisPickerGcf(_gisTab, minzoom, HeaderTitleColumnnames, pickerType, _dataTable, HeaderColumns)
    End If
  End Sub

	''' <summary>
	''' A blank Spalte value defaults to up to the first three columns: 1 column gives "1", 2 give
	''' "1,2", and 5 give "1,2,3". The list is then passed to GetCleanedColumnList.
	''' </summary>
	Private Function GetHeaderTitleColumnnames() As String
		Dim columnlist As String = HeaderTitleColumnIndexes
		If columnlist.Trim = "" Then
			columnlist = "1"
			Dim numberOfColumns As Int32 = DataGis.Table(_gisTab).Columns.Count
			If numberOfColumns > 1 Then
				columnlist &= ",2"
				If numberOfColumns > 2 Then
					columnlist &= ",3"
				End If
			End If
		End If
		Return DataGis.Table(_gisTab).GetCleanedColumnList(columnlist)
	End Function

	Private Function GetMetaRelationDataTable() As DataTable
		Try
			' Filters CFG_METARELATIONEN to the rows whose Table is _gisTab.
			Dim metaRelationTable = MiDataGIS.CreateTempTable("CFG_METARELATIONEN", "tmpMetaRelation", "Table =" & MiDataGIS.HandleQuotes(_gisTab))
			Dim data As DataTable = metaRelationTable.GetDataTable()
			' The temp table is closed on success. On failure it is closed by name and the error is
			' passed on.
			metaRelationTable.Close()
			Return data
		Catch ex As Exception
			MiDataGIS.Table("tmpMetaRelation").Close()
			Throw
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Returns an empty list when relationen is not open, holds no Table_ID for HeaderDbTablename,
	''' or the project-management store has no such table. Otherwise each name from
	''' HeaderTitleColumnnames, split on ";", becomes a column whose Alias is the stored display
	''' name when one is found.
	''' </summary>
	Private Function GetHeaderColumns() As List(Of GcfDialogInfo.Column)
		Dim gisheadercols As New List(Of GcfDialogInfo.Column)
		' Hier erst mal die Relationen abklären
		Dim rels = DataGis.Table("relationen")

		If rels.Open() Then
			Dim tableUid As Guid = rels.ExecuteScalar($"SELECT Table_ID FROM relationen WHERE Tabelle = {rels.HandleQuotes(HeaderDbTablename)}").ConvertTo(Of Guid)(True)

			If tableUid.IsNull OrElse tableUid.Equals(Guid.Empty) Then
				Return gisheadercols
			Else
				Dim spalten As List(Of String) = HeaderTitleColumnnames.Split(CChar(";")).ToList()
				Using projektManagementDataStoreBL = ApplicationInfoDev.GetInfo().ProjektManagementDataStoreBL
					Dim t = projektManagementDataStoreBL.GetTable(tableUid)
            If t.IsNotNull Then
              t.ColumnInfo.LazyLoad
              For Each s As String In spalten
                Dim colIni As New GcfDialogInfo.Column
                colIni.Name = s
                Dim [alias] = t.ColumnInfo.Where(Function(c) c.Name = s).Select(Function(c) c.DisplayName).FirstOrDefault
                If [alias].IsNotEmpty Then colIni.Alias = [alias]
                gisheadercols.Add(colIni)
              Next
            End If
				End Using
			End If
		End If
		Return gisheadercols
	End Function

	''' <summary>
	''' The Return expression is evaluated before Finally runs, so the rows are read before the temp
	''' table is closed.
	''' </summary>
	Private Function GetMultieditorDataTable() As DataTable
		Try
			Return MiDataGIS.CreateTempTable("cfg_Multieditor", "tmpME", "Bezug =" + MiDataGIS.HandleQuotes(_gisTab)).GetDataTable()
		Finally
			MiDataGIS.Table("tmpME").Close()
		End Try
	End Function

	''' <summary>
	''' Joins cfg_Multieditor to Link on Bezug = Tab1 and Ziel = Tab2, then selects the matching
	''' Link rows grouped by Tab1. This gives GetTableList one row per left table.
	''' </summary>
	Private Function GetMultieditorLinkDataTable() As DataTable
		Try
			Dim linkcols(1) As IGisData.CreateTempTableLinkCols
      linkcols(0).LinkCol1 = "Bezug"
      linkcols(0).LinkCol2 = "Tab1"
      linkcols(1).LinkCol1 = "Ziel"
      linkcols(1).LinkCol2 = "Tab2"
			DataGis.CreateTempTableLink("cfg_Multieditor", "Link", linkcols, "tmpMELink")
			Dim linkfilter = "ID IN (SELECT ID from tmpMELink) group by Tab1"
			DataGis.CreateTempTable("Link", "tmpMELink2", linkfilter)
			Dim data As DataTable = DataGis.Table("tmpMELink2").GetDataTable()
			Return data
		Finally
			DataGis.Table("tmpMELink").Close()
			DataGis.Table("tmpMELink2").Close()
		End Try
	End Function


	''' <summary>
	''' Reorders layerlist in place and returns the same list: visible layers of map winId that
	''' occur in it move to the front in the map's order. For example, layerlist A,B,C with visible
	''' layers C,B becomes C,B,A.
	''' </summary>
	Private Function PrepareLayerlist(winId As Integer, layerlist As List(Of String)) As List(Of String)
		' versuchen die Names von IGisApplication zu liefern

		Dim templayerlist As New List(Of String)
		Dim counter As Integer = 0
		' In templayerlist füllen
		For Each n As String In _mainGis.GisApplication.Map(winId).Layers.Names(IGisApplication.IMapper.ILayers.LayerStatus.Visible)
			If Not templayerlist.Contains(n) Then
				templayerlist.Add(n)
			End If
		Next
		' Elemente aus layerlist herausnehmen wenn in templayerlist
		For Each s As String In templayerlist
			Dim indx = layerlist.IndexOf(s)
			If indx > -1 Then
				layerlist.RemoveAt(indx)
				layerlist.Insert(counter, s)
				counter += 1
			End If
		Next
		Return layerlist
	End Function

#End Region
End Class
End Namespace
