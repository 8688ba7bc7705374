Option Explicit On
Option Strict On
Imports CynoDor.Contracts.Gis.Geometry

Namespace Gis

#Region "GisOld"

    ''' <summary>
    ''' Access to the GIS application
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IGisApplication
        Inherits IGisCommon

#Region "Operands"


        ''' <summary>
        ''' Retrieves or sets if the window handler is disabled
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property DisableWindowHandler As Boolean

        ''' <summary>
        ''' Gets Objects that provides access to all opened windows
        ''' and to perform window manipulation operations.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        ReadOnly Property Windows As IWindows


        ''' <summary>
        ''' Retrieves the name of the GIS
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Name() As String

        ''' <summary>
        ''' Retrieves the version number of the GIS.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        ReadOnly Property Version() As String

        ''' <summary>
        ''' Retrieves the version number of the GIS.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>4 part full version with Build and Revision numbers</remarks>
        ReadOnly Property FullVersion As String
        ''' <summary>
        ''' Retrieves all applications on the system that are MapInfo Professional CPGs or DLLs.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        ReadOnly Property RunningApplications() As List(Of String)

        ''' <summary>
        ''' Retrieves the type of the GIS
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property GisType() As IGis.GisType

        ''' <summary>
        ''' Gets an object that provides access to the open tables.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        ReadOnly Property Tables() As ITables

#End Region

#Region "Methodes"

        ''' <summary>
        ''' Creates <see cref="IWindow"/> objects.
        ''' </summary>
        ''' <param name="winNum">Specifies a specific numbered window. 1-based.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Overloads Function Window(ByVal winNum As Integer) As IWindow
        ''' <summary>
        ''' Retrieves a map by name
        ''' </summary>
        ''' <param name="name">Name of the map</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Overloads Function Map(ByVal name As String) As IMapper

        ''' <summary>
        ''' Retrieves a map by id
        ''' </summary>
        ''' <param name="id">Id of a mapper</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Overloads Function Map(ByVal id As Integer) As IMapper

        ''' <summary>
        ''' Returned as a String, like IWindow.Id and the mapId of ShowSelection. IMapper.Id,
        ''' Map(id) and IWindows.FrontMapWindowId use Integer, so values must be converted when they
        ''' are passed between these members.
        ''' </summary>
        ReadOnly Property ProjektWindowId As String

        ''' <summary>
        ''' Retrieves the current <see cref="IMapper"/>. The current mapper is also the front window, if the front window is a map.
        ''' If the front window is not a map, then it will return the top most map.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CurrentMap() As IMapper
        ''' <summary>
        ''' List of objects to the browse.
        ''' </summary>
        ''' <param name="lstTables">List of tables</param>
        ''' <remarks></remarks>
        Sub BrowseTables(ByVal lstTables As List(Of String))
        ''' <summary>
        ''' Shows the selection in a map
        ''' </summary>
        ''' <param name="mapId"></param>
        ''' <param name="minZoom"></param>
        ''' <returns>True wenn die Map angezeigt, ansonsten false</returns>
        ''' <remarks></remarks>
        Overloads Function ShowSelection(ByVal mapId As String, ByVal minZoom As Double) As Boolean

        ''' <summary>
        ''' Shows the selection in a map
        ''' </summary>
        ''' <param name="mapId"></param>
        ''' <returns>True wenn die Map angezeigt, ansonsten false</returns>
        ''' <remarks></remarks>
        Overloads Function ShowSelection(ByVal mapId As String) As Boolean

        ''' <summary>
        ''' Verschieben einzelnen Kartenobjekte <c>minus</c>. unter particuliar .DSM-, .47, .1 DBF- und .WK 1-Datei.
        ''' </summary>
        ''' <remarks></remarks>
        Sub ShowMinus()

        ''' <summary>
        ''' Verschieben einzelnen Kartenobjekte <c>plus</c>. unter particuliar .DSM-, .47, .1 DBF- und .WK 1-Datei.
        ''' </summary>
        ''' <remarks></remarks>
        Sub ShowPlus()

        ''' <summary>
        ''' Initialisierung und Anzeigen der PopupMenu in Gis und initialisieren Sie Kommandoaktionen (Button)
        ''' </summary>
        ''' <param name="rootMenu">Wurzel Menü</param>
        ''' <param name="menuList">liste der pupMenu</param>
        ''' <returns>True wenn das Menu initialisiert ist, ansonsten wird der False zurückgegeben</returns>
        ''' <remarks></remarks>
        Function InitMenu(ByVal rootMenu As String, ByVal menuList As List(Of MenuItem)) As Boolean

        ''' <summary>
        ''' Retrieves or sets the current map alias
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property CurrentMapAlias() As String

        ''' <summary>
        ''' Gibt den Namen der obersten Karteüberschrift zurück.
        ''' </summary>
        ''' <returns>map alias</returns>
        ''' <remarks></remarks>
        Function FrontMapAlias() As String

        ''' <summary>
        ''' Legt die Zeiteinheit fest.
        ''' </summary>
        ''' <param name="unit">eine kurze Karte der gültige Einheit</param>
        ''' <remarks></remarks>
        Sub SetDistanceUnit(ByVal unit As String)

        ''' <summary>
        ''' Führt das angegebene Befehlsmenü aus.
        ''' </summary>
        ''' <param name="cmdId">ID of der MenuItem die ausgeführt wird.</param>
        ''' <remarks></remarks>
        Sub RunMenuCommand(ByVal cmdId As Integer)

        ''' <summary>
        ''' Führt den angegebenen MapInfo-Befehl aus.
        ''' </summary>
        ''' <param name="command">Der vorgefertigt MapInfo-Befehl auszuführen</param>
        ''' <param name="showErrMsg">Fehlermeldungs anzeigen oder nicht</param>
        ''' <returns>False weg der Fehler Tritt auf, ansonsten True</returns>
        ''' <remarks></remarks>
        Function Execute(ByVal command As String, Optional showErrMsg As Boolean = True) As Boolean

        ''' <summary>
        ''' Evaluate a mapmaker expression.
        ''' </summary>
        ''' <param name="command">Mapinfo command</param>
        ''' <param name="showErrMsg">Fehlermeldungs anzeigen oder nicht</param>
        ''' <returns>String representing the value of the expression.</returns>
        ''' <remarks></remarks>
        Function ExecuteScalar(ByVal command As String, Optional showErrMsg As Boolean = True) As String

#End Region

#Region "Mapper Entities"

        ''' <summary>
        ''' Enthält alle Informationen, um ein Graphen, Karte, Aufruffenster Status zu beschreiben.
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
        Interface IMapper


#Region "Properties"

            ''' <summary>
            ''' Retrieves a string containing the standard distance unit abbreviation for the current coordinate system.
            ''' </summary>
            ''' <value></value>
            ReadOnly Property DistanceUnitShortName As String
            ''' <summary>
            ''' Retrieves the name (filename) of the table in the frontmost Map window.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Name As String

            ''' <summary>
            ''' Retrieves or sets the map's title.
            ''' </summary>
            ''' <value></value>
            ''' <remarks>The title of the map.</remarks>
            Property Title As String

            ''' <summary>
            ''' Retrieves the window Id of the Mapper.
            ''' </summary>
            ''' <value></value>
            ''' <remarks>WindowId</remarks>
            ReadOnly Property Id As Integer

            ''' <summary>
            ''' Retrieves the mapper scale
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Scale As Double

            ''' <summary>
            ''' Retrieves a value that tells if the Layer has hotlinks.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property HasHotLinks As Boolean

            ''' <summary>
            ''' Retrieves the <see cref="ILayers"/> object representing all of the mapper's layers.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Layers As IMapper.ILayers

            ''' <summary>
            ''' Retrieves the <see cref="IGroupLayers"/> object representing all of the mapper's group layers.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ReadOnly Property GroupLayers As IMapper.IGroupLayers

            ''' <summary>
            ''' Retrieves a list of the selectable layers.
            ''' </summary>
            ''' <value>
            ''' Retrieves a list of the selectable layers.
            ''' </value>
            ''' <remarks></remarks>
            ReadOnly Property SelectableLayers As List(Of String)


            ''' <summary>
            ''' Retrieves or sets the zoom.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            Property Zoom() As Double

            ''' <summary>
            ''' Retrieves or sets the geographic center of the map.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            Property Center() As Point


            ''' <summary>
            ''' name of first cosmetic layer 
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ReadOnly Property CosmeticLayerName() As String


            ''' <summary>
            ''' Retrieves or sets the enhanced variable.
            ''' </summary>
            ''' <value>a Value that tells if the map is enhanced.</value>
            ''' <remarks></remarks>
            Property Enhanced() As Boolean

            ''' <summary>
            ''' Sets the map's redraw.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            WriteOnly Property Redraw() As Boolean

            ''' <summary>
            ''' Retrieves the index of the current editable layer.
            ''' </summary>
            ''' <value>The index in the map collection of the current editable layer. Returns 0 if no editable layer.</value>
            ''' <remarks></remarks>
            ReadOnly Property EditableLayerIndex() As Integer

            ''' <summary>
            ''' Retrieves the EPSG code of the coordinate system of <see cref="IMapper"/>
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property CoordSysEpsgCode() As Integer

            ''' <summary>
            ''' Retrieves the Current CoordSys of <see cref="IMapper"/>
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property CoordSys() As String

#End Region

#Region "Methodes"


            ''' <summary>
            ''' Greufen auf die Karteneben und Rewiews von<see cref="IMapper.Layers"/> unter dher position <paramref name="index"/>
            ''' </summary>
            ''' <param name="index">Eine index</param>
            ''' <returns><see cref="ILayer"/></returns>
            ''' <remarks></remarks>
            Overloads Function Layer(ByVal index As Integer) As ILayer

            ''' <summary>
            ''' Greufen auf die Karteneben und Rewiews von<see cref="IMapper.Layers"/> unter dher position <paramref name="pName"/>
            ''' </summary>
            ''' <param name="pName">layer name oder alias</param>
            ''' <returns><see cref="ILayer"/></returns>
            ''' <remarks></remarks>
            Overloads Function Layer(ByVal pName As String) As ILayer

            ''' <summary>
            ''' Greufen auf die Karteneben und Rewiews von <see cref="IMapper.GroupLayers"/> unter dher position <paramref name="index"/>
            ''' </summary>
            ''' <param name="index">group id</param>
            ''' <returns><see cref="IGroupLayer"/></returns>
            Overloads Function GroupLayer(ByVal index As Integer) As IGroupLayer

            ''' <summary>
            '''  <see cref="IMapper.GroupLayer(integer)"/> unter dem name <paramref name="name"/>
            ''' </summary>
            ''' <param name="name">Name von dem Group</param>
            ''' <returns></returns>
            Overloads Function GroupLayer(ByVal name As String) As IGroupLayer

            ''' <summary>
            ''' Alle unsichbare Kartebene und <see cref="IMapper.GroupLayers"/> aus dem Kartenfenster entfernen.
            ''' </summary>
            Sub RemoveHiddenLayers()

            ''' <summary>
            ''' Kartenebenen in dem Kartenfenster hinzufügen.
            ''' </summary>
            ''' <param name="layerNameList">List von dem LayerNamen</param>
            Sub AddLayers(ByVal layerNameList As List(Of String))

            ''' <summary>
            ''' Eine Kartenebene in dem Kartenfenster hinzufügen.
            ''' </summary>
            ''' <param name="layerName">Name der Ebene in dem Pfad</param>
            ''' <param name="newIndex">Neue Index in dem Layer Object</param>
            Sub AddLayer(ByVal layerName As String, ByVal newIndex As Integer)

            ''' <summary>
            ''' Eine Kartenebene in dem Kartenfenster hinzufügen und Andead MapBasic Syntax.
            ''' </summary>
            ''' <param name="layerName">Name der Ebene in dem Pfad</param>
            ''' <param name="newIndex">Neue Index in dem Layer Object</param>
            ''' <param name="mapBasicString">MapInfo MapBasic syntaxe</param>
            Sub AddLayer(ByVal layerName As String, ByVal newIndex As Integer, ByVal mapBasicString As String)

            ''' <summary>
            ''' Remove all Kartenebenen aus zeichnungenfens <paramref name="layerName"/>
            ''' </summary>
            ''' <param name="layerName">layer name oder layer alias</param>
            Overloads Sub RemoveLayers(ByVal layerName As String)

            ''' <summary>
            ''' Remove all Kartenebenen aus zeichnungenfens <paramref name="layerId"/>
            ''' </summary>
            ''' <param name="layerId">layer Id</param>
            Overloads Sub RemoveLayers(ByVal layerId As Integer)

            ''' <summary>
            ''' Remove List von Kartenebenen aus zeichnungenfens <paramref name="layerNameList"/>
            ''' </summary>
            ''' <param name="layerNameList">List von layer name oder layer alias</param>
            Overloads Sub RemoveLayers(ByVal layerNameList As List(Of String))
            ''' <summary>
            ''' Zoom um die ganze karte anzählen.
            ''' </summary>
            Sub ZoomAll()

            ''' <summary>
            ''' Shows the next view
            ''' </summary>
            Sub NextView()

            ''' <summary>
            ''' Shows the previous view
            ''' </summary>
            Sub BackView()

            ''' <summary>
            ''' Returns a Boolean; the navigation methods above it in this region return nothing.
            ''' </summary>
            Function HasVisibleObjects() As Boolean

#End Region

#Region "Layer"

            ''' <summary>
            ''' Liefert alle Karteneben von einem <see cref="IMapper.GroupLayers"/>
            ''' </summary>
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
            Interface IGroupLayer

#Region "Properties"

                ''' <summary>
                ''' Retrieves or sets the index of a layer center  
                ''' table is closed, this index is decremented on other objects in the collection. 
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property Index As Integer


                ''' <summary>
                ''' Retrieves the name of the <see cref="IGroupLayer"/>.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Name As String
                ''' <summary>
                ''' Retrieves the alias of the <see cref="IGroupLayer"/>.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property [Alias] As String

                ''' <summary>
                ''' Back-reference to the owning mapper. A group layer can therefore reach its map
                ''' without the caller keeping the IMapper.
                ''' </summary>
                ReadOnly Property Map As IMapper

                ''' <summary>
                ''' Retrieves or sets if the <see cref="IGroupLayer"/> should be enabled.
                ''' </summary>
                ''' <remarks></remarks>
                Property Enabled() As Boolean

                ''' <summary>
                ''' Retrieves or sets if the <see cref="IGroupLayer"/> is visible.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property Visible() As Boolean

                ''' <summary>
                ''' Retrieves or sets whether the <see cref="IGroupLayer"/> is set to display only at certain zoom ranges. 
                ''' </summary>
                ''' <remarks></remarks>
                Property DisplayWithinRange() As Boolean

                ''' <summary>
                ''' Retrieves or sets the minimum zoom for display
                ''' </summary>
                ''' <remarks></remarks>
                Property DisplayZoomMin() As Double
                ''' <summary>
                ''' Retrieves or sets the maximum zoom for display
                ''' </summary>
                ''' <remarks></remarks>
                Property DisplayZoomMax() As Double

                ''' <summary>
                ''' Retrieves or sets the layer's transparency (0-100) %
                ''' </summary>
                ''' <remarks></remarks>
                Property Transparency() As Integer


                ''' <summary>
                ''' Retrieves the <see cref="ILayer"/> object representing all of the <see cref="IGroupLayer"/>'s layers.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Layers() As List(Of IMapper.ILayer)

#End Region
            End Interface

            ''' <summary>
            ''' Liefert alle Gruppenebenen eines <see cref="IMapper"/>
            ''' </summary>
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
            Interface IGroupLayers

                ''' <summary>
                ''' Only Count and Names are exposed. Single group layers are fetched through
                ''' IMapper.GroupLayer by index or by name. Index is decremented on other entries
                ''' when a table is closed, so after closing tables, look up by name instead of
                ''' reusing a stored index.
                ''' </summary>
                ReadOnly Property Count As Integer

                Function Names() As List(Of String)

                ''' <summary>
                ''' Back-reference to the mapper these group layers belong to.
                ''' </summary>
                ReadOnly Property Mapper As IMapper

            End Interface


            ''' <summary>
            ''' Klasse für die Kartebene
            ''' </summary>
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
            Interface ILayer

#Region "Properties"
                ''' <summary>
                ''' Retrieves or sets the index of a layer <see cref="ILayer"/>  
                ''' table is closed, this index is decremented on other objects in the collection. 
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property Index As Integer
                ''' <summary>
                ''' Retrieves the name of the <see cref="ILayer"/>. <note> Normaly it is the Table name </note>
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Name As String
                ''' <summary>
                ''' Retrieves the alias of the <see cref="ILayer"/>.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property [Alias] As String

                ''' <summary>
                ''' Retrieves or sets if the <see cref="ILayer"/> is selectable.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property Selectable() As Boolean

                ''' <summary>
                ''' Retrieves or sets if the layer would display the line direction
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property ShowLineDirection() As Boolean


                ''' <summary>
                ''' Retrieves returns the display type of the layer.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Display() As DisplayTyp

                ''' <summary>
                ''' Retrieves the type of layer.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Typ As LayerTyp
                ''' <summary>
                ''' Retrieves if the <see cref="ILayer.Typ"/> IsImageLayer and the background color is (255,255,255)
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property BackgroundTransparent() As Boolean

                ''' <summary>
                ''' Retrieves the full path of the Filename of the Current <see cref="ILayer"/>.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Path As String

                ''' <summary>
                ''' Retrieves a <see>
                '''         <cref>HotLinkInfo</cref>
                '''     </see> object .
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property HotLink As HotLinkInfo

                ''' <summary>
                ''' Back-reference to the owning mapper, the same pattern as IGroupLayer.Map and
                ''' ILayers.Mapper.
                ''' </summary>
                ReadOnly Property Map As IMapper

                ''' <summary>
                ''' Settable, while ReadOnly on this layer can only be read.
                ''' IMapper.EditableLayerIndex returns 0 when no layer is editable.
                ''' </summary>
                Property Editable As Boolean

                ''' <summary>
                ''' Retrieves or sets if the <see cref="ILayer"/> should be enabled.
                ''' </summary>
                ''' <remarks></remarks>
                Property Enabled() As Boolean

                ''' <summary>
                ''' Retrieves or sets if the <see cref="ILayer"/> is visible.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property Visible() As Boolean


                ''' <summary>
                ''' Retrieves or sets if the display centroid of the Geometrie
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property ShowCentroids() As Boolean

                ''' <summary>
                ''' Retrieves or sets if the display Node a  line or Polygon
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property ShowNodes() As Boolean

                ''' <summary>
                ''' Retrieves or sets whether the <see cref="ILayer"/> is set to display only at certain zoom ranges. 
                ''' </summary>
                ''' <remarks></remarks>
                Property DisplayWithinRange() As Boolean

                ''' <summary>
                ''' Retrieves or sets the minimum zoom for display
                ''' </summary>
                ''' <remarks></remarks>
                Property DisplayZoomMin() As Double

                ''' <summary>
                ''' Retrieves or sets the maximum zoom for display
                ''' </summary>
                ''' <remarks></remarks>
                Property DisplayZoomMax() As Double


                ''' <summary>
                ''' Retrieves or sets the layer's transparency (0-100) %
                ''' </summary>
                ''' <remarks></remarks>
                Property Transparency() As Integer


                ''' <summary>
                ''' Retrieves the layer bounds.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Bounds() As Rectangle

                ''' <summary>
                ''' Retrieves or sets if the layer has labels or trying to label.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property Labeled() As Boolean

                ''' <summary>
                ''' Retrieves or sets the layer label expression.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                Property LabelExpression() As String

                ''' <summary>
                ''' Retrieves if the <see cref="ILayer"/> is Read-Only
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property [ReadOnly]() As Boolean

                ''' <summary>
                ''' Retrieves the group layer Id of the <see cref="ILayer"/>
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property GroupLayerId As Integer


                ''' <summary>
                ''' Retrieves the style of the layer
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Style As String

#End Region

#Region "Operations"

                ''' <summary>
                ''' closes the <see cref="ILayer"/>. 
                ''' <note> Generate an error on the Tables Clauses</note>
                ''' </summary>
                ''' <remarks></remarks>
                Sub Remove()


                ''' <summary>
                ''' Zoom are on the Layer Bounds.
                ''' </summary>
                ''' <remarks></remarks>
                Sub ZoomEntire()

#End Region

                ''' <summary>
                ''' Beschreibt die Art und Weise, wie Objekte in der dargestellt werden. <see cref="ILayer"/>
                ''' </summary>
                Enum DisplayTyp
                    ''' <summary>
                    ''' Die Objekte werden nicht dargestellt.
                    ''' </summary>
                    ''' <remarks></remarks>
                    Off = 0
                    ''' <summary>
                    ''' Darstellung eines Grafikobjekts mit grafischen Informationen.
                    ''' </summary>
                    ''' <remarks></remarks>
                    Graphic = 1
                    ''' <summary>
                    ''' Darstellung eines Grafikobjekts ohne grafischen Information.
                    ''' </summary>
                    ''' <remarks></remarks>
                    [Global] = 2
                    ''' <summary>
                    ''' Darstellung eines Wertobjekts.
                    ''' </summary>
                    ''' <remarks></remarks>
                    Value = 3
                    ' Names the GIS layer (031/032) uses
                    Aus = Off
                    Grafik = Graphic
                    Wert = Value
                End Enum
                ''' <summary>
                ''' Klasse für die Verknüpfung von Tabellen und Grafiken
                ''' </summary>
                ''' <remarks></remarks>
                Interface HotLinkInfo
                    ''' <summary>
                    ''' Only the expression is exposed, and ILayer.HotLink itself is read-only;
                    ''' IMapper.HasHotLinks reports whether any hotlinks exist.
                    ''' </summary>
                    ReadOnly Property Expression As String
                End Interface

                ''' <summary>
                ''' Beschreibt die Art einer Kartebene. <see cref="ILayer"/>
                ''' </summary>
                ''' <summary>
                ''' LayerInfo() attribute numbers (MapBasic), as the GIS layer (032) asks for them.
                ''' </summary>
                Enum LayerSubInfo
                    LayerName = 1
                End Enum

                Enum LayerTyp
                    ''' <summary>
                    ''' Normale Tabelle
                    ''' </summary>
                    ''' <remarks></remarks>
                    Normal
                    ''' <summary>
                    '''  Kosmetische Ebene
                    ''' </summary>
                    ''' <remarks></remarks>
                    Cosmetic

                    ''' <summary>
                    '''  Bild
                    ''' </summary>
                    ''' <remarks></remarks>
                    Image

                    ''' <summary>
                    ''' Thematische Tabelle 
                    ''' </summary>
                    ''' <remarks></remarks>
                    Thematic
                    ''' <summary>
                    ''' Raster
                    ''' </summary>
                    ''' <remarks></remarks>
                    Grid
                    ''' <summary>
                    ''' WMS-Tabelle
                    ''' </summary>
                    ''' <remarks></remarks>
                    WMS
                    ''' <summary>
                    ''' TileServer
                    ''' </summary>
                    ''' <remarks></remarks>
                    TILESERVER
                    ' Names the GIS layer (031/032) uses; its VektorLayer is MapBasic's layer type 3, a thematic layer
                    VektorLayer = Thematic
                    Kosmetik = Cosmetic
                    Bild = Image
                End Enum

            End Interface

#End Region

#Region "Layers"

            ''' <summary>
            ''' Liefert alle Karteneben außer ein <see cref="IMapper.GroupLayers"/>
            ''' </summary>
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
            Interface ILayers


#Region "Properties"


                ''' <summary>
                ''' Retrieves the number of layers in the given map.
                ''' </summary>
                ''' <value></value>
                ''' <remarks></remarks>
                ReadOnly Property Count() As Integer

                ''' <summary>
                ''' Back-reference to the mapper whose layers these are. Layers are fetched singly
                ''' through IMapper.Layer by index, name or alias.
                ''' </summary>
                ReadOnly Property Mapper As IMapper

#End Region

#Region "Merhoden"


                ''' <summary>
                ''' Layers Status
                ''' </summary>
                Enum LayerStatus
                    ''' <summary>
                    ''' alle Kartebenen
                    ''' </summary>
                    All
                    ''' <summary>
                    ''' selectable Kartebenen
                    ''' </summary>
                    Selectable
                    ' Names the record card (025, the newer Developer generation) uses
                    Editable = 2
                End Enum

                ''' <summary>
                ''' Retrieves the name of all Layers <see cref="ILayer"/>.
                ''' </summary>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Function Names() As List(Of String)

                ''' <summary>
                ''' Retrieves the name of Layers.<see cref="LayerStatus"/> <note> returns either all <see cref="ILayer"/>'s names, or only the names of Selectable <see cref="ILayer"/>s.</note>.
                ''' </summary>
                ''' <param name="layerStatus"></param>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Function Names(ByVal layerStatus As LayerStatus) As List(Of String)
#End Region

            End Interface

#End Region
        End Interface

#End Region

#Region "Tables Entities"
        ''' <summary>
        ''' Reached through IGisApplication.Tables. It exposes only a count and name lists, not
        ''' table objects.
        ''' </summary>
        Interface ITables

            ReadOnly Property Count As Integer

            Function GetList() As List(Of String)

            ''' <summary>
            ''' The includeTemporary argument states explicitly whether temporary tables are listed;
            ''' the parameterless overload does not say which it does.
            ''' </summary>
            Function GetList(ByVal includeTemporary As Boolean) As List(Of String)

        End Interface

#End Region

#Region "Window Entities"


        ''' <summary>
        ''' Beschreibt ein Fenster des GIS
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
        Interface IWindow


#Region "Properties"

            ''' <summary>
            ''' Retrieves the width of the currently open window.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Width() As Integer

            ''' <summary>
            ''' Retrieves the height of the currently open window.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Height() As Integer

            ''' <summary>
            ''' Retrieves the window Id of the currently open window.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Id() As String

            ''' <summary>
            ''' Retrieves or sets the window Title of the 
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            Property Name() As String

            ''' <summary>
            ''' Retrieves the window Id of the currently open window.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Num() As Integer


            ''' <summary>
            ''' Retrieves the name of the SQL window's last query.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Table() As String

            ''' <summary>
            ''' Retrieves the type of window.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Typ() As WindowTyp
            ''' <summary>
            ''' Retrieves or sets the to shows/hide the Windows close button.
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            Property ShowCloseButton As Boolean

#End Region

#Region "Methods"

            ''' <summary>
            ''' saves a copy of a window to disk in the specified format.
            ''' </summary>
            ''' <param name="fileName">Specifies the filename with which to save the window. When no path is specified, the file is saved into the current working directory.</param>
            ''' <param name="width"> Specifies the width of the window.</param>
            ''' <param name="height">Specifies the height of the window</param>
            ''' <param name="typ">Specifies the file type of the window. The default type is Bmp.</param>
            ''' <remarks></remarks>
            Sub SaveAs(ByVal fileName As String, ByVal width As Integer, ByVal height As Integer, ByVal typ As PicType)

            ''' <summary>
            ''' closes the window.
            ''' </summary>
            ''' <remarks></remarks>
            Sub Close()
            ''' <summary>
            ''' sets the specified map window as the front window.
            ''' </summary>
            ''' <remarks></remarks>
            Sub SetAsFrontWindow()


            ''' <summary>
            ''' Creates a copy of a window and allows the user to specify such things as the width of the window to be saved and the final target file type
            ''' </summary>
            ''' <param name="fileName"></param>
            ''' <remarks></remarks>
            Sub SaveCloneWindow(ByVal fileName As String)

#End Region

#Region "Enumerations"
            ''' <summary>
            ''' Enum Klasse defining all possible Window types.
            ''' </summary>
            ''' <remarks></remarks>
            Enum WindowTyp
                ''' <summary>
                ''' Kartenfenster 
                ''' </summary>
                Map

                ''' <summary>
                ''' Legende
                ''' </summary>
                Legend
                ''' <summary>
                ''' Datenfenster
                ''' </summary>
                Browser = 2

                ''' <summary>
                ''' Layout fenster 
                ''' </summary>
                Layout = 4

                ''' <summary>
                ''' veraltet, statische grafiks
                ''' </summary>
                Graph

                ''' <summary>
                ''' Schaltflächen Fenster
                ''' </summary>
                ButtonPad

                ''' <summary>
                ''' Toolbar 
                ''' </summary>
                ToolBar

                ''' <summary>
                ''' 3D Karte
                ''' </summary>
                ThreeDMap

                ''' <summary>
                ''' Hilfe fenster(Version 4.1)
                ''' </summary>
                Help

                ''' <summary>
                ''' Scripts 
                ''' </summary>
                MapBasic

                ''' <summary>
                ''' Nachrichtenfenster
                ''' </summary>
                Message

                ''' <summary>
                ''' Lineal
                ''' </summary>
                Ruler

                ''' <summary>
                '''  Info
                ''' </summary>
                Info

                ''' <summary>
                '''  Statistik
                ''' </summary>
                Statistics

                ''' <summary>
                ''' internes Fenster gerade zu laden und dem currentcursor-Fenster (Version 6.0)
                ''' </summary>
                MapInfo

                ''' <summary>
                ''' Kartelegende
                ''' </summary>
                CartLegend = 27
                ''' <summary>
                ''' Berichte
                ''' </summary>
                Adornment = 32
                ''' <summary>
                ''' Bearbeitung der Legende
                ''' </summary>
                LegendDesigner = 35
                ''' <summary>
                ''' Bearbeitung von Layouts
                ''' </summary>
                LayoutDesigner = 36
                ''' <summary>
                ''' Unknown
                ''' </summary>
                Unknown = 99

                ' Names the GIS layer (031/032) uses
                Kartenfenster = Map
                Legendefenster = Legend
                Browserfenster = Browser
                Kartenlayoutfenster = Layout
                Diagrammfenster = Graph
                Statistikfenster = Statistics
                Grafikfenster = 100
                Ausdruckfenster = 101
                BitmapKartenfenster = 102
                Vektorkartenfenster = 103
                Datenbank_Layer = 104
                GML_Layer = 105
                WMS_Layer = 106
                WFS_Layer = 107
                UrlBasicMap = 108
                ' Names 042 (CynoDor.Project2) uses: the map (document) window
                MapWindow = Map
                Document = Map
            End Enum


            ''' <summary>
            ''' Enum Klasse defining all possible Picture types.
            ''' </summary>
            ''' <remarks></remarks>
            Enum PicType As Byte
                ''' <summary>
                ''' Standard (Windows Bitmap)
                ''' </summary>
                ''' <remarks></remarks>
                Bmp

                ''' <summary>
                ''' Windows Metafile
                ''' </summary>
                ''' <remarks></remarks>
                Wmf

                ''' <summary>
                ''' JPEG - Bildtype
                ''' </summary>
                ''' <remarks></remarks>
                Jpeg
                ''' <summary>
                ''' PNG Bildtype
                ''' </summary>
                ''' <remarks></remarks>
                Png
                ''' <summary>
                ''' TIFF - Bildtype
                ''' </summary>
                ''' <remarks></remarks>
                Tiff
                ''' <summary>
                ''' Photoshop - Bildtype
                ''' </summary>
                ''' <remarks></remarks>
                Psd
                ''' <summary>
                ''' 32 - BIT TIFF-Bildtype
                ''' </summary>
                ''' <remarks></remarks>
                TiffCmyk
                ''' <summary>
                ''' Enhanced Metafile Bildtype
                ''' </summary>
                ''' <remarks></remarks>
                Emf
            End Enum

#End Region

        End Interface

        ''' <summary>
        ''' Single windows are fetched through IGisApplication.Window(winNum), which is 1-based.
        ''' With Count = 3, the valid numbers are 1 to 3.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
        Interface IWindows


#Region "Properties"

            ''' <summary>
            ''' Retrieves the number of windows
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property Count() As Integer

#End Region

#Region "Merhoden"


            ''' <summary>
            ''' sets the center and zoom of the specified or front
            ''' </summary>
            ''' <param name="x">All sites</param>
            ''' <param name="y">All sites</param>
            ''' <param name="zoom">All sites 40000</param>
            ''' <param name="unit">All sites "mi" (miles, the default unit), "km" (kilometers), "in" (inches), "ft" (feet), "yd" (yards) or "mm" (millimeters).</param>
            ''' <remarks></remarks>
            Sub SetMapCenter(ByVal x As String, ByVal y As String, ByVal zoom As Integer, ByVal unit As String)

            ''' <summary>
            ''' Retrieves the ID of the frontmost map window
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            ReadOnly Property FrontMapWindowId As Integer

            ''' <summary>
            '''   Retrieves the name of the frontmost map window
            ''' </summary>
            '''  <value></value>
            '''  <remarks></remarks>
            ReadOnly Property FrontMapWindowName As String


#End Region

        End Interface

#End Region

#Region "PopupMenu"

        ''' <summary>
        ''' Datenstructure to display a Menu in PopupMapper.
        ''' </summary>
        ''' <remarks></remarks>
        Structure MenuItem
            ''' <summary>
            '''  ID of the menu item.
            ''' </summary>
            ''' <remarks></remarks>
            Public Id As Integer
            ''' <summary>
            ''' Name of the menu item.
            ''' </summary>
            ''' <remarks></remarks>
            Public Name As String
            ''' <summary>
            ''' HotKey of the menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public HotKey As String
            ''' <summary>
            ''' the ToolTip of the Menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public ToolTip As String
            ''' <summary>
            '''  IconId of the Menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public IconId As Integer
            ''' <summary>
            ''' MapbasicProgramm add the current Icon of the menu item with <see cref="IconId"/>
            ''' </summary>
            ''' <remarks></remarks>
            Public IconDll As String
            ''' <summary>
            ''' Type of the Menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public Typ As MenuItemTyp
            ''' <summary>
            ''' a List of the Menu item in possible subMenes
            ''' </summary>
            ''' <remarks></remarks>
            Public SubItems As List(Of MenuItem)

        End Structure


        ''' <summary>
        ''' Enum Class defining all possible Menu item types.
        ''' </summary>
        ''' <remarks></remarks>
        Enum MenuItemTyp

            ''' <summary>
            ''' Suchmenu
            ''' </summary>
            ''' <remarks></remarks>
            Search

            ''' <summary>
            ''' Karteimenu
            ''' </summary>
            ''' <remarks></remarks>
            FileCard
            ''' <summary>
            '''  Trennzeichen
            ''' </summary>
            Seperator

            ''' <summary>
            ''' Shell-Aufruf
            ''' </summary>
            Makro

            ''' <summary>
            ''' Einfacher Name
            ''' </summary>
            StaticLabel

            ''' <summary>
            ''' eine Auswahl in der Karte
            ''' </summary>
            StaticLabelSelection

            ''' <summary>
            ''' Fenster Name in der Karte
            ''' </summary>
            StaticLabelWindow

            ''' <summary>
            '''  Einstellungen
            ''' </summary>
            StaticLabelSettings

            ''' <summary>
            ''' flach, verbergen Menu-Objekt für das Umfassen anderer Menu-Objekte
            ''' </summary>
            RootMenu = 98

            ''' <summary>
            ''' Nicht definiert
            ''' </summary>
            Undefined = 99
            ' Names the GIS layer (031/032) uses
            Linie = Seperator
            Modul = 100
            Dialog = 101
        End Enum

#End Region

#Region "ToolStripMenu"

        ''' <summary>
        ''' Datenstructure to display a Menu in ToolStripMenu.
        ''' </summary>
        ''' <remarks></remarks>
        Structure ToolStripMenu
            ''' <summary>
            '''  Menu Name.
            ''' </summary>
            ''' <remarks></remarks>
            Public Name As String
            ''' <summary>
            ''' Menu Items List.
            ''' </summary>
            ''' <remarks></remarks>
            Public Items As List(Of ToolStripMenuItem)

        End Structure

        ''' <summary>
        ''' Datenstructure to display a Menu item in ToolStripMenu.
        ''' </summary>
        ''' <remarks></remarks>
        Structure ToolStripMenuItem

            ''' <summary>
            '''  ID of the menu item.
            ''' </summary>
            ''' <remarks></remarks>
            Public Id As Integer
            ''' <summary>
            ''' Name of the menu item.
            ''' </summary>
            ''' <remarks></remarks>
            Public Name As String
            ''' <summary>
            '''  the ToolTip of the Menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public ToolTip As String
            ''' <summary>
            ''' IconId of the Menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public IconId As Integer
            ''' <summary>
            ''' MapbasicProgramm add the current Icon of the menu item with <see cref="IconId"/>
            ''' </summary>
            ''' <remarks></remarks>
            Public IconDll As String
            ''' <summary>
            ''' Type of the Menu item
            ''' </summary>
            ''' <remarks></remarks>
            Public Typ As MenuItemTyp


        End Structure

#End Region

    End Interface

#End Region

End Namespace
