' Wraps one MapInfo map window and its layers and group layers behind the IMapper contracts.
' Values are read by evaluating MapBasic expressions such as MapperInfo(id, n), LayerInfo(id,
' layer, n) and GroupLayerInfo(id, group, n) through the owning Application, and state is changed
' with Set Map, Add Map and Remove Map commands. A MapperInfo built from a name keeps _id 0, so
' its Id throws, and the add and remove methods then use the command forms without a window
' clause. Layer and group wrappers hold their mapper and turn the zero-based indexes of the
' contract into MapBasic's one-based numbers through MiIndex. Only layer names, layer bounds, the
' Enhanced flag and the collection wrappers are cached; every other value is queried again on each
' access.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.IGisApplication
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Extensions

Namespace MapInfo
Partial Public Class Application
    Inherits BaseApplicationGis

    Partial Friend Class MapperInfo
        Inherits BaseMapperInfo

        ''' <summary>
        ''' _id stays 0, so Id throws for this instance and only members that check _id directly
        ''' work without a window ID.
        ''' </summary>
        Public Sub New(ByVal gisApp As Application, ByVal name As String)
            MiApplicationGis = gisApp
            _name = name
        End Sub

        Public Sub New(ByVal gisApp As Application, ByVal id As Integer)
            MiApplicationGis = gisApp
            _id = id
        End Sub

        Private Property MiApplicationGis As Application

        Public Overrides ReadOnly Property DistanceUnitShortName As String
            Get
                ' MapperInfo attribute 12 is used by LayerInfo.SetDisplayRange as the Units clause
                ' of a layer zoom range.
                Return MiApplicationGis.MiEval($"MapperInfo({Id}, {12})")
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                ' For a name-built mapper the given name is returned unchanged; otherwise the
                ' window title is read once and kept.
                If _name.IsNull Then
                    _name = MiApplicationGis.MiEval($"WindowInfo({Id}, {1})")
                End If
                Return _name
            End Get
        End Property

        Public Overrides Property Title As String
            Get
                ' Returns only the value last set through this instance; the title is never read
                ' from MapInfo.
                Return _title
            End Get
            Set
                If _title <> Value Then
                    _title = Value
                    ' An empty title sends the keyword default instead of a quoted string.
                    MiApplicationGis.MiDo($"Set Window {Id} Title {If(Value.IsNotEmpty, MiApplicationGis.HandleQuotes(Value), "default")}")
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property Id As Integer
            Get
                ' 0 marks a mapper built by name, which has no window ID.
                If _id = 0 Then
                    Throw New NotImplementedException("ID")
                Else
                    Return _id
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property HasHotLinks As Boolean
            Get
                ' Each Layer(i) builds a fresh LayerInfo and evaluates its hotlink expression. The
                ' first non-empty expression ends the scan with True.
                For i As Integer = 0 To Layers.Count - 1
                    If Layer(i).HotLink.Expression <> "" Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Layers As IMapper.ILayers
            Get
                ' Created once per mapper; its Count and Names still query MapInfo on each call.
                If _layers.IsNull Then
                    _layers = New LayersInfo(MiApplicationGis, Me)
                End If

                Return _layers
            End Get
        End Property

        Public Overrides ReadOnly Property GroupLayers As IMapper.IGroupLayers
            Get
                If _groupLayers.IsNull Then
                    _groupLayers = New GroupLayersInfo(MiApplicationGis, Me)
                End If

                Return _groupLayers
            End Get
        End Property

        Public Overrides ReadOnly Property CosmeticLayerName As String
            Get
                ' Index -1 gives MiIndex 0, the MapBasic layer number of the cosmetic layer.
                Return New LayerInfo(MiApplicationGis, Me, -1).Name
            End Get
        End Property

        Public Overrides Property Zoom As Double
            Get
                ' Like the other numeric MapperInfo values here, the text is parsed with
                ' CultureInfoEn; Double.Parse throws when the evaluation returns no number.
                Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {1})"), Globals.CultureInfoEn)
            End Get
            Set
                Throw New NotImplementedException("Set_Zoom")
            End Set
        End Property

        Public Overrides Property Enhanced As Boolean
            Get
                ' Read from WindowInfo attribute 45 once and then cached. The setter compares
                ' through this getter, so even the first set reads the value.
                If Not _enhancedSet Then
                    _enhanced = MiApplicationGis.MI().Eval($"WindowInfo({Id}, {45})").ToBool
                    _enhancedSet = True
                End If
                Return _enhanced
            End Get
            Set
                ' No command is sent when the value is unchanged.
                If Enhanced <> Value Then
                    _enhanced = Value
                    MiApplicationGis.MI().Do($"Set Window {Id} Enhanced {If(Value, "On", "Off")}")
                End If
            End Set
        End Property

        Public Overrides WriteOnly Property Redraw As Boolean
            Set
                ' Write-only: the command goes out at once and nothing is remembered.
                MiApplicationGis.MI().Do($"Set Map Window {Id} Redraw {If(Value, "On", "Off")}")
            End Set
        End Property

        Public Overrides ReadOnly Property EditableLayerIndex As Integer
            Get
                ' Text that cannot be converted yields 0 here, -1 for CoordSysEpsgCode and 0 for
                ' Scale.
                Return MiApplicationGis.MiEval($"MapperInfo({Id}, {10})").ConvertTo(Of Integer)(0)
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSysEpsgCode As Integer
            Get
                ' The conversion to an EPSG code is evaluated inside MapInfo on the CoordSys
                ' clause of MapperInfo attribute 17.
                Return MiApplicationGis.MiEval($"CoordSysStringToEPSG(MapperInfo({Id}, {17}))").ConvertTo(Of Integer)(-1)
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSys As String
            Get
                Return MiApplicationGis.MiEval($"MapperInfo({Id}, {17})") 'e.g.: Coordsys longlat, WGS 84
            End Get
        End Property

        Public Overrides ReadOnly Property Scale As Double
            Get
                Return MiApplicationGis.MiEval($"MapperInfo({Id}, {2})").ConvertTo(Of Double)(0, Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MinX As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {5})"), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MinY As Double
            Get
                MinY = Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {6})"), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MaxX As Double
            Get
                MaxX = Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {7})"), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MaxY As Double
            Get
                MaxY = Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {8})"), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property Bounds As Geometry.Rectangle
            Get
                ' Not cached: every read evaluates four MapperInfo attributes, and
                ' HasVisibleObjects reads it many times per layer.
                Return New Geometry.Rectangle() With {
                    .X1 = MinX,
                    .Y1 = MinY,
                    .X2 = MaxX,
                    .Y2 = MaxY
                }
            End Get
        End Property

        Public ReadOnly Property CenterX As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {3})"), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property CenterY As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {4})"), Globals.CultureInfoEn)
            End Get
        End Property

        Public Overrides Property Center As Geometry.Point
            Get
                Return New Geometry.Point With {
                    .X = CenterX,
                    .Y = CenterY
                }
            End Get
            Set
                Throw New NotImplementedException("Center")
            End Set
        End Property

        Public Overrides Function Layer(ByVal pName As String) As IMapper.ILayer
            ' The single _layer cache is shared with Layer(index), so a lookup by name can return
            ' an instance made by index when its Name matches.
            If _layer.IsNull OrElse _layer.Name <> pName Then
                _layer = New LayerInfo(MiApplicationGis, Me, pName)
            End If
            Return _layer
        End Function

        Public Overrides Function Layer(ByVal index As Integer) As IMapper.ILayer
            ' Always builds a new wrapper and replaces the cache, since a match by index would
            ' first need the layer order queried.
            _layer = New LayerInfo(MiApplicationGis, Me, index)
            Return _layer
        End Function

        Public Overrides Function GroupLayer(ByVal pName As String) As IMapper.IGroupLayer
            If _groupLayer.IsNull OrElse _groupLayer.Name <> pName Then
                _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, pName)
            End If
            Return _groupLayer
        End Function

        Public Overrides Function GroupLayer(ByVal index As Integer) As IMapper.IGroupLayer
            ' Comparing _groupLayer.Index rescans the group layer names on every call.
            If _groupLayer.IsNull OrElse _groupLayer.Index <> index Then
                _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, index)
            End If
            Return _groupLayer
        End Function

        ''' <summary>
        ''' Only theme layers that are switched off are removed, all in one command. The names are
        ''' quoted and comma-joined.
        ''' </summary>
        Public Overrides Sub RemoveHiddenLayers()
            Dim sLayers As String = ""
            For i As Integer = 0 To Layers.Count - 1
                ' Each Layer(i) call creates a new LayerInfo, so the type, display mode and name
                ' are queried separately for every layer.
                If Layer(i).Typ = IMapper.ILayer.LayerTyp.ThemeLayer Then
                    If Layer(i).Display = IMapper.ILayer.DisplayTyp.DisplayOff Then
                        If sLayers = "" Then
                            sLayers = MiApplicationGis.HandleQuotes(Layer(i).Name)
                        Else
                            sLayers = sLayers & "," & MiApplicationGis.HandleQuotes(Layer(i).Name)
                        End If
                    End If
                End If
            Next
            If sLayers <> "" Then
                MiApplicationGis.MI().Do($"Remove Map Window {Id} Layer {sLayers}")
            End If
        End Sub

        Public Overrides Sub AddLayers(ByVal layerNameList As List(Of String))
            Dim sBuilder As String
            ' _id is checked directly because Id throws for a name-built mapper; those commands
            ' then go without a window clause.
            If _id = 0 Then
                sBuilder = "Add Map Layer "
            Else
                sBuilder = "Add Map Window " & Id & " Layer "
            End If
            For Each str As String In layerNameList
                ' Names are wrapped in plain double quotes, not HandleQuotes. For example, window
                ' 7 with A and B gives Add Map Window 7 Layer "A","B".
                sBuilder = sBuilder & """" & str & ""","
            Next
            ' An empty list leaves no trailing comma, so no command is executed.
            If sBuilder.EndsWith(",") Then
                sBuilder = sBuilder.TrimEnd(",".ToCharArray)
                MiApplicationGis.Execute(sBuilder, True)
            End If
        End Sub

        Public Overrides Sub AddLayer(ByVal layerName As String, ByVal newIndex As Integer)
            'Add <Lyr1>, <Lyr2>, ... Map From <Table Name> Alias <Layer Name> {Cosmetic | Before <Layer Name> | After <Layer Name> | First | Last }
            Dim sBuilder As String
            If _id = 0 Then
                sBuilder = "Add Map Layer "
            Else
                sBuilder = "Add Map Window " & Id & " Layer "
            End If
            sBuilder = sBuilder & """" & layerName & """"
            MiApplicationGis.Execute(sBuilder, True)
            ' The added layer sits at index 0, so a wrapper for index 0 moved through the Index
            ' setter puts it at newIndex. A newIndex of 0 sends no reorder because Index already
            ' equals the value.
            Dim lyr As New LayerInfo(MiApplicationGis, Me, 0)
            lyr.Index = newIndex
        End Sub

        Public Overrides Sub AddLayer(ByVal layerName As String, ByVal newIndex As Integer, ByVal mapBasicString As String)
            'Add <Lyr1>, <Lyr2>, ... Map From <Table Name> Alias <Layer Name> {Cosmetic | Before <Layer Name> | After <Layer Name> | First | Last }
            Dim sBuilder As String
            Dim mBuilder As String
            If _id = 0 Then
                sBuilder = "Add Map Layer "
                mBuilder = "Set Map Layer "
            Else
                sBuilder = "Add Map Window " & Id & " Layer "
                mBuilder = "Set Map Window " & Id & " Layer "
            End If
            sBuilder = sBuilder & """" & layerName & """ "
            If Not String.IsNullOrEmpty(mapBasicString) Then
                ' Both statements go in one Execute call. For example, layer L with the string
                ' Display Off in window 7 gives Add Map Window 7 Layer "L" Set Map Window 7 Layer
                ' "L" Display Off.
                sBuilder = sBuilder & mBuilder & """" & layerName & """ " & mapBasicString
            End If
            MiApplicationGis.Execute(sBuilder, True)
            Dim lyr As New LayerInfo(MiApplicationGis, Me, 0) 'neue Layer ist immer Aktive Layer 0
            lyr.Index = newIndex
        End Sub

        Public Overrides Sub RemoveLayers(ByVal layerName As String)
            Dim sBuilder As String
            If _id = 0 Then
                sBuilder = "Remove Map Layer "
            Else
                sBuilder = $"Remove Map Window {Id} Layer "
            End If
            sBuilder = sBuilder & MiApplicationGis.HandleQuotes(layerName)
            MiApplicationGis.Execute(sBuilder, True)
        End Sub

        Public Overrides Sub RemoveLayers(ByVal layerId As Integer)
            Dim sBuilder As String
            If _id = 0 Then
                sBuilder = "Remove Map Layer "
            Else
                sBuilder = $"Remove Map Window {Id} Layer "
            End If
            ' Converts the zero-based index to MapBasic's one-based layer number: layerId 2
            ' removes layer 3.
            sBuilder = sBuilder & CStr(layerId + 1)
            MiApplicationGis.Execute(sBuilder, True)
        End Sub

        Public Overrides Sub RemoveLayers(ByVal layerNameList As List(Of String))
            ' A Nothing or empty list sends no command.
            If Not layerNameList.IsNull AndAlso layerNameList.Count <> 0 Then
                Dim sBuilder As String
                If _id = 0 Then
                    sBuilder = "Remove Map Layer "
                Else
                    sBuilder = $"Remove Map Window {Id} Layer "
                End If

                For Each ly As String In layerNameList
                    sBuilder = sBuilder & MiApplicationGis.HandleQuotes(ly) & ","
                Next
                If sBuilder.EndsWith(",") Then
                    sBuilder = sBuilder.TrimEnd(",".ToCharArray)
                    MiApplicationGis.Execute(sBuilder, True)
                End If
            End If
        End Sub

        Public Overrides Sub ZoomAll()
            MiApplicationGis.Execute($"Set Map Window {Id} Zoom Entire", True)
        End Sub

        Public Overrides Sub NextView()
        End Sub

        Public Overrides Sub BackView()
        End Sub

        ''' <summary>
        ''' Returns True when any corner of a layer's bounds lies strictly inside the map's current
        ''' bounds. Corners exactly on the edge do not count, and a layer whose bounds cannot be
        ''' read is skipped.
        ''' </summary>
        Public Overrides Function HasVisibleObjects() As Boolean
            For i As Integer = 0 To Layers.Count - 1
                Dim ly As IMapper.ILayer = Layer(i)
                Try
                    If ly.Bounds.X1 > Bounds.X1 AndAlso ly.Bounds.X1 < Bounds.X2 AndAlso ly.Bounds.Y1 > Bounds.Y1 AndAlso ly.Bounds.Y1 < Bounds.Y2 Then Return True
                    If ly.Bounds.X2 > Bounds.X1 AndAlso ly.Bounds.X2 < Bounds.X2 AndAlso ly.Bounds.Y1 > Bounds.Y1 AndAlso ly.Bounds.Y1 < Bounds.Y2 Then Return True
                    If ly.Bounds.X2 > Bounds.X1 AndAlso ly.Bounds.X2 < Bounds.X2 AndAlso ly.Bounds.Y2 > Bounds.Y1 AndAlso ly.Bounds.Y2 < Bounds.Y2 Then Return True
                    If ly.Bounds.X1 > Bounds.X1 AndAlso ly.Bounds.X1 < Bounds.X2 AndAlso ly.Bounds.Y2 > Bounds.Y1 AndAlso ly.Bounds.Y2 < Bounds.Y2 Then Return True
                Catch
                End Try
            Next
            Return False
        End Function

        Public Function GetLayers() As List(Of IMapper.ILayer)
            ' Each entry is a fresh LayerInfo, and the mapper's _layer cache ends up holding the
            ' last one.
            Dim layerList As New List(Of IMapper.ILayer)
            For i As Integer = 0 To Layers.Count - 1
                layerList.Add(Layer(i))
            Next
            Return layerList
        End Function

        Private Class LayersInfo
            Inherits BaseMapperInfo.BaseLayersInfo

            Private _miAppGis As Application

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper)
                _miAppGis = gisApp
                _mapperInfo = mapperInfo
            End Sub

            Public Overrides ReadOnly Property Count As Integer
                Get
                    ' MapperInfo attribute 9 is the layer count; Integer.Parse throws when the
                    ' evaluation returns no number.
                    Return Integer.Parse(_miAppGis.MI().Eval($"MapperInfo({_mapperInfo.Id},{9})"))
                End Get
            End Property

            Public Overrides ReadOnly Property Mapper As IMapper
                Get
                    Return _mapperInfo
                End Get
            End Property

            ''' <summary>
            ''' Layer names are fetched in batches: each batch is one concatenated expression,
            ''' evaluated once and split on ";". The first batch holds layers 1 to 3, later batches
            ''' four each (4 to 7, 8 to 11, …), and the rest is evaluated after the loop. A layer
            ''' name containing ";" would split into two entries. A count of 0 returns an empty
            ''' list.
            ''' </summary>
            Public Overrides Function Names() As List(Of String)
                _names = New List(Of String)

                ' For map 7 and layer 2 the formatted piece is LayerInfo(7,2,1) & ";" & , with a
                ' trailing concatenation the batch code cuts off.
                Dim lyrName As String = "LayerInfo(" & _mapperInfo.Id & ",{0}," & 1 & ") & "";"" & "
                Dim lyrNames As String = ""
                Dim group As Integer = 0
                For i As Integer = 1 To Count
                    group = group + 1
                    If group = 4 Then
                        'eval nur je 4 lyr, weil sonst Piwik eval Error beim Browser aktivierung
                        '(nur ein Eval = immer funktioniert!?)
                        group = 0
                        ' Drops the 9 characters of the final ` & ";" & ` so the expression ends
                        ' on a LayerInfo call.
                        lyrNames = lyrNames.Substring(0, lyrNames.Length - 9)
                        For Each name As String In _miAppGis.MiEval(lyrNames).Split(";"c)
                            _names.Add(name)
                        Next
                        lyrNames = ""
                    End If
                    lyrNames = lyrNames & String.Format(lyrName, i)
                Next
                If lyrNames <> "" Then
                    lyrNames = lyrNames.Substring(0, lyrNames.Length - 9)
                    For Each name As String In _miAppGis.MiEval(lyrNames).Split(";"c)
                        _names.Add(name)
                    Next
                End If
                Return _names
            End Function
        End Class

        Private Class GroupLayerInfo
            Implements IMapper.IGroupLayer

            Private _miAppGis As Application
            Private _index As Integer
            Private _name As String
            Private _layers As List(Of IMapper.ILayer)

            ''' <summary>
            ''' Without an index or name, _index keeps its default, so Name resolves the group at
            ''' MiIndex _index + 1.
            ''' </summary>
            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper)

                _miAppGis = gisApp
                _Map = mapperInfo
            End Sub

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper, ByVal layerIndex As Integer)
                _miAppGis = gisApp

                _Map = mapperInfo
                _index = layerIndex
                _name = Nothing
            End Sub

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper, ByVal layerName As String)
                _miAppGis = gisApp

                _Map = mapperInfo
                _name = layerName
                ' Name is already set here, so Index finds the group's position by name. If no
                ' group matches, _index stays 0.
                _index = Index
            End Sub


            Public ReadOnly Property [Alias] As String Implements IMapper.IGroupLayer.[Alias]
                Get
                    Return Name
                End Get
            End Property

            Public Property DisplayWithinRange As Boolean Implements IMapper.IGroupLayer.DisplayWithinRange
                Get
                    Throw New NotImplementedException("DisplayWithinRange")
                End Get
                Set(value As Boolean)
                    Throw New NotImplementedException("Set DisplayWithinRange")
                End Set
            End Property

            Public Property DisplayZoomMax As Double Implements IMapper.IGroupLayer.DisplayZoomMax
                Get
                    Throw New NotImplementedException("DisplayZoomMax")
                End Get
                Set(value As Double)
                    Throw New NotImplementedException("Set DisplayZoomMax")
                End Set
            End Property

            Public Property DisplayZoomMin As Double Implements IMapper.IGroupLayer.DisplayZoomMin
                Get
                    Throw New NotImplementedException("DisplayZoomMin")
                End Get
                Set(value As Double)
                    Throw New NotImplementedException("Set DisplayZoomMin")
                End Set
            End Property

            Public Property Enabled As Boolean Implements IMapper.IGroupLayer.Enabled
                Get
                    Throw New NotImplementedException("Enabled")
                End Get
                Set(value As Boolean)
                    Throw New NotImplementedException("Set Enabled")
                End Set
            End Property

            Public Property Index As Integer Implements IMapper.IGroupLayer.Index
                Get
                    Dim gf As Integer
                    ' One GroupLayerInfo evaluation per group until the name matches; the bound
                    ' Map.GroupLayers.Count is evaluated once, when the loop starts.
                    For gf = 1 To Map.GroupLayers.Count
                        If _miAppGis.MiEval($"GroupLayerInfo({Map.Id}, {gf}, {1})") = Name Then
                            _index = gf - 1
                            Exit For 'Layer gefunden Zwischendurch wird Groupay muss nicht immer neu aufgebaut werden
                        End If
                    Next
                    Return _index
                End Get
                Set(value As Integer)
                    Throw New NotImplementedException("Set Index")
                End Set
            End Property

            Private ReadOnly Property MiIndex As Integer
                Get
                    ' Converts the zero-based index to MapBasic's one-based group number.
                    Return _index + 1
                End Get
            End Property

            Public ReadOnly Property Layers As List(Of IMapper.ILayer) Implements IMapper.IGroupLayer.Layers
                Get
                    ' Rebuilt on each read by comparing every map layer's GroupLayerId (LayerInfo
                    ' attribute 43) with this group's one-based number.
                    _layers = New List(Of IMapper.ILayer)
                    For i As Integer = 0 To Map.Layers.Count - 1
                        If Map.Layer(i).GroupLayerId = MiIndex Then
                            _layers.Add(Map.Layer(i))
                        End If
                    Next

                    Return _layers
                End Get
            End Property

            Public ReadOnly Property Map As IMapper Implements IMapper.IGroupLayer.Map

            Public ReadOnly Property Name As String Implements IMapper.IGroupLayer.Name
                Get
                    ' An empty name as well as Nothing triggers the lookup, so an empty result is
                    ' fetched again on the next access.
                    If StringExtensions.IsEmpty(_name) Then
                        _name = _miAppGis.MI().Eval($"GroupLayerInfo({Map.Id}, {MiIndex}, {1})")
                    End If
                    Return _name
                End Get
            End Property

            Public Property Transparency As Integer Implements IMapper.IGroupLayer.Transparency
                Get
                    Throw New NotImplementedException("Get Transparency")
                End Get
                Set(value As Integer)
                    Throw New NotImplementedException("Set Transparency")
                End Set
            End Property

            Public Property Visible As Boolean Implements IMapper.IGroupLayer.Visible
                Get
                    Return _miAppGis.MI().Eval($"GroupLayerInfo({Map.Id},{MiIndex},{3})").ToBool
                End Get
                Set(value As Boolean)
                    Throw New NotImplementedException("Visible")
                End Set
            End Property


        End Class

        Private Class GroupLayersInfo
            Implements IMapper.IGroupLayers

            Private _miAppGis As Application
            Private _mapperInfo As IMapper

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper)
                _miAppGis = gisApp
                _mapperInfo = mapperInfo
            End Sub

            Public ReadOnly Property Count As Integer Implements IMapper.IGroupLayers.Count
                Get
                    Try

                        ' Any failure, including text that is not a number, counts as 0 groups, so
                        ' Names then returns an empty list.
                        Return Integer.Parse(_miAppGis.MI().Eval($"MapperInfo({_mapperInfo.Id},{29})"))
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            Public ReadOnly Property Mapper As IMapper Implements IMapper.IGroupLayers.Mapper
                Get
                    Return _mapperInfo
                End Get
            End Property

            Public Function Names() As List(Of String) Implements IMapper.IGroupLayers.Names
                Dim _Names As New List(Of String)
                For i As Integer = 1 To Count
                    ' Group numbers are one-based, and each name costs one evaluation.
                    _Names.Add(_miAppGis.MI().Eval($"GroupLayerInfo({_mapperInfo.Id},{i},{1})"))
                Next
                Return _Names
            End Function

        End Class

        Private Class LayerInfo
            Inherits BaseMapperInfo.BaseLayerInfo

            Private _hotLinkInfo As HotLinkInfo

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper)
                _MiAppGis = gisApp
                _MapperInfo = mapperInfo
            End Sub

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper, ByVal layerIndex As Integer)
                _MiAppGis = gisApp
                _MapperInfo = mapperInfo
                ' Only the position is known; the name is read at its first use and then kept.
                _index = layerIndex
                _name = Nothing
            End Sub

            Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IMapper, ByVal layerName As String)
                _MiAppGis = gisApp
                _MapperInfo = mapperInfo
                _name = layerName
                ' -2 marks a wrapper whose position is still unknown; Index resolves it from the
                ' name when first read.
                _index = -2
            End Sub

            Public Overrides ReadOnly Property Map As IMapper
                Get
                    Return MapperInfo
                End Get
            End Property

            Public Overrides Property Index() As Integer
                Get
                    ' Scans layer names in order and takes the first match. If no layer has this
                    ' name, the index stays -2 and MiIndex becomes -1.
                    If _index = -2 Then
                        For gf As Integer = 1 To Map.Layers.Count
                            If MiAppGis.MiEval($"LayerInfo({Map.Id}, {gf}, {1})") = Name Then
                                _index = gf - 1
                                Exit For 'Layer gefunden Zwischendurch wird Groupay muss nicht immer neu aufgebaut werden
                            End If
                        Next
                    End If
                    Return _index
                End Get
                Set
                    ' Rebuilds the full order up to the larger position with one Set Map Order.
                    ' For example, moving MapBasic layer 3 to index 0 (inx 3, inx2 1) gives "Set
                    ' Map Order 3,1,2". Moving layer 1 to index 2 (inx 1, inx2 3) gives "Set Map
                    ' Order 2,3,1". Layers past the larger position are not listed.
                    If Index <> Value Then

                        'Set Map Order ayer2-Layer0,Lyer0,Layer1...Layer n Setzt die Layer Index an. 
                        Dim inx As Integer = MiIndex  'big index
                        Dim inx2 As Integer = Value + 1
                        Dim min As Integer 'small index
                        Dim max As Integer 'big Index
                        If inx > inx2 Then
                            min = inx2
                            max = inx
                        Else
                            min = inx
                            max = inx2
                        End If
                        Dim set_order As String = "Set Map Order "
                        For ind As Integer = 1 To (Math.Max(inx2, inx))
                            If ind = inx2 Then 'Layer einfügen
                                set_order = set_order & max & "," & min & ","
                            Else
                                If ind <> inx Then
                                    set_order = set_order & ind & ","
                                End If
                            End If
                        Next
                        set_order = set_order.Trim
                        If set_order.EndsWith(",") Then
                            set_order = set_order.Substring(0, set_order.Length - 1)
                        End If
                        MiAppGis.MiDo(set_order)
                        ' The cached name is kept, so the wrapper keeps following the same layer
                        ' at its new position.
                        _index = Value
                    End If
                End Set
            End Property

            Private ReadOnly Property MiIndex As Integer
                Get
                    Return Index + 1
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String
                Get
                    If _name Is Nothing Then
                        ' Read once through LayerInfo attribute 1. Because the name is then kept,
                        ' a wrapper built by index still reports its first layer's name after the
                        ' order changes.
                        _name = GetLayerInfoEval(1)  'LayerNameInfo
                    End If
                    Return _name
                End Get
            End Property

            Public Overrides ReadOnly Property [Alias] As String
                Get
                    Return Name  'LayerNameInfo
                End Get
            End Property

            Public Overrides Property Selectable() As Boolean
                Get
                    Selectable = GetLayerInfoEvalBool(3)
                End Get
                Set(ByVal Value As Boolean)
                    SetMapLayerOnOff("Selectable", Value)
                End Set
            End Property

            Public Overrides ReadOnly Property Display() As IMapper.ILayer.DisplayTyp
                Get
                    ' Codes other than 1 to 3, and text that does not convert, are reported as
                    ' DisplayOff.
                    Select Case GetLayerInfoEval(9).ConvertTo(Of Integer)(0)
                        Case 0
                            Display = IMapper.ILayer.DisplayTyp.DisplayOff
                        Case 1
                            Display = IMapper.ILayer.DisplayTyp.DisplayGraphic
                        Case 2
                            Display = IMapper.ILayer.DisplayTyp.DisplayGlobal
                        Case 3
                            Display = IMapper.ILayer.DisplayTyp.Labels
                        Case Else
                            Display = IMapper.ILayer.DisplayTyp.DisplayOff
                    End Select
                End Get
            End Property

            Public Overrides Property ShowLineDirection() As Boolean
                Get
                    ShowLineDirection = GetLayerInfoEvalBool(21)
                End Get
                Set(ByVal Value As Boolean)
                    SetMapLayerOnOff("Arrows", Value)
                End Set
            End Property

            Public Overrides ReadOnly Property Typ() As IMapper.ILayer.LayerTyp
                Get
                    ' Codes outside 0 to 6 fall back to NormalLayer.
                    Select Case GetLayerInfoEval(24).ConvertTo(Of Integer)(0)
                        Case 0
                            Typ = IMapper.ILayer.LayerTyp.NormalLayer
                        Case 1
                            Typ = IMapper.ILayer.LayerTyp.CadLayer
                        Case 2
                            Typ = IMapper.ILayer.LayerTyp.ImageLayer
                        Case 3
                            Typ = IMapper.ILayer.LayerTyp.ThemeLayer
                        Case 4
                            Typ = IMapper.ILayer.LayerTyp.Map3dLayer
                        Case 5
                            Typ = IMapper.ILayer.LayerTyp.GridThemeLayer
                        Case 6
                            Typ = IMapper.ILayer.LayerTyp.ClientServerTable
                        Case Else
                            Typ = IMapper.ILayer.LayerTyp.NormalLayer
                    End Select
                End Get
            End Property

            Public Overrides ReadOnly Property BackgroundTransparent() As Boolean
                Get
                    ' A brush clause with two arguments, such as Brush (2, 255), splits into two
                    ' parts and counts as transparent; a clause with three arguments does not.
                    Dim brush() As String = OverLoadBrush.Split(","c)
                    If brush.Length = 2 Then
                        Return True
                    End If
                    Return False
                End Get
            End Property

            Public Overrides ReadOnly Property Path As String
                Get
                    Return GetLayerInfoEval(8)
                End Get
            End Property

            Public Overrides ReadOnly Property HotLink As IMapper.ILayer.HotLinkInfo
                Get
                    ' The wrapper is made once per LayerInfo, but its Expression is evaluated on
                    ' every read.
                    If _hotLinkInfo.IsNull Then
                        _hotLinkInfo = New HotLinkInfo(Me)
                    End If
                    Return _hotLinkInfo
                End Get
            End Property

            Public Overrides Property Enabled() As Boolean
                Get
                    If Visible Then
                        ' The layer counts as enabled when it is visible and either its zoom range
                        ' is off or the map zoom lies strictly between the limits. With limits 0
                        ' and 5000, a zoom of 5000 gives False.
                        If Not DisplayWithinRange OrElse (DisplayZoomMin < Map.Zoom AndAlso Map.Zoom < DisplayZoomMax) Then
                            Return True
                        End If
                    End If
                    Return False
                End Get
                Set
                End Set
            End Property

            Public Overrides Property Visible() As Boolean
                Get
                    Return Display <> IMapper.ILayer.DisplayTyp.DisplayOff
                End Get
                Set(ByVal Value As Boolean)
                    ' Writes only Graphic or Off, while the getter also treats Global and Labels
                    ' as visible.
                    SetMapLayer("Display", If(Value, "Graphic", "Off"))
                End Set
            End Property

            Public Overrides Property Editable() As Boolean
                Get
                    Return GetLayerInfoEvalBool(2)
                End Get
                Set(ByVal Value As Boolean)
                    SetMapLayerOnOff("Editable", Value)
                End Set
            End Property

            Public Overrides Property ShowCentroids() As Boolean
                Get
                    Return GetLayerInfoEvalBool(23)
                End Get
                Set(ByVal Value As Boolean)
                    SetMapLayerOnOff("Centroids", Value)
                End Set
            End Property

            Public Overrides Property ShowNodes() As Boolean
                Get
                    Return GetLayerInfoEvalBool(22)
                End Get
                Set(ByVal Value As Boolean)
                    SetMapLayerOnOff("Nodes", Value)
                End Set
            End Property

            Public Overrides Property DisplayWithinRange() As Boolean
                Get
                    Return GetLayerInfoEvalBool(4)
                End Get
                Set(ByVal Value As Boolean)
                    ' Each of the three range setters reads the other two current values and sends
                    ' a single SetDisplayRange command.
                    SetDisplayRange(DisplayZoomMin, DisplayZoomMax, Value)
                End Set
            End Property

            Public Overrides Property DisplayZoomMax() As Double
                Get
                    DisplayZoomMax = Double.Parse(GetLayerInfoEval(6), Globals.CultureInfoEn)
                End Get
                Set(ByVal Value As Double)
                    SetDisplayRange(DisplayZoomMin, Value, DisplayWithinRange)
                End Set
            End Property

            Public Overrides Property DisplayZoomMin() As Double
                Get
                    DisplayZoomMin = Double.Parse(GetLayerInfoEval(5), Globals.CultureInfoEn)
                End Get
                Set(ByVal Value As Double)
                    SetDisplayRange(Value, DisplayZoomMax, DisplayWithinRange)
                End Set
            End Property

            Private Sub SetDisplayRange(ByVal zoomMin As Double, ByVal zoommax As Double, ByVal enable As Boolean)
                ' The limits are formatted with the invariant culture so the decimal point is a
                ' dot. For example, limits 0 and 5000.5 with enable True on layer 2 of window 7
                ' give Set Map Window 7 Layer 2 Zoom ( 0,5000.5) Units, then the quoted unit name,
                ' then ON.
                Dim kom As String = "Set Map Window " & Map.Id & " Layer " & MiIndex & " Zoom ( " &
                    zoomMin.ToString("G", Globalization.CultureInfo.InvariantCulture) & "," &
                    zoommax.ToString("G", Globalization.CultureInfo.InvariantCulture) & ") Units "
                kom = kom & MiAppGis.HandleQuotes(Map.DistanceUnitShortName) & " " & If(enable, "ON", "OFF")
                MiAppGis.MiDo(kom)
            End Sub

            Public Overrides Property Transparency() As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(40))
                End Get
                Set(ByVal Value As Integer)
                    ' Redraw is switched off, the translucency is set and redraw is switched on
                    ' again, all in one MapBasic call.
                    MiAppGis.MiDo($"Set Map ReDraw off Set Map window {Map.Id} Layer {MiIndex} Translucency {Value} Set Map ReDraw on")
                End Set
            End Property

            Public Overrides ReadOnly Property Bounds As Geometry.Rectangle
                Get
                    ' Computed once and cached. The session coordinate system is first set to the
                    ' table's own, so TableInfo attributes 20 to 23 are read in that system. The
                    ' layer name serves as the table name, and Double.Parse throws on a
                    ' non-numeric result.
                    If _bounds.IsNull Then
                        MiAppGis.MiDo($"SET {CoordSys}")
                        _bounds = New Geometry.Rectangle() With {
                            .X1 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {20})", False), Globals.CultureInfoEn),
                            .Y1 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {21})", False), Globals.CultureInfoEn),
                            .X2 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {22})", False), Globals.CultureInfoEn),
                            .Y2 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {23})", False), Globals.CultureInfoEn)
                        }
                    End If
                    Return _bounds
                End Get
            End Property

            Private ReadOnly Property CoordSys As String
                Get
                    ' TableInfo attribute 29 returns the CoordSys clause that Bounds prefixes with
                    ' SET.
                    Return MiAppGis.MiEval($"TableInfo({Name}, {29})")
                End Get
            End Property

            Public Overrides Property Labeled() As Boolean
                Get
                    Labeled = GetLayerInfoEvalBool(28)
                End Get
                Set(ByVal Value As Boolean)
                    SetMapLayerOnOff("Label Auto", Value)
                End Set
            End Property

            Public Overrides Property LabelExpression() As String
                Get
                    Return GetLayerInfoEval(15)
                End Get
                Set
                    ' Value is inserted verbatim as a MapBasic expression, so string literals must
                    ' arrive already quoted. The layer is addressed by name here, not by number.
                    MiAppGis.MiDo($"Set Map Window {Map.Id} Layer {Name} Label With {Value}")
                End Set
            End Property

            Public Overrides ReadOnly Property [ReadOnly] As Boolean
                Get
                    ' CAD and unlisted types count as writable, image, theme and 3D layers as
                    ' read-only; only normal layers ask their table (TableInfo attribute 6).
                    Select Case Typ
                        Case IMapper.ILayer.LayerTyp.CadLayer
                            [ReadOnly] = False
                        Case IMapper.ILayer.LayerTyp.NormalLayer
                            [ReadOnly] = MiAppGis.MI().Eval($"TableInfo({Name}, {6})").ToBool()
                        Case IMapper.ILayer.LayerTyp.ImageLayer, IMapper.ILayer.LayerTyp.ThemeLayer, IMapper.ILayer.LayerTyp.Map3dLayer
                            [ReadOnly] = True
                        Case Else
                            [ReadOnly] = False
                    End Select
                End Get
            End Property

            Public Overrides ReadOnly Property GroupLayerId As Integer
                Get
                    ' The one-based number of the group this layer belongs to, matched by
                    ' GroupLayerInfo.Layers.
                    Return Integer.Parse(GetLayerInfoEval(43))
                End Get
            End Property

            Public Overrides ReadOnly Property Style As String
                Get
                    ' Produces the clause part of a Set Map layer statement, without the Set Map
                    ' Window prefix, for normal, image and grid theme layers. All other types
                    ' return an empty string.
                    If Typ = IMapper.ILayer.LayerTyp.NormalLayer OrElse Typ = IMapper.ILayer.LayerTyp.ImageLayer OrElse Typ = IMapper.ILayer.LayerTyp.GridThemeLayer Then
                        ' The session distance unit is set to m before the zoom range is read,
                        ' matching the Units "m" written into the clause.
                        MiAppGis.MiDo("Set Distance Units " & MiAppGis.HandleQuotes("m"))
                        Dim kom As String =
                            "Zoom (" & ConvertDblToString(DisplayZoomMin) & "," & ConvertDblToString(DisplayZoomMax) & ") Units " & MiAppGis.HandleQuotes("m")
                        If DisplayWithinRange Then
                            kom += " on "
                        Else
                            kom += " off "
                        End If
                        Select Case Display
                            Case IMapper.ILayer.DisplayTyp.DisplayOff
                                kom += "Display Off "
                            Case IMapper.ILayer.DisplayTyp.DisplayGraphic
                                kom += "Display Graphic "
                            Case IMapper.ILayer.DisplayTyp.DisplayGlobal
                                kom += "Display Global "
                            Case Else
                                'no commands needed
                        End Select
                        If Typ = IMapper.ILayer.LayerTyp.ImageLayer Then
                            ' Image layers only get their alpha. Grid theme layers get the general
                            ' display clauses without the label part that normal layers add.
                            kom = kom & " Alpha " & LayerAlpha
                        Else
                            AddParameterForNotImageLayer(kom)
                            If Typ = IMapper.ILayer.LayerTyp.NormalLayer Then
                                AddParameterForNormalLayer(kom)
                            End If
                        End If
                        Return kom
                    End If
                    Return ""
                End Get
            End Property

            Private ReadOnly Property LayerAlpha As Integer
                Get
                    Return GetLayerInfoEval(39).ConvertToInt(0)
                End Get
            End Property

            Private ReadOnly Property OverLoadLine As String
                Get
                    Return GetLayerInfoEval(10)
                End Get
            End Property

            Private ReadOnly Property OverLoadPen As String
                Get
                    Return GetLayerInfoEval(11)
                End Get
            End Property

            Private ReadOnly Property OverLoadBrush As String
                Get
                    Return GetLayerInfoEval(12)
                End Get
            End Property

            Private ReadOnly Property OverLoadSymbol As String
                Get
                    Return GetLayerInfoEval(13)
                End Get
            End Property

            Private ReadOnly Property OverLoadFont As String
                Get
                    Return GetLayerInfoEval(14)
                End Get
            End Property

            Private ReadOnly Property LableLineType As LableLineTypes
                Get
                    Return CType(CByte(GetLayerInfoEval(16).ConvertToInt(-1)), LableLineTypes)
                End Get
            End Property

            Private ReadOnly Property LableLinePosition As LableLinePositions
                Get
                    Return CType(CByte(GetLayerInfoEval(20).ConvertToInt(-1)), LableLinePositions)
                End Get
            End Property

            Private ReadOnly Property LableLineParallel As Boolean
                Get
                    Return GetLayerInfoEvalBool(19)
                End Get
            End Property

            Private ReadOnly Property LableLineOverlap As Boolean
                Get
                    Return GetLayerInfoEvalBool(29)
                End Get
            End Property

            Private ReadOnly Property LableLineDupplicates As Boolean
                Get
                    Return GetLayerInfoEvalBool(30)
                End Get
            End Property

            Private ReadOnly Property Offset As Byte
                Get
                    Return Byte.Parse(GetLayerInfoEval(31))
                End Get
            End Property

            Private ReadOnly Property LableVisibility As LabelVisibility
                Get
                    Return CType(Byte.Parse(GetLayerInfoEval(25)), LabelVisibility)
                End Get
            End Property

            Private ReadOnly Property LableZoomMin As Double
                Get
                    Return Double.Parse(GetLayerInfoEval(26), Globals.CultureInfoEn)
                End Get
            End Property

            Private ReadOnly Property LableZoomMax As Double
                Get
                    Return Double.Parse(GetLayerInfoEval(27), Globals.CultureInfoEn)
                End Get
            End Property

            Private ReadOnly Property MaxLable As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(32))
                End Get
            End Property

            Private ReadOnly Property LabelOrientation As LabelOrientations
                Get
                    Return CType(CByte(Integer.Parse(GetLayerInfoEval(38))), LabelOrientations)
                End Get
            End Property

            Private ReadOnly Property LabelAlpha As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(41))
                End Get
            End Property

            Private ReadOnly Property MiAppGis As Application

            Private ReadOnly Property MapperInfo As IMapper

            Private Function ConvertDblToString(value As Double) As String
                ' Format F with CultureInfoEn writes two decimals with a dot: 1234.5 becomes
                ' 1234.50.
                Return value.ToString("F", Globals.CultureInfoEn)
            End Function

            Private Sub AddParameterForNotImageLayer(ByRef kom As String)
                If Selectable Then
                    kom = kom & "Selectable on "
                Else
                    kom = kom & "Selectable off "
                End If

                If Editable Then
                    kom = kom & "Editable on "
                Else
                    kom = kom & "Editable off "
                End If
                Dim sLineHelp As String = OverLoadLine
                ' The first four characters of the LayerInfo attribute 10 text are dropped before
                ' it is written after Global Line.
                kom = kom & "Global Line " & Right(sLineHelp, sLineHelp.Length - 4)
                kom = kom & " Global " & OverLoadPen

                Dim ol_brush As String = OverLoadBrush.Trim
                ' For patterns other than 1 and 2, a trailing ", 16777215" argument is removed.
                ' For example, Brush (5, 255, 16777215) becomes Brush (5, 255).
                If Left(ol_brush, 9) <> "Brush (1," AndAlso Left(ol_brush, 9) <> "Brush (2," AndAlso Right(ol_brush, 11) = ", 16777215)" Then
                    ol_brush = Left(ol_brush, ol_brush.Length - 11) + ")"
                End If
                kom = kom & " Global " & ol_brush
                kom = kom & " Global " & OverLoadSymbol
                kom = kom & " Global " & OverLoadFont

                If ShowLineDirection Then
                    kom = kom & " Arrows on"
                Else
                    kom = kom & " Arrows off"
                End If
                If ShowNodes Then
                    kom = kom & " Nodes on"
                Else
                    kom = kom & " Nodes off"
                End If
                If ShowCentroids Then
                    kom = kom & " Centroids on"
                Else
                    kom = kom & " Centroids off"
                End If
            End Sub

            Private Sub AddParameterForNormalLayer(ByRef kom As String)
                kom = kom & " Label"
                ' The enum member's name is written as the line label position.
                kom = kom & " Position Line " & LableLineType.ToString
                ' The four compound positions need a space between their words, so they are
                ' spelled out; every other value is written as its enum name.
                Select Case LableLinePosition
                    Case LableLinePositions.AboveLeft
                        Dim lLP As String = "Above Left"
                        kom = kom & " Position " & lLP
                    Case LableLinePositions.AboveRight
                        Dim lLP As String = "Above Right"
                        kom = kom & " Position " & lLP
                    Case LableLinePositions.BelowLeft
                        Dim lLP As String = "Below Left"
                        kom = kom & " Position " & lLP
                    Case LableLinePositions.BelowRight
                        Dim lLP As String = "Below Right"
                        kom = kom & " Position " & lLP
                    Case Else
                        kom = kom & " Position " & LableLinePosition.ToString
                End Select

                If LableLineParallel Then
                    kom = kom & " Parallel on "
                Else
                    kom = kom & " Parallel off "
                End If
                If Labeled Then
                    kom = kom & " Auto on "
                Else
                    kom = kom & " Auto off "
                End If
                kom = kom & "Visibility "
                Select Case LableVisibility
                    Case LabelVisibility.VisibilityOff
                        kom = kom & " Off "
                    Case LabelVisibility.VisibilityOn
                        kom = kom & " On "
                    Case LabelVisibility.VisibilityZoom
                        kom = kom & " ZOOM (" & ConvertDblToString(LableZoomMin) & "," & ConvertDblToString(LableZoomMax) & ")"
                End Select
                Dim ml As Integer = MaxLable
                kom = kom & " MAX "
                ' Integer.MaxValue writes MAX without a number; any other value follows MAX.
                If ml <> Integer.MaxValue Then
                    kom = kom & ml
                End If
                ' Only curved orientation adds Follow Path; other orientations add nothing.
                If LabelOrientation = LabelOrientations.Curved Then
                    kom = kom & " Follow Path "
                End If
                kom = kom & " LabelAlpha " & LabelAlpha.ToString()
                kom = kom & " Alpha " & LayerAlpha.ToString
            End Sub

            Public Overrides Sub [Remove]()
                ' Passes the zero-based Index, which RemoveLayers(Integer) turns into the
                ' one-based MapBasic number.
                Map.RemoveLayers(Index)
            End Sub

            Public Overrides Sub ZoomEntire()
                ' Redraw is switched off around the zoom so the map is redrawn once, after the
                ' zoom.
                MiAppGis.MiDo($"Set Map ReDraw off Set Map window {Map.Id} Zoom Entire Layer {MiIndex} Set Map ReDraw on")
            End Sub

            Private Function GetLayerInfoKom(ByVal attribute As Integer) As String
                ' For map 7 and Index 1, attribute 9 gives LayerInfo(7, 2, 9).
                Return $"LayerInfo({Map.Id}, {MiIndex}, {attribute})"
            End Function

            Private Function GetLayerInfoEval(ByVal attribute As Integer) As String
                ' Evaluated through MI().Eval directly rather than the MiEval wrapper.
                Return MiAppGis.MI().Eval(GetLayerInfoKom(attribute))
            End Function

            Private Function GetLayerInfoEvalBool(ByVal attribute As Integer) As Boolean
                Return GetLayerInfoEval(attribute).ToString.ToBool
            End Function

            Private Sub SetMapLayerOnOff(ByVal param As String, ByVal valOn As Boolean)
                SetMapLayer(param, If(valOn, "On", "Off"))
            End Sub

            ''' <summary>
            ''' The setters built on this act on layer MiIndex of map window Map.Id.
            ''' </summary>
            Private Sub SetMapLayer(ByVal param As String, ByVal val As String)
                MiAppGis.MiDo($"Set Map Window {Map.Id} Layer {MiIndex} {param} {val}")
            End Sub

            Private Class HotLinkInfo
                Implements IMapper.ILayer.HotLinkInfo

                Private _lyrInfo As LayerInfo

                Public Sub New(ByVal lyrInfo As LayerInfo)
                    _lyrInfo = lyrInfo
                End Sub

                Public ReadOnly Property Expression As String Implements IMapper.ILayer.HotLinkInfo.Expression
                    Get
                        ' LayerInfo attribute 34 is read on every access and is not cached.
                        Return _lyrInfo.MiAppGis.MI().Eval($"LayerInfo({_lyrInfo.Map.Id}, {_lyrInfo.MiIndex}, {34})")
                    End Get
                End Property
            End Class

        End Class

    End Class

End Class
End Namespace
