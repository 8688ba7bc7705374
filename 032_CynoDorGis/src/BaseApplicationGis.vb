Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.Geometry
' (VB imports no interface: its nested types the file uses are imported by alias)
Imports IMapper = CynoDor.Contracts.Gis.IGisApplication.IMapper
Imports ITables = CynoDor.Contracts.Gis.IGisApplication.ITables
Imports IWindow = CynoDor.Contracts.Gis.IGisApplication.IWindow
Imports IWindows = CynoDor.Contracts.Gis.IGisApplication.IWindows
Imports MenuItem = CynoDor.Contracts.Gis.IGisApplication.MenuItem

''' <summary>
''' Base class for GIS application implementation.
''' This abstract class implements some interfaces for all GIS providers.
''' Implementation classes should derive from this class.
''' </summary>
''' <remarks>Written after the C# copy in 029 (CynoDor/Gis/BaseApplicationGis.cs).</remarks>
<Serializable>
<System.Runtime.InteropServices.ComVisible(False)>
Public MustInherit Class BaseApplicationGis
    Implements IGisApplication

    ''' <summary>
    ''' Is GIS initialized? (as BaseCommonGis: a plain flag)
    ''' </summary>
    Public Property IsInitialized As Boolean Implements IGisCommon.IsInitialized

    ''' <summary>Browsing tables in list</summary>
    Public MustOverride Sub BrowseTables(lstTables As List(Of String)) Implements IGisApplication.BrowseTables
    ''' <summary>Name of the Projekt sidebar window</summary>
    Public MustOverride ReadOnly Property ProjektWindowId As String Implements IGisApplication.ProjektWindowId
    ''' <summary>Enables or disables the window handler</summary>
    Public MustOverride Property DisableWindowHandler As Boolean Implements IGisApplication.DisableWindowHandler
    ''' <summary>Init menu of GIS windows</summary>
    Public MustOverride Function InitMenu(rootMenu As String, menuList As List(Of MenuItem)) As Boolean Implements IGisApplication.InitMenu
    ''' <summary>IGisApplication.IMapper based on given id</summary>
    Public MustOverride Function Map(id As Integer) As IMapper Implements IGisApplication.Map
    ''' <summary>IGisApplication.IMapper based on given IGisApplication.IMapper name</summary>
    Public MustOverride Function Map(pName As String) As IMapper Implements IGisApplication.Map
    ''' <summary>IGisApplication.IMapper based on currently selected IGisApplication.IMapper (on front window)</summary>
    Public MustOverride Function CurrentMap() As IMapper Implements IGisApplication.CurrentMap
    ''' <summary>Alias of the IGisApplication.IMapper in the current window in Desktop file</summary>
    Public MustOverride Property CurrentMapAlias As String Implements IGisApplication.CurrentMapAlias
    ''' <summary>Alias of the map in the front window</summary>
    Public MustOverride Function FrontMapAlias() As String Implements IGisApplication.FrontMapAlias
    ''' <summary>Hide RangeInfo plus sign of Map window</summary>
    Public MustOverride Sub ShowMinus() Implements IGisApplication.ShowMinus
    ''' <summary>Show Range info plus sign in Map window</summary>
    Public MustOverride Sub ShowPlus() Implements IGisApplication.ShowPlus
    ''' <summary>Sets an object selectable in map</summary>
    Public MustOverride Function ShowSelection(mapId As String) As Boolean Implements IGisApplication.ShowSelection
    ''' <summary>Sets an object selectable in map with possibility to set min zoom level in map</summary>
    Public MustOverride Function ShowSelection(mapId As String, minZoom As Double) As Boolean Implements IGisApplication.ShowSelection
    ''' <summary>IGis.IWindow based on given window number</summary>
    Public MustOverride Function Window(winNum As Integer) As IWindow Implements IGisApplication.Window
    ''' <summary>IGis.IWindows list for all opens windows</summary>
    Public MustOverride ReadOnly Property Windows As IWindows Implements IGisApplication.Windows
    ''' <summary>Execute some GIS command</summary>
    Public MustOverride Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean Implements IGisApplication.Execute
    ''' <summary>Execute and return scalar</summary>
    Public MustOverride Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String Implements IGisApplication.ExecuteScalar
    ''' <summary>Handling the quotes in command</summary>
    Public MustOverride Function HandleQuotes(value As String) As String Implements IGisCommon.HandleQuotes
    ''' <summary>Name of the GIS application</summary>
    Public MustOverride ReadOnly Property Name As String Implements IGisApplication.Name
    ''' <summary>Version number of the GIS application</summary>
    Public MustOverride ReadOnly Property Version As String Implements IGisApplication.Version
    ''' <summary>Full version number of the GIS application</summary>
    Public MustOverride ReadOnly Property FullVersion As String Implements IGisApplication.FullVersion
    ''' <summary>Gis type (MapX, MapInfo Pro, ect...)</summary>
    Public MustOverride ReadOnly Property GisType As IGis.GisType Implements IGisApplication.GisType
    ''' <summary>List of all applications that are running under the GIS</summary>
    Public MustOverride ReadOnly Property RunningApplications As List(Of String) Implements IGisApplication.RunningApplications
    ''' <summary>IGisApplications.ITables for all tables currently open in GIS</summary>
    Public MustOverride ReadOnly Property Tables As ITables Implements IGisApplication.Tables
    ''' <summary>Set distance unit (currently used in range display etc...)</summary>
    Public MustOverride Sub SetDistanceUnit(unit As String) Implements IGisApplication.SetDistanceUnit
    ''' <summary>Run menu command (in MapInfo Pro)</summary>
    Public MustOverride Sub RunMenuCommand(cmdId As Integer) Implements IGisApplication.RunMenuCommand

    ''' <summary>
    ''' Base class for implementation of IWindow interface.
    ''' </summary>
    Protected MustInherit Class BaseWindowInfo
        Implements IWindow
        Public MustOverride ReadOnly Property Height As Integer Implements IWindow.Height
        Public MustOverride ReadOnly Property Id As String Implements IWindow.Id
        Public MustOverride Property Name As String Implements IWindow.Name
        Public MustOverride ReadOnly Property Num As Integer Implements IWindow.Num
        Public MustOverride Sub SaveAs(fileName As String, pWidth As Integer, pHeight As Integer, pTyp As IWindow.PicType) Implements IWindow.SaveAs
        Public MustOverride Sub Close() Implements IWindow.Close
        Public MustOverride ReadOnly Property Table As String Implements IWindow.Table
        Public MustOverride ReadOnly Property Typ As IWindow.WindowTyp Implements IWindow.Typ
        Public MustOverride ReadOnly Property Width As Integer Implements IWindow.Width
        Public MustOverride Property ShowCloseButton As Boolean Implements IWindow.ShowCloseButton
        Public MustOverride Sub SetAsFrontWindow() Implements IWindow.SetAsFrontWindow
        Public MustOverride Sub SaveCloneWindow(fileName As String) Implements IWindow.SaveCloneWindow
    End Class

    ''' <summary>
    ''' Base class for GIS windows implemetation
    ''' </summary>
    Protected MustInherit Class BaseWindowsInfo
        Implements IWindows
        Public MustOverride ReadOnly Property FrontMapWindowId As Integer Implements IWindows.FrontMapWindowId
        Public MustOverride ReadOnly Property FrontMapWindowName As String Implements IWindows.FrontMapWindowName
        Public MustOverride ReadOnly Property Count As Integer Implements IWindows.Count
        Public MustOverride Sub SetMapCenter(x As String, y As String, zoom As Integer, unit As String) Implements IWindows.SetMapCenter
    End Class

    ''' <summary>
    ''' Base class for implementation of IMapper interface.
    ''' </summary>
    <Serializable>
    Public MustInherit Class BaseMapperInfo
        Implements IMapper
        Public MustOverride ReadOnly Property CosmeticLayerName As String Implements IMapper.CosmeticLayerName
        Public MustOverride ReadOnly Property DistanceUnitShortName As String Implements IMapper.DistanceUnitShortName
        Public MustOverride ReadOnly Property HasHotLinks As Boolean Implements IMapper.HasHotLinks
        Public MustOverride ReadOnly Property Id As Integer Implements IMapper.Id
        Public MustOverride Function Layer(index As Integer) As IMapper.ILayer Implements IMapper.Layer
        Public MustOverride Function Layer(pName As String) As IMapper.ILayer Implements IMapper.Layer
        Public MustOverride ReadOnly Property Layers As IMapper.ILayers Implements IMapper.Layers
        Public MustOverride Function GroupLayer(index As Integer) As IMapper.IGroupLayer Implements IMapper.GroupLayer
        Public MustOverride Function GroupLayer(pName As String) As IMapper.IGroupLayer Implements IMapper.GroupLayer
        Public MustOverride ReadOnly Property GroupLayers As IMapper.IGroupLayers Implements IMapper.GroupLayers

        ''' <summary>
        ''' Computed on every read with nothing cached. Nothing when no name list is available;
        ''' layer indexes run from 0 to the name count - 1, as Layer(index) counts from 0, and
        ''' Layer(i) pairs with name i.
        ''' </summary>
        Public ReadOnly Property SelectableLayers As List(Of String) Implements IMapper.SelectableLayers
            Get
                Dim lstSelectableLayers As List(Of String) = Nothing
                Dim layerNameList As List(Of String) = Me.Layers.Names()

                If layerNameList IsNot Nothing Then
                    lstSelectableLayers = New List(Of String)
                    Dim count As Integer = layerNameList.Count
                    For i As Integer = 0 To count - 1
                        If Me.Layer(i).Selectable Then
                            lstSelectableLayers.Add(layerNameList(i))
                        End If
                    Next
                End If

                Return lstSelectableLayers
            End Get
        End Property

        Public MustOverride ReadOnly Property Name As String Implements IMapper.Name
        Public MustOverride ReadOnly Property Scale As Double Implements IMapper.Scale
        Public MustOverride Property Title As String Implements IMapper.Title
        Public MustOverride Property Zoom As Double Implements IMapper.Zoom
        Public MustOverride Property Center As Point Implements IMapper.Center
        Public MustOverride Property Enhanced As Boolean Implements IMapper.Enhanced
        Public MustOverride WriteOnly Property Redraw As Boolean Implements IMapper.Redraw
        Public MustOverride Sub RemoveHiddenLayers() Implements IMapper.RemoveHiddenLayers
        Public MustOverride Sub AddLayers(layerNameList As List(Of String)) Implements IMapper.AddLayers
        Public MustOverride Sub AddLayer(layerName As String, newIndex As Integer) Implements IMapper.AddLayer
        Public MustOverride Sub AddLayer(layerName As String, newIndex As Integer, mapBasicString As String) Implements IMapper.AddLayer
        Public MustOverride Sub RemoveLayers(layerName As String) Implements IMapper.RemoveLayers
        Public MustOverride Sub RemoveLayers(layerNameList As List(Of String)) Implements IMapper.RemoveLayers
        Public MustOverride Sub RemoveLayers(layerId As Integer) Implements IMapper.RemoveLayers
        Public MustOverride Sub ZoomAll() Implements IMapper.ZoomAll
        Public MustOverride Sub NextView() Implements IMapper.NextView
        Public MustOverride Sub BackView() Implements IMapper.BackView
        Public MustOverride ReadOnly Property EditableLayerIndex As Integer Implements IMapper.EditableLayerIndex
        Public MustOverride ReadOnly Property CoordSysEpsgCode As Integer Implements IMapper.CoordSysEpsgCode
        Public MustOverride ReadOnly Property CoordSys As String Implements IMapper.CoordSys
        Public MustOverride Function HasVisibleObjects() As Boolean Implements IMapper.HasVisibleObjects

        ''' <summary>
        ''' Base class for layer info
        ''' </summary>
        Protected MustInherit Class BaseLayerInfo
            Implements IMapper.ILayer
            Public MustOverride Property Index As Integer Implements IMapper.ILayer.Index
            Public MustOverride ReadOnly Property [Alias] As String Implements IMapper.ILayer.Alias
            Public MustOverride ReadOnly Property BackgroundTransparent As Boolean Implements IMapper.ILayer.BackgroundTransparent
            Public MustOverride ReadOnly Property Display As IMapper.ILayer.DisplayTyp Implements IMapper.ILayer.Display
            Public MustOverride ReadOnly Property HotLink As IMapper.ILayer.HotLinkInfo Implements IMapper.ILayer.HotLink
            Public MustOverride ReadOnly Property Map As IMapper Implements IMapper.ILayer.Map
            Public MustOverride ReadOnly Property Name As String Implements IMapper.ILayer.Name
            Public MustOverride ReadOnly Property Path As String Implements IMapper.ILayer.Path
            Public MustOverride Property Selectable As Boolean Implements IMapper.ILayer.Selectable
            Public MustOverride Property ShowLineDirection As Boolean Implements IMapper.ILayer.ShowLineDirection
            Public MustOverride ReadOnly Property Typ As IMapper.ILayer.LayerTyp Implements IMapper.ILayer.Typ
            Public MustOverride Sub Remove() Implements IMapper.ILayer.Remove
            Public MustOverride Property Enabled As Boolean Implements IMapper.ILayer.Enabled
            Public MustOverride Property Visible As Boolean Implements IMapper.ILayer.Visible
            Public MustOverride Property Editable As Boolean Implements IMapper.ILayer.Editable
            Public MustOverride Property ShowCentroids As Boolean Implements IMapper.ILayer.ShowCentroids
            Public MustOverride Property ShowNodes As Boolean Implements IMapper.ILayer.ShowNodes
            Public MustOverride Property DisplayWithinRange As Boolean Implements IMapper.ILayer.DisplayWithinRange
            Public MustOverride Property DisplayZoomMax As Double Implements IMapper.ILayer.DisplayZoomMax
            Public MustOverride Property DisplayZoomMin As Double Implements IMapper.ILayer.DisplayZoomMin
            Public MustOverride Property Transparency As Integer Implements IMapper.ILayer.Transparency
            Public MustOverride ReadOnly Property Bounds As Rectangle Implements IMapper.ILayer.Bounds
            Public MustOverride Property Labeled As Boolean Implements IMapper.ILayer.Labeled
            Public MustOverride Property LabelExpression As String Implements IMapper.ILayer.LabelExpression
            Public MustOverride ReadOnly Property [ReadOnly] As Boolean Implements IMapper.ILayer.ReadOnly
            Public MustOverride ReadOnly Property GroupLayerId As Integer Implements IMapper.ILayer.GroupLayerId
            Public MustOverride Sub ZoomEntire() Implements IMapper.ILayer.ZoomEntire
            Public MustOverride ReadOnly Property Style As String Implements IMapper.ILayer.Style
        End Class

        ''' <summary>
        ''' Base class for list of layers
        ''' </summary>
        Protected MustInherit Class BaseLayersInfo
            Implements IMapper.ILayers
            Public MustOverride ReadOnly Property Count As Integer Implements IMapper.ILayers.Count
            Public MustOverride ReadOnly Property Mapper As IMapper Implements IMapper.ILayers.Mapper
            Public MustOverride Function Names() As List(Of String) Implements IMapper.ILayers.Names

            ''' <summary>
            ''' Only All and Selectable are handled; every other status gives Nothing.
            ''' </summary>
            Public Function Names(layerStatus As IMapper.ILayers.LayerStatus) As List(Of String) Implements IMapper.ILayers.Names
                Select Case layerStatus
                    Case IMapper.ILayers.LayerStatus.All
                        Return Me.Names()
                    Case IMapper.ILayers.LayerStatus.Selectable
                        Return Me.SelectableLayers()
                    Case Else
                        Return Nothing
                End Select
            End Function

            ''' <summary>
            ''' Always a list, in layer index order 0 to Count - 1, of the layers selectable at query time.
            ''' </summary>
            Private Function SelectableLayers() As List(Of String)
                Dim lstSelectableLayers As New List(Of String)
                For i As Integer = 0 To Me.Count - 1
                    If Me.Mapper.Layer(i).Selectable Then
                        lstSelectableLayers.Add(Me.Mapper.Layer(i).Name)
                    End If
                Next
                Return lstSelectableLayers
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Abstract class for list of tables
    ''' </summary>
    Protected MustInherit Class BaseTablesInfo
        Implements ITables
        Public MustOverride ReadOnly Property Count As Integer Implements ITables.Count
        Public MustOverride Function GetList() As List(Of String) Implements ITables.GetList
        Public MustOverride Function GetList(includeTemporary As Boolean) As List(Of String) Implements ITables.GetList
    End Class
End Class
