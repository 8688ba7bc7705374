Imports CynoDor.Contracts.Gis.Geometry
Imports CynoDor.Contracts.Gis

Namespace Gis.MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis

        ''' <summary>
        ''' A map window addressed by id or by title. The name constructor leaves the id at 0, and
        ''' Id then throws, so most members need the id constructor.
        ''' </summary>
        Friend Class MapperInfo
            Inherits BaseApplicationGis.BaseMapperInfo

            ''' <summary>
            ''' Stores only the title. Name returns it without querying, while Id-based members
            ''' throw.
            ''' </summary>
            Public Sub New(ByVal gisApp As Application, ByVal name As String)
                Me.MiApplicationGis = gisApp
                _name = name
            End Sub

            ''' <summary>
            ''' With a non-zero id, every query and Set command below addresses this window.
            ''' </summary>
            Public Sub New(ByVal gisApp As Application, ByVal id As Integer)
                Me.MiApplicationGis = gisApp
                _id = id
            End Sub

            ''' <summary>
            ''' Set in both constructors. Every MiEval, MiDo and Execute here goes through it.
            ''' </summary>
            Private Property MiApplicationGis As Application

            Public Overrides ReadOnly Property DistanceUnitShortName() As String
                Get
                    ' MapperInfo attribute 12. LayerInfo.SetDisplayRange writes it into its Units
                    ' clause, so display ranges follow this unit.
                    Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 12), True)
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String
                Get
                    ' The title is read once and cached. Later changes to the title are not seen.
                    If _name.IsNull Then _name = MiApplicationGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 1), True)
                    Return _name
                End Get
            End Property

            Public Overrides Property Title As String
                Get
                    ' Returns only what was last set through this object, not the window's current
                    ' title.
                    Return _title
                End Get
                Set(Value As String)
                    ' Skips the command when unchanged. VB treats Nothing and "" as equal, so
                    ' setting "" on a fresh object sends nothing.
                    If _title <> Value Then
                        _title = Value
                        ' An empty value sends the bare keyword "default". Any other title goes
                        ' through HandleQuotes.
                        MiApplicationGis.MiDo(String.Format("Set Window {0} Title {1}", Id, If(Value.IsNotEmpty, MiApplicationGis.HandleQuotes(Value), "default")))
                    End If
                End Set
            End Property

            Public Overrides ReadOnly Property Id As Integer
                Get
                    ' 0 means the object was built from a name.
                    If _id = 0 Then Throw (New System.NotImplementedException("ID"))
                    Return _id
                End Get
            End Property

            Public Overrides ReadOnly Property HasHotLinks As Boolean
                Get
                    ' Layers.Count is read once for the loop. Each Layer(ix) builds a new
                    ' LayerInfo, and its HotLink queries attribute 34.
                    For ix As Integer = 0 To Layers.Count - 1
                        ' Stops at the first layer with a non-empty expression, so the remaining
                        ' layers are not queried.
                        If Me.Layer(ix).HotLink.Expression <> "" Then Return True
                    Next
                    Return False
                End Get
            End Property


            Public Overrides ReadOnly Property Layers As IGisApplication.IMapper.ILayers
                Get
                    ' Created on first use and reused afterwards.
                    If _layers.IsNull Then
                        _layers = New LayersInfo(MiApplicationGis, Me)
                    End If
                    Return _layers
                End Get
            End Property

            Public Overrides ReadOnly Property GroupLayers As IGisApplication.IMapper.IGroupLayers
                Get
                    ' Same lazy pattern as Layers: one GroupLayersInfo per mapper, reused.
                    If _groupLayers.IsNull Then _groupLayers = New GroupLayersInfo(MiApplicationGis, Me)
                    Return _groupLayers
                End Get
            End Property

            Public Overrides ReadOnly Property CosmeticLayerName As String
                Get
                    ' Index -1 becomes MiIndex 0 in the LayerInfo(...) queries.
                    Return New LayerInfo(MiApplicationGis, Me, -1).Name
                End Get
            End Property

            Public Overrides Property Zoom As Double

                Get
                    ' Like every numeric MapBasic result here, it is parsed with CultureInfoEn.
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 1), True), CultureInfoEn)
                End Get
                Set(value As Double)
                    Throw (New System.NotImplementedException("Set_Zoom"))
                End Set
            End Property

            ''' <summary>
            ''' _enhancedSet records whether _enhanced has been loaded from WindowInfo attribute 45
            ''' yet.
            ''' </summary>
            Private _enhancedSet As Boolean
            Private _enhanced As Boolean
            Public Overrides Property Enhanced As Boolean
                Get
                    ' Read once and cached. Changes made outside this object are not seen.
                    If Not _enhancedSet Then
                        _enhanced = MiApplicationGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 45), True).ToBool
                        _enhancedSet = True
                    End If
                    Return _enhanced
                End Get
                Set(Value As Boolean)
                    ' Reading Enhanced first fills the cache, so the comparison is against the
                    ' window's real value.
                    If Enhanced <> Value Then
                        ' The cache is updated so that the next read returns Value without
                        ' querying.
                        _enhanced = Value
                        MiApplicationGis.MiDo(String.Format("Set Window {0} Enhanced {1}", Id, If(Value, "On", "Off")))
                    End If
                End Set
            End Property

            Public Overrides WriteOnly Property Redraw As Boolean
                Set(ByVal Value As Boolean)
                    ' Write-only, so nothing is cached. Each assignment sends Redraw On or Off
                    ' straight away.
                    MiApplicationGis.MiDo(String.Format("Set Map Window {0} Redraw {1}", Id, If(Value, "On", "Off")))
                End Set
            End Property

            Public Overrides ReadOnly Property EditableLayerIndex As Integer
                Get
                    ' 0 when the result is not numeric.
                    Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 10), True).ConvertTo(0)
                End Get
            End Property

            Public Overrides ReadOnly Property CoordSysEpsgCode As Integer
                Get
                    ' -1 when the result is not an integer.
                    Return MiApplicationGis.MiEval(String.Format("CoordSysStringToEPSG(MapperInfo({0}, {1}))", Id, 17), True).ConvertTo(-1)
                End Get
            End Property

            Public Overrides ReadOnly Property CoordSys As String
                Get
                    ' Attribute 17 returns the map's CoordSys clause text. CenterX and CenterY
                    ' send it as "Set " plus this text.
                    Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 17), True)
                End Get
            End Property

            Public Overrides ReadOnly Property Scale As Double
                Get
                    ' Attribute 2. ConvertTo falls back to 0 when the text does not parse with
                    ' CultureInfoEn.
                    Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 2), True).ConvertTo(0R, CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MinX As Double
                Get
                    ' MinX to MaxY do not set a coordinate system. They use whatever session
                    ' CoordSys is active, which may be the one CenterX or CenterY left behind.
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 5), True), CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MinY As Double
                Get
                    ' Attribute 6. Like MinX, it uses whatever coordinate system is active for the
                    ' session.
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 6), True), CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MaxX As Double
                Get
                    ' Attribute 7, parsed with CultureInfoEn.
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 7), True), CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MaxY As Double
                Get
                    ' Attribute 8, parsed with CultureInfoEn.
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 8), True), CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property Bounds As Rectangle
                Get
                    ' Not cached. Each read runs four queries, and HasVisibleObjects reads Bounds
                    ' several times per layer.
                    Return New Rectangle() With _
                                              {
                                                  .X1 = MinX,
                                                  .Y1 = MinY,
                                                  .X2 = MaxX,
                                                  .Y2 = MaxY
                                              }
                End Get
            End Property

            Public ReadOnly Property CenterX As Double
                Get
                    ' Switches the session coordinate system to the map's own before reading the
                    ' centre. The setting is not restored afterwards.
                    MiApplicationGis.MiDo(String.Format("Set {0}", CoordSys))
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 3), True), CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property CenterY As Double
                Get
                    MiApplicationGis.MiDo(String.Format("Set {0}", CoordSys))
                    ' Sends the same Set CoordSys as CenterX before reading attribute 4.
                    Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 4), True), CultureInfoEn)
                End Get
            End Property

            Public Overrides Property Center As Point
                Get
                    ' X is read before Y, so the Set CoordSys command runs twice for one Center
                    ' read.
                    Return New Point() With _
                                              {
                                                  .X = CenterX,
                                                  .Y = CenterY
                                              }
                End Get
                Set(Value As Point)
                    Throw New NotImplementedException
                End Set
            End Property

            Public Overrides Function Layer(pName As String) As IGisApplication.IMapper.ILayer
                ' Only the last LayerInfo is kept. A different name (compared case-sensitively) or
                ' index replaces it.
                If _layer.IsNull OrElse (_layer.Name <> pName) Then _layer = New LayerInfo(MiApplicationGis, Me, pName)
                Return _layer
            End Function

            Public Overrides Function Layer(index As Integer) As IGisApplication.IMapper.ILayer
                ' Always builds a new LayerInfo and replaces the cached one. A later Layer(name)
                ' call then compares against this layer's Name.
                _layer = New LayerInfo(MiApplicationGis, Me, index)
                Return _layer
            End Function

            Public Overrides Function GroupLayer(pName As String) As IGisApplication.IMapper.IGroupLayer
                ' A new GroupLayerInfo searches for its index as soon as it is built.
                If _groupLayer.IsNull OrElse (_groupLayer.Name <> pName) Then _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, pName)
                Return _groupLayer
            End Function

            Public Overrides Function GroupLayer(index As Integer) As IGisApplication.IMapper.IGroupLayer
                ' _groupLayer.Index searches by name again on every read, so this check costs one
                ' MiEval per group layer.
                If _groupLayer.IsNull OrElse _groupLayer.Index <> index Then _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, index)
                Return _groupLayer
            End Function

            ''' <summary>
            ''' Removes only cosmetic layers that are switched off, all in one command. Names are
            ''' quoted and comma-joined.
            ''' </summary>
            Public Overrides Sub RemoveHiddenLayers()
                ' For example, two hidden cosmetic layers A and B give "Remove Map Window 5 Layer
                ' " followed by HandleQuotes(A), a comma and HandleQuotes(B).
                Dim layerNames As String = ""
                For ixLayer As Integer = 0 To Layers.Count - 1
                    ' Every Layer(ixLayer) call creates a new LayerInfo, so one index can cost up
                    ' to four objects and their queries.
                    If Layer(ixLayer).Typ = IGisApplication.IMapper.ILayer.LayerTyp.Cosmetic Then
                        If Layer(ixLayer).Display = IGisApplication.IMapper.ILayer.DisplayTyp.Off Then
                            If layerNames = "" Then
                                layerNames = MiApplicationGis.HandleQuotes(Layer(ixLayer).Name)
                            Else
                                layerNames = layerNames & "," & MiApplicationGis.HandleQuotes(Layer(ixLayer).Name)
                            End If
                        End If
                    End If
                Next
                If layerNames <> "" Then MiApplicationGis.MiDo(String.Format("Remove Map Window {0} Layer {1}", Id, layerNames))
            End Sub

            Public Overrides Sub AddLayers(layerNameList As List(Of String))

                Dim cmdAddLayer As String
                'Werte versorgen
                If _id = 0 Then
                    cmdAddLayer = "Add Map Layer "
                Else
                    cmdAddLayer = "Add Map Window " & Id & " Layer "
                End If
                ' An empty list leaves no trailing comma, so no command is run.
                For Each layername As String In layerNameList
                    ' Names are wrapped in plain double quotes, not HandleQuotes. For example,
                    ' ["A","B"] gives Add Map Window 4 Layer "A","B".
                    cmdAddLayer &= """" & layername & ""","
                Next
                If cmdAddLayer.EndsWith(",") Then
                    cmdAddLayer = cmdAddLayer.TrimEnd(",".ToCharArray)
                    ' Runs through Execute, as every add and remove command here does, and not
                    ' through MiDo.
                    MiApplicationGis.Execute(cmdAddLayer)
                End If
            End Sub

            Public Overrides Sub AddLayer(layerName As String, newIndex As Integer)

                Dim cmdAddLayer As String
                'Werte versorgen
                If _id = 0 Then
                    cmdAddLayer = "Add Map Layer "
                Else
                    cmdAddLayer = "Add Map Window " & Id & " Layer "
                End If
                cmdAddLayer &= """" & layerName & """"
                MiApplicationGis.Execute(cmdAddLayer)
                'eventuell verschieben
                Dim info As New LayerInfo(MiApplicationGis, Me, 0)
                info.Index = newIndex
            End Sub

            Public Overrides Sub AddLayer(layerName As String, newIndex As Integer, mapBasicString As String)

                Dim cmdAddLayer As String
                Dim cmdSetLayer As String
                'Werte versorgen
                If _id = 0 Then
                    cmdAddLayer = "Add Map Layer "
                    cmdSetLayer = "Set Map Layer "
                Else
                    cmdAddLayer = "Add Map Window " & Id & " Layer "
                    cmdSetLayer = "Set Map Window " & Id & " Layer "
                End If
                ' The trailing space separates the add from the optional Set clause that follows.
                cmdAddLayer &= """" & layerName & """" & " "
                If Not String.IsNullOrEmpty(mapBasicString) Then
                    ' The Set Map Layer clause goes into the same execute string, so it is applied
                    ' right after the layer is added.
                    cmdAddLayer &= cmdSetLayer & """" & layerName & """" & " " & mapBasicString
                End If
                MiApplicationGis.Execute(cmdAddLayer)
                'eventuell verschieben
                Dim info As New LayerInfo(MiApplicationGis, Me, 0)
                ' Moves the layer the same way as the two-argument overload, after the add and Set
                ' commands have run.
                info.Index = newIndex

            End Sub

            Public Overrides Sub RemoveLayers(layerName As String)

                'Werte versorgen
                Dim cmdRemoveLayer As String
                If _id = 0 Then
                    cmdRemoveLayer = "Remove Map Layer "
                Else
                    cmdRemoveLayer = String.Format("Remove Map Window {0} Layer ", Id)
                End If

                ' A single name goes through HandleQuotes before it is appended.
                cmdRemoveLayer &= MiApplicationGis.HandleQuotes(layerName)
                MiApplicationGis.Execute(cmdRemoveLayer)
            End Sub

            ''' <summary>
            ''' layerId is 0-based, as LayerInfo.Remove passes its Index.
            ''' </summary>
            Public Overrides Sub RemoveLayers(layerId As Integer)

                'Werte versorgen
                Dim cmdRemoveLayer As String
                If _id = 0 Then
                    cmdRemoveLayer = "Remove Map Layer "
                Else
                    cmdRemoveLayer = String.Format("Remove Map Window {0} Layer ", Id)
                End If

                ' Converts the 0-based layerId to MapBasic's 1-based layer number.
                cmdRemoveLayer &= CStr(layerId + 1)
                MiApplicationGis.Execute(cmdRemoveLayer)
            End Sub

            Public Overrides Sub RemoveLayers(layerNameList As List(Of String))

                ' Nothing is sent for a missing or empty list.
                If layerNameList Is Nothing OrElse layerNameList.Count = 0 Then Exit Sub

                'Werte versorgen
                Dim cmdRemoveLayer As String
                If _id = 0 Then
                    cmdRemoveLayer = "Remove Map Layer "
                Else
                    cmdRemoveLayer = String.Format("Remove Map Window {0} Layer ", Id)
                End If

                For Each layername As String In layerNameList
                    ' Each name is quoted and followed by a comma. The trailing comma is trimmed
                    ' before Execute.
                    cmdRemoveLayer &= MiApplicationGis.HandleQuotes(layername) & ","
                Next
                If cmdRemoveLayer.EndsWith(",") Then
                    cmdRemoveLayer = cmdRemoveLayer.TrimEnd(",".ToCharArray)
                    MiApplicationGis.Execute(cmdRemoveLayer)
                End If
            End Sub

            Public Overrides Sub ZoomAll()
                ' Zooms the whole window to its full extent. ZoomEntire in LayerInfo does this for
                ' a single layer.
                MiApplicationGis.Execute(String.Format("Set Map Window {0} Zoom Entire", Id))
            End Sub

            Public Overrides Sub NextView()
            End Sub

            Public Overrides Sub BackView()
            End Sub


            'Werte überprüfen
            Public Overrides Function HasVisibleObjects() As Boolean
                ' True when a layer's table bounds overlap the map bounds. Bounds that only
                ' touch at an edge do not count. Layers whose bounds cannot be read are
                ' skipped.
                For ix As Integer = 0 To Layers.Count - 1
                    ' lyr.Bounds is cached on this LayerInfo, and the first read sets the session
                    ' CoordSys to the table's own. The map Bounds read after that therefore comes
                    ' back in the same system. For example, map 0–10 and layer 5–15 on both axes
                    ' overlap, while a layer spanning 10–20 on both axes only touches the map and
                    ' fails every test.
                    Dim lyr As IGisApplication.IMapper.ILayer = Layer(ix)
                    ' Any exception from a bounds read, such as a parse failure, is swallowed, and
                    ' the loop moves on to the next layer.
                    Try
                        'oben links
                        If lyr.Bounds.X1 < Bounds.X2 AndAlso lyr.Bounds.X2 > Bounds.X1 AndAlso
                           lyr.Bounds.Y1 < Bounds.Y2 AndAlso lyr.Bounds.Y2 > Bounds.Y1 Then
                            Return True
                            'unten links
                        ElseIf lyr.Bounds.X2 > Bounds.X1 AndAlso lyr.Bounds.X2 < Bounds.X2 AndAlso
                                lyr.Bounds.Y1 > Bounds.Y1 AndAlso lyr.Bounds.Y1 < Bounds.Y2 Then
                            Return True
                            'unten rechts
                        ElseIf lyr.Bounds.X2 > Bounds.X1 AndAlso lyr.Bounds.X2 < Bounds.X2 AndAlso
                                lyr.Bounds.Y2 > Bounds.Y1 AndAlso lyr.Bounds.Y2 < Bounds.Y2 Then
                            Return True
                            'ob rechts
                        ElseIf lyr.Bounds.X1 > Bounds.X1 AndAlso lyr.Bounds.X1 < Bounds.X2 AndAlso
                                lyr.Bounds.Y2 > Bounds.Y1 AndAlso lyr.Bounds.Y2 < Bounds.Y2 Then
                            Return True
                        End If
                    Catch
                    End Try
                Next
                Return False
            End Function

            Public Function GetLayers() As List(Of IGisApplication.IMapper.ILayer)
                Dim layerList As New List(Of IGisApplication.IMapper.ILayer)
                ' Each index differs from the cached one, so every entry is a separate LayerInfo.
                For ix As Integer = 0 To Layers.Count - 1
                    ' Layers.Count is evaluated once. Each entry is a separate object, so later
                    ' changes to one entry's cache do not affect the others.
                    layerList.Add(Layer(ix))
                Next
                Return layerList
            End Function

        End Class

    End Class
End Namespace
