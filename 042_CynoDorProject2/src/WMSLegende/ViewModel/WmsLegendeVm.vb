' Builds a legend view of the WMS tables open in the GIS and shows a chosen legend as a raster map
' window. The capability list is read from the GIS table files once, copied into the legend list
' and flattened into a grouped CollectionView, all triggered from the constructor.
' GetTmpLegendPath and OpenRasterInMapInfo work as a pair: the first picks a bitmap path in the
' temp folder, and the second registers that bitmap as a raster table and maps it.
Imports System.Windows.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace WMSLegende.ViewModel

	''' <summary>
	''' Zeigt Legende von InfoWMS an, die in den CynoDor-Gis und als Capabilities-Documente in den Raster-Tabellenin sind.
	''' </summary>
	Public Class WmsLegendeVm
		Inherits ViewModelBase
		Private _CapabilitysList As List(Of WmsCapabilitiesGis)
		Private _LegendenList As List(Of WmsCapabilitiesGis)

		Public Sub New()
			' Reading GisLegendenView here builds the capability list, the legend list and the
			' grouped view before the window binds to them.
			Dim testView = GisLegendenView
		End Sub

		Private ReadOnly Property MiDataGis As CynoDor.Gis.MapInfo.Data
			Get
				Return Globals.info.MiDataGis
			End Get
		End Property
		Private ReadOnly Property AppGis As IGisApplication
			Get
				Return Globals.info.AppGis
			End Get
		End Property


		''' <summary>
		''' Read only through SetLegendenListVM, which runs once because LegendenListVM keeps its
		''' copy in _LegendenList.
		''' </summary>
		Private ReadOnly Property CapabilitysList As List(Of WmsCapabilitiesGis)
			Get
				If _CapabilitysList Is Nothing Then
					_CapabilitysList = New List(Of WmsCapabilitiesGis)
					For Each GISTableName As String In AppGis.Tables.GetList(False)
						Dim path As String = MiDataGis.Table(GISTableName).FilePath
						Dim mitabletyp As MITableType = MITabFileInfo.GetMiTableType(path)
						' Only tables whose file reports the WMS table type give an entry; the
						' table name, capabilities URL and layers come from the .tab file.
						If mitabletyp = MITableType.WMS Then
							Dim mif As New MITabFileInfo.WmsInfo(path)
							_CapabilitysList.Add(New WmsCapabilitiesGis(GISTableName, mif.UrlCapabilities, mif.Layers))
						End If
					Next

				Else
					Throw New Exception("NotImplementet")
				End If
				Return _CapabilitysList
			End Get
		End Property

		''' <summary>
		''' Picks a free base name in the temp folder while a table of that name is open:
		''' tmpCynoDorLegende, then tmpCynoDorLegende0, tmpCynoDorLegende1 and so on. Returns the
		''' .bmp path; the .tab of the same base name is created when it is registered.
		''' </summary>
		Public ReadOnly Property GetTmpLegendPath As String
			Get
				Dim ordner As String = Globals.info.TempPath
				Dim grundName As String = "tmpCynoDorLegende"
				Dim zähler As Integer = 0
				Dim filePath As String = System.IO.Path.Combine(ordner, grundName)
				Dim exist As Boolean = IO.File.Exists(filePath & ".tab")
				While exist
					If IO.File.Exists(filePath & ".tab") Then
						' The base name moves on only while a table of that name is open in the
						' GIS, so an existing .tab whose table is closed is reused.
						If MiDataGis.Table(grundName).Open Then

							grundName = "tmpCynoDorLegende" + zähler.ToString()
							zähler += 1
							filePath = IO.Path.Combine(ordner, grundName)
							exist = True
						Else
							exist = False
						End If
					Else
						exist = False
					End If
				End While
				If exist = False Then
					Return filePath & ".bmp"
				Else
					Return Nothing
				End If
			End Get
		End Property
		Public ReadOnly Property LegendenListVM As List(Of WmsCapabilitiesGis)
			Get
				If _LegendenList Is Nothing Then
					SetLegendenListVM()
				End If
				Return _LegendenList
			End Get
		End Property

		Private Sub SetLegendenListVM()
			_LegendenList = New List(Of WmsCapabilitiesGis)
			For Each ll As WmsCapabilitiesGis In CapabilitysList
				_LegendenList.Add(ll)
			Next
		End Sub

		Private _GisLegendenView As CollectionView
		Public ReadOnly Property GisLegendenView As CollectionView
			Get
				If _GisLegendenView Is Nothing Then
					' Flattens to one row per legend entry, carrying its table name and parent
					' layer title; tables without a GisLegende or LayerLegendenInfoList give no
					' rows.
					Dim llShow = (From ll In LegendenListVM
								  Where Not ll.GisLegende Is Nothing AndAlso Not ll.GisLegende.LayerLegendenInfoList Is Nothing
								  From glegende In ll.GisLegende.LayerLegendenInfoList
								  From layLegende In glegende.WmsLegendenList
								  Select ll.GisTableName, glegende.ParentLayerTitle, Legende = layLegende
								 ).ToList()

					_GisLegendenView = DirectCast(CollectionViewSource.GetDefaultView(llShow), CollectionView)
					' Group names must match the anonymous type's property names, giving groups by
					' table first and parent layer title inside them.
					_GisLegendenView.GroupDescriptions.Add(New PropertyGroupDescription("GisTableName"))
					_GisLegendenView.GroupDescriptions.Add(New PropertyGroupDescription("ParentLayerTitle"))
				End If
				Return _GisLegendenView
			End Get
		End Property


		Public Sub OpenRasterInMapInfo(path As String)
			Dim fInfo As New System.IO.FileInfo(path)
			' Same folder and base name with the extension replaced, for example
			' C:\Temp\tmpCynoDorLegende0.bmp becomes C:\Temp\tmpCynoDorLegende0.Tab.
			Dim tabPath As String = fInfo.FullName.Substring(0, fInfo.FullName.Length - fInfo.Extension.Length) & ".Tab"


			Dim viewName As String = fInfo.Name
			Dim img As New System.Windows.Media.Imaging.BitmapImage(New Uri(path))
			Dim culture As New System.Globalization.CultureInfo("en")
			' Size in inches is pixels divided by DPI, e.g. 960 px at 96 dpi gives 10; the "en"
			' culture writes a dot as the decimal separator inside the command.
			Dim xin As String = (img.PixelWidth / img.DpiX).ToString(culture)

			Dim yin As String = (img.PixelHeight / img.DpiY).ToString(culture)

			viewName = viewName.Substring(0, viewName.Length - fInfo.Extension.Length)
			' Registers the bitmap as a raster table, opens it and maps it in a new window by its
			' base name. It then titles that window and sizes it to the image's inches before
			' zooming to the whole image.
			Dim cmd As String = String.Format("Register table ""{0}"" Type RASTER into ""{1}"" Open Table ""{2}"" Interactive " &
			 " map from {3} set map window frontwindow() Layer 1 Zoom(1,1) off set window frontwindow() title ""WMS Legende"" width {4} Units ""in"" height {5} units ""in"" set map window frontwindow() zoom Entire", path, tabPath, tabPath, viewName, xin, yin)
			MiDataGis.MiDo(cmd)


		End Sub
	End Class
End Namespace
