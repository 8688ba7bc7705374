Imports MapInfo.Types
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.Geometry
Imports System.Diagnostics.CodeAnalysis

Namespace Gis.MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis

        Partial Friend Class MapperInfo
            Inherits BaseApplicationGis.BaseMapperInfo

            ''' <summary>
            ''' Wraps one map layer. Index is 0-based. MiIndex = Index + 1 is the MapBasic layer
            ''' number used in every query and Set command. -2 marks an index not yet looked up from
            ''' the name.
            ''' </summary>
            Private Class LayerInfo
                Inherits BaseApplicationGis.BaseMapperInfo.BaseLayerInfo

                ''' <summary>
                ''' Stores only the application and the owning map. Neither _index nor _name is
                ''' assigned here, so Index and Name work from whatever those fields already hold.
                ''' </summary>
                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper)
                    _MiAppGis = gisApp
                    _MapperInfo = mapperInfo
                End Sub

                ''' <summary>
                ''' The index is taken as given and _name is cleared, so the first read of Name
                ''' fetches attribute 1 at MiIndex = layerIndex + 1. An index of -1 gives MiIndex 0,
                ''' which CosmeticLayerName relies on.
                ''' </summary>
                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper, ByVal layerIndex As Integer)
                    _MiAppGis = gisApp
                    _MapperInfo = mapperInfo
                    _index = layerIndex
                    _name = Nothing
                End Sub

                ''' <summary>
                ''' The index is found on the first read of Index.
                ''' </summary>
                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper, ByVal layerName As String)
                    ' Name is known from the start, so Name never queries MapInfo for this object.
                    ' Only the index has to be resolved.
                    _MiAppGis = gisApp
                    _MapperInfo = mapperInfo
                    _name = layerName
                    ' -2 is the sentinel that the Index getter checks before it searches by name.
                    _index = -2
                End Sub

                ''' <summary>
                ''' Returns the mapper passed to the constructor. Every query here uses its Id, and
                ''' Index uses its Layers.Count.
                ''' </summary>
                Public Overrides ReadOnly Property Map As IGisApplication.IMapper
                    Get
                        Return Me.MapperInfo
                    End Get
                End Property

                Public Overrides Property Index As Integer
                    Get
                        ' Searches the layer names in map order, and the first match wins. With no
                        ' match _index stays -2, so MiIndex becomes -1. A found index is cached,
                        ' so later reordering is not seen.
                        If _index = -2 Then
                            ' Count runs a MapperInfo query each time it is read. It is read once
                            ' here, and the loop then makes one MiEval per layer until a name
                            ' matches.
                            Dim cntLayers As Integer = Map.Layers.Count
                            Dim ix As Integer = 1
                            Do While (ix <= cntLayers)
                                ' Attribute 1 is the same value the Name property reads, so the
                                ' comparison is between like values. ix is the 1-based MapBasic
                                ' position.
                                Dim name As String = MiAppGis.MiEval(String.Format("LayerInfo({0}, {1}, {2})", Map.Id, ix, 1), True)
                                If name = Me.Name Then
                                    ' Converts the 1-based hit back to the 0-based Index. For
                                    ' example, a match at ix = 3 stores 2.
                                    _index = ix - 1
                                    Exit Do
                                End If
                                ix += 1
                            Loop
                        End If
                        Return _index
                    End Get
                    Set(ByVal Value As Integer)
                        ' Moves the layer from MapBasic position index1 to index2 by listing the
                        ' full order up to the larger position. Writing "max,min" at the target
                        ' slot works in both directions. This object's Index then reports the new
                        ' position.
                        If Index <> Value Then
                            ' Reading Index in the If above has already resolved a name-built
                            ' object, so MiIndex here needs no further search.
                            Dim index1 As Integer = Me.MiIndex
                            ' The target is converted to MapBasic numbering. Value 0 becomes
                            ' position 1.
                            Dim index2 As Integer = Value + 1
                            Dim min, max As Integer
                            If index1 > index2 Then
                                min = index2
                                max = index1
                            Else
                                min = index1
                                max = index2
                            End If
                            Dim cmd As String = "Set Map Order "
                            ' Example: index1=1, index2=3 gives "2,3,1". index1=3, index2=1 gives
                            ' "3,1,2". index1=4, index2=2 gives "1,4,2,3".
                            For ix As Integer = 1 To Math.Max(index2, index1)
                                ' Both layers go into the target slot, larger number first. Moving
                                ' down writes the displaced layer and then the moved one. Moving
                                ' up writes the moved layer ahead of the displaced one.
                                If ix = index2 Then
                                    cmd &= max & "," & min & ","
                                ElseIf ix <> index1 Then
                                    cmd &= ix & ","
                                End If
                            Next
                            ' Each loop step ends in a comma, so the final character is always a
                            ' comma. The next line removes it.
                            cmd = cmd.Trim
                            If cmd.EndsWith(",") Then cmd = cmd.Substring(0, cmd.Length - 1)
                            MiAppGis.MiDo(cmd)
                            ' The cache is set to Value without asking MapInfo, and Name stays
                            ' cached, so this object keeps describing the moved layer.
                            _index = Value
                        End If
                    End Set
                End Property

                ''' <summary>
                ''' Goes through Index and not _index, so on a name-built object the first use of
                ''' MiIndex starts the name search.
                ''' </summary>
                Private ReadOnly Property MiIndex As Integer
                    Get
                        Return Index + 1
                    End Get
                End Property

                ''' <summary>
                ''' Uses GetLayerInfoEval(1) at the current MiIndex. Once cached, the value no
                ''' longer follows the position.
                ''' </summary>
                Public Overrides ReadOnly Property Name As String
                    Get
                        ' Read once and cached.
                        If _name Is Nothing Then _name = GetLayerInfoEval(1)
                        Return _name
                    End Get
                End Property

                ''' <summary>
                ''' No separate alias is queried. Alias is always the layer name.
                ''' </summary>
                Public Overrides ReadOnly Property [Alias] As String
                    Get
                        Return Name
                    End Get
                End Property

                ''' <summary>
                ''' Attribute 3 is read through ToBool. The setter sends "Selectable On" or
                ''' "Selectable Off" for this layer number.
                ''' </summary>
                Public Overrides Property Selectable As Boolean
                    Get
                        Return GetLayerInfoEvalBool(3)
                    End Get
                    Set(ByVal Value As Boolean)
                        SetMapLayerOnOff("Selectable", Value)
                    End Set
                End Property

                Public Overrides ReadOnly Property Display As IGisApplication.IMapper.ILayer.DisplayTyp
                    Get
                        ' Unknown or non-numeric codes count as Off.
                        Select Case GetLayerInfoEval(9).ConvertTo(Of Integer)(0)
                            Case 0 : Return IGisApplication.IMapper.ILayer.DisplayTyp.Off
                            Case 1 : Return IGisApplication.IMapper.ILayer.DisplayTyp.Graphic
                            Case 2 : Return IGisApplication.IMapper.ILayer.DisplayTyp.Global
                            Case 3 : Return IGisApplication.IMapper.ILayer.DisplayTyp.Grid
                            Case Else : Return IGisApplication.IMapper.ILayer.DisplayTyp.Off
                        End Select
                    End Get
                End Property

                Public Overrides Property ShowLineDirection As Boolean
                    Get
                        Return GetLayerInfoEvalBool(21)
                    End Get
                    Set(ByVal Value As Boolean)
                        SetMapLayerOnOff("Arrows", Value)
                    End Set
                End Property

                ''' <summary>
                ''' Each read is a fresh MapBasic query. Style and ReadOnly read Typ several times,
                ''' and each read costs one round trip.
                ''' </summary>
                Public Overrides ReadOnly Property Typ As IGisApplication.IMapper.ILayer.LayerTyp
                    Get
                        ' Unknown or non-numeric codes count as Normal.
                        Select Case GetLayerInfoEval(24).ConvertTo(Of Integer)(0)
                            Case 0 : Return IGisApplication.IMapper.ILayer.LayerTyp.Normal
                            Case 1 : Return IGisApplication.IMapper.ILayer.LayerTyp.ReadOnly
                            Case 2 : Return IGisApplication.IMapper.ILayer.LayerTyp.Image
                            Case 3 : Return IGisApplication.IMapper.ILayer.LayerTyp.Cosmetic
                            Case 4 : Return IGisApplication.IMapper.ILayer.LayerTyp.Grid
                            Case 5 : Return IGisApplication.IMapper.ILayer.LayerTyp.GeorasterImage
                            Case 6 : Return IGisApplication.IMapper.ILayer.LayerTyp.GWTile
                            Case Else : Return IGisApplication.IMapper.ILayer.LayerTyp.Normal
                        End Select
                    End Get
                End Property

                ''' <summary>
                ''' Reads the brush overload (attribute 12) on every access. For example, "Brush
                ''' (2,16711680)" splits into two parts and gives True, while a string with three
                ''' comma-separated parts gives False.
                ''' </summary>
                Public Overrides ReadOnly Property BackgroundTransparent As Boolean
                    Get
                        Dim temp As String = OverLoadBrush
                        Dim arr As String() = temp.Split(","c)

                        ' True only when the brush overload string splits into exactly two
                        ' comma-separated parts.
                        If arr.Length = 2 Then
                            Return True
                        Else
                            Return False
                        End If
                    End Get
                End Property

                ''' <summary>
                ''' Attribute 8 is returned as it comes back from MiEval, with no parsing.
                ''' </summary>
                Public Overrides ReadOnly Property Path As String
                    Get
                        Return GetLayerInfoEval(8)
                    End Get
                End Property

                ''' <summary>
                ''' Created on the first read of HotLink and reused after that.
                ''' </summary>
                Private _hotLinkInfo As HotLinkInfo
                Public Overrides ReadOnly Property HotLink As IGisApplication.IMapper.ILayer.HotLinkInfo
                    Get
                        ' The wrapper holds this LayerInfo and not a copied value, so its
                        ' Expression always queries the layer's current MiIndex.
                        If _hotLinkInfo.IsNull Then
                            _hotLinkInfo = New HotLinkInfo(Me)
                        End If
                        Return _hotLinkInfo
                    End Get
                End Property

                Public Overrides Property Enabled As Boolean
                    Get
                        ' Enabled means visible, and either no zoom range is set or the current
                        ' zoom lies strictly between min and max. The setter does nothing.
                        If Visible Then
                            If Not DisplayWithinRange Then Return True
                            ' The bounds are exclusive. With min 0, max 5000 and zoom exactly
                            ' 5000, the test fails and Enabled is False.
                            If (DisplayZoomMin < Map.Zoom AndAlso Map.Zoom < DisplayZoomMax) Then Return True
                        End If
                        Return False
                    End Get
                    Set(ByVal Value As Boolean)

                    End Set
                End Property

                Public Overrides Property Visible As Boolean
                    Get
                        ' Global, Grid and Graphic all count as visible. Only Off does not.
                        Return Display <> IGisApplication.IMapper.ILayer.DisplayTyp.Off
                    End Get
                    Set(ByVal value As Boolean)
                        ' True always sends Graphic, so a layer shown as Global or Grid becomes
                        ' Graphic after being toggled. These Set commands name the window and the
                        ' layer number.
                        SetMapLayer("Display", If(value, "Graphic", "Off"))
                    End Set
                End Property

                Public Overrides Property Editable As Boolean
                    Get
                        ' Attribute 2 is read through ToBool. The setter sends the Editable
                        ' keyword with On or Off.
                        Return GetLayerInfoEvalBool(2)
                    End Get
                    Set(ByVal Value As Boolean)
                        SetMapLayerOnOff("Editable", Value)
                    End Set
                End Property

                Public Overrides Property ShowCentroids As Boolean
                    Get
                        ' Attribute 23. The setter uses the Centroids keyword.
                        Return GetLayerInfoEvalBool(23)
                    End Get
                    Set(ByVal Value As Boolean)
                        SetMapLayerOnOff("Centroids", Value)
                    End Set
                End Property

                Public Overrides Property ShowNodes As Boolean
                    Get
                        ' Attribute 22. The setter uses the Nodes keyword.
                        Return GetLayerInfoEvalBool(22)
                    End Get
                    Set(ByVal Value As Boolean)
                        SetMapLayerOnOff("Nodes", Value)
                    End Set
                End Property

                Public Overrides Property DisplayWithinRange As Boolean
                    Get
                        ' Attribute 4 says whether the zoom range is active at all. Enabled and
                        ' Style both read it.
                        Return GetLayerInfoEvalBool(4)
                    End Get
                    Set(ByVal Value As Boolean)
                        ' Each range setter reads the other two values again, so all three are
                        ' sent together.
                        SetDisplayRange(DisplayZoomMin, DisplayZoomMax, Value)
                    End Set
                End Property

                Public Overrides Property DisplayZoomMax As Double
                    Get
                        ' Attribute 6 is parsed with CultureInfoEn, and Double.Parse throws if the
                        ' result is empty or not numeric.
                        Return Double.Parse(GetLayerInfoEval(6), CultureInfoEn)
                    End Get
                    Set(ByVal Value As Double)
                        SetDisplayRange(DisplayZoomMin, Value, DisplayWithinRange)
                    End Set
                End Property

                Public Overrides Property DisplayZoomMin As Double
                    Get
                        ' Attribute 5 is parsed like DisplayZoomMax. Setting this property reads
                        ' DisplayZoomMax and DisplayWithinRange back from MapInfo before the
                        ' command is sent.
                        Return Double.Parse(GetLayerInfoEval(5), CultureInfoEn)
                    End Get
                    Set(ByVal Value As Double)
                        SetDisplayRange(Value, DisplayZoomMax, DisplayWithinRange)
                    End Set
                End Property

                ''' <summary>
                ''' Sends all three range values in one Set Map command. min and max go out as
                ''' given, with no check of their order.
                ''' </summary>
                Private Sub SetDisplayRange(zoomMin As Double, zoommax As Double, enable As Boolean)
                    ' "G" with InvariantCulture writes a dot separator, e.g. 1500.5 becomes
                    ' "1500.5". The units are the map's distance unit.
                    Dim cmd As String = "Set Map Window " & Map.Id & " Layer " & MiIndex & " Zoom ( " & zoomMin.ToString("G", System.Globalization.CultureInfo.InvariantCulture) & "," & zoommax.ToString("G", System.Globalization.CultureInfo.InvariantCulture) & ") Units "
                    ' Map.DistanceUnitShortName is queried again on every call, so the Units
                    ' clause follows the map's current distance unit.
                    cmd &= (MiAppGis.HandleQuotes(Map.DistanceUnitShortName)) & " " & (If(enable, "ON", "OFF"))
                    MiAppGis.MiDo(cmd)
                End Sub

                Public Overrides Property Transparency As Integer
                    Get
                        ' Integer.Parse throws on an empty or non-numeric result.
                        Return Integer.Parse(GetLayerInfoEval(40))
                    End Get
                    Set(value As Integer)
                        ' ReDraw off and ReDraw on wrap the Translucency change in one command
                        ' string, so the window is redrawn once.
                        MiAppGis.MiDo(String.Format("Set Map ReDraw off Set Map window {0} Layer {1} Translucency {2} Set Map ReDraw on", Map.Id, MiIndex, value))
                    End Set
                End Property

                ''' <summary>
                ''' Holds the table bounds after the first successful read of Bounds.
                ''' </summary>
                Private _bounds As Rectangle
                Public Overrides ReadOnly Property Bounds As Rectangle
                    Get
                        ' Cached after the first read. The session CoordSys is set to the table's
                        ' own first, so the bounds come in table coordinates. That setting is left
                        ' in place.
                        If _bounds.IsNull Then
                            ' Uses the table's CoordSys clause from TableInfo attribute 29, so the
                            ' four reads below come back in that system.
                            MiAppGis.MiDo(String.Format("SET {0}", Me.CoordSys))
                            ' TableInfo attributes 20, 21, 22 and 23 fill X1, Y1, X2 and Y2 in
                            ' that order. If any parse throws, _bounds stays unset and the next
                            ' read tries again.
                            _bounds = New Rectangle() With {
                                            .X1 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", Name, 20), False), CultureInfoEn),
                                            .Y1 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", Name, 21), False), CultureInfoEn),
                                            .X2 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", Name, 22), False), CultureInfoEn),
                                            .Y2 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", Name, 23), False), CultureInfoEn)
                                            }
                        End If
                        Return _bounds
                    End Get
                End Property

                Private ReadOnly Property CoordSys As String
                    Get
                        ' Not cached. Every call runs a new TableInfo query on the layer name.
                        Return MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", Name, 29), True)
                    End Get
                End Property

                Public Overrides Property Labeled As Boolean
                    Get
                        ' Attribute 28. The setter sends "Label Auto On" or "Label Auto Off".
                        Return GetLayerInfoEvalBool(28)
                    End Get
                    Set(ByVal Value As Boolean)
                        SetMapLayerOnOff("Label Auto", Value)
                    End Set
                End Property

                Public Overrides Property LabelExpression As String
                    Get
                        ' Attribute 15 is returned as the expression text MapBasic holds.
                        Return GetLayerInfoEval(15)
                    End Get
                    Set(ByVal Value As String)
                        ' Value is inserted unquoted as a MapBasic expression, so literal text
                        ' must arrive quoted. This command addresses the layer by Name, not by
                        ' MiIndex.
                        MiAppGis.MiDo(String.Format("Set Map Window {0} Layer {1} Label With {2}", Map.Id, Name, Value))
                    End Set
                End Property

                Public Overrides ReadOnly Property [ReadOnly] As Boolean
                    Get
                        ' Typ is evaluated once for the Select. GeorasterImage and GWTile reach
                        ' Case Else and count as not read-only.
                        Select Case Typ
                            Case IGisApplication.IMapper.ILayer.LayerTyp.ReadOnly
                                Return True
                            Case IGisApplication.IMapper.ILayer.LayerTyp.Normal
                                ' Normal layers ask their table. Image, cosmetic and grid layers
                                ' always count as read-only.
                                Return MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", Name, 6), True).ToBool
                            Case IGisApplication.IMapper.ILayer.LayerTyp.Image, IGisApplication.IMapper.ILayer.LayerTyp.Cosmetic,
                        IGisApplication.IMapper.ILayer.LayerTyp.Grid
                                Return True
                            Case Else
                                Return False
                        End Select
                    End Get
                End Property

                Public Overrides ReadOnly Property GroupLayerId As Integer
                    Get
                        ' Attribute 43 is parsed with Integer.Parse. GroupLayerInfo.Layers
                        ' compares this value with a group's 1-based number.
                        Return Integer.Parse(GetLayerInfoEval(43))
                    End Get
                End Property

                ''' <summary>
                ''' Builds a layer clause string from the current settings, only for Normal, Image
                ''' and GeorasterImage layers. All other types get "".
                ''' </summary>
                Public Overrides ReadOnly Property Style As String
                    Get
                        ' Typ is queried up to three times in this test, and again further down.
                        ' Each time is a separate MapBasic evaluation.
                        If Typ <> IGisApplication.IMapper.ILayer.LayerTyp.Normal AndAlso
                           Typ <> IGisApplication.IMapper.ILayer.LayerTyp.Image AndAlso
                           Typ <> IGisApplication.IMapper.ILayer.LayerTyp.GeorasterImage Then
                            Return ""
                        Else
                            ' Metres are set first so that the zoom range read next matches "Units
                            ' m". The session distance unit stays metres afterwards.
                            MiAppGis.MiDo(("Set Distance Units " & (MiAppGis.HandleQuotes("m"))))
                            ' Uses ConvertDblToString ("F", two decimals) and not the "G" format
                            ' of SetDisplayRange. For example, min 0 and max 5000 give "Zoom
                            ' (0.00,5000.00) Units " followed by HandleQuotes("m").
                            Dim kom As String = "Zoom (" & ConvertDblToString(DisplayZoomMin) & "," & ConvertDblToString(DisplayZoomMax) & ") Units " & (MiAppGis.HandleQuotes("m"))
                            If DisplayWithinRange Then
                                kom &= " on "
                            Else
                                kom &= " off "
                            End If
                            ' Grid has no case, so for a Grid display no Display clause is
                            ' appended.
                            Select Case Display
                                Case IGisApplication.IMapper.ILayer.DisplayTyp.Off
                                    kom &= "Display Off "
                                Case IGisApplication.IMapper.ILayer.DisplayTyp.Graphic
                                    kom &= "Display Graphic "
                                Case IGisApplication.IMapper.ILayer.DisplayTyp.Global
                                    kom &= "Display Global "
                            End Select
                            ' Typ is read once more, so a change of layer type between queries
                            ' could pick another branch.
                            If Typ = IGisApplication.IMapper.ILayer.LayerTyp.Image Then
                                ' Image layers only get Alpha. GeorasterImage gets the checkbox
                                ' and Global parts but no label clause.
                                kom &= " Alpha " & LayerAlpha
                            Else
                                ' kom is passed ByRef, and each helper appends its clauses to the
                                ' same string in order.
                                AddParameterForNotImageLayer(kom)
                                If Typ = IGisApplication.IMapper.ILayer.LayerTyp.Normal Then AddParameterForNormalLayer(kom)
                            End If
                            Return kom
                        End If
                    End Get
                End Property

                Private ReadOnly Property LayerAlpha As Integer
                    Get
                        ' Attribute 39 is the layer alpha. Style writes it for Image layers and,
                        ' through AddParameterForNormalLayer, for Normal layers.
                        Dim ll As String = GetLayerInfoEval(39)
                        ' 0 when not numeric.
                        Return ll.ConvertToInt(0)
                    End Get
                End Property

                Private ReadOnly Property OverLoadLine As String
                    Get
                        ' Attribute 10. AddParameterForNotImageLayer cuts the first four
                        ' characters off before writing it after "Global Line".
                        Return GetLayerInfoEval(10)
                    End Get
                End Property

                Private ReadOnly Property OverLoadPen As String
                    Get
                        ' Attribute 11 is appended unchanged after " Global ".
                        Return GetLayerInfoEval(11)
                    End Get
                End Property

                Private ReadOnly Property OverLoadBrush As String
                    Get
                        ' Attribute 12. It feeds both BackgroundTransparent and the brush trimming
                        ' in AddParameterForNotImageLayer.
                        Return GetLayerInfoEval(12)
                    End Get
                End Property

                Private ReadOnly Property OverLoadSymbol As String
                    Get
                        ' Attribute 13 is written unchanged as a Global clause.
                        Return GetLayerInfoEval(13)
                    End Get
                End Property

                Private ReadOnly Property OverLoadFont As String
                    Get
                        ' Attribute 14 is written unchanged as the last Global clause.
                        Return GetLayerInfoEval(14)
                    End Get
                End Property

                Private ReadOnly Property LableLineType As LableLineTypes
                    Get
                        ' Attribute 16. The Integer result is converted implicitly to
                        ' LableLineTypes, whose name Style writes after "Position Line".
                        Return GetLayerInfoEval(16).ConvertToInt(-1)
                    End Get
                End Property

                Private ReadOnly Property LableLinePosition As LableLinePositions
                    Get
                        ' Attribute 20. AddParameterForNormalLayer maps this value to a Position
                        ' keyword.
                        Return GetLayerInfoEval(20).ConvertToInt(-1)
                    End Get
                End Property

                Private ReadOnly Property LableLineParallel As Boolean
                    Get
                        ' Attribute 19, read through ToBool. It decides between "Parallel on" and
                        ' "Parallel off".
                        Return GetLayerInfoEvalBool(19)
                    End Get
                End Property


                Private ReadOnly Property LableLineOverlap As Boolean
                    Get
                        ' Attribute 29, read through ToBool.
                        Return GetLayerInfoEvalBool(29)
                    End Get
                End Property

                Private ReadOnly Property LableLineDupplicates As Boolean
                    Get
                        ' Attribute 30, read through ToBool.
                        Return GetLayerInfoEvalBool(30)
                    End Get
                End Property

                Private ReadOnly Property Offset As Byte
                    Get
                        ' Byte.Parse throws for negative values or values above 255.
                        Return Byte.Parse(GetLayerInfoEval(31))
                    End Get
                End Property

                Private ReadOnly Property LableVisibility As LabelVisibility
                    Get
                        ' Attribute 25 is parsed as a Byte and converted to LabelVisibility (0
                        ' Off, 1 On, 2 Zoom).
                        Return Byte.Parse(GetLayerInfoEval(25))
                    End Get
                End Property

                Private ReadOnly Property LableZoomMin As Double
                    Get
                        ' Attribute 26, parsed with CultureInfoEn. It is used only when the label
                        ' visibility is Zoom.
                        Return Double.Parse(GetLayerInfoEval(26), CultureInfoEn)
                    End Get
                End Property

                Private ReadOnly Property LableZoomMax As Double
                    Get
                        ' Attribute 27, the upper end of the label zoom range, parsed like
                        ' LableZoomMin.
                        Return Double.Parse(GetLayerInfoEval(27), CultureInfoEn)
                    End Get
                End Property

                Private ReadOnly Property MaxLable As Integer
                    Get
                        ' Attribute 32. Integer.MaxValue here makes Style write MAX without a
                        ' number.
                        Return Integer.Parse(GetLayerInfoEval(32))
                    End Get
                End Property

                Private ReadOnly Property LabelOrientation As LabelOrientations
                    Get
                        ' Attribute 38 is parsed and converted to LabelOrientations. Only Curved
                        ' changes the output.
                        Return Integer.Parse(GetLayerInfoEval(38))
                    End Get
                End Property

                Private ReadOnly Property LabelAlpha As Integer
                    Get
                        ' Attribute 41 is written after " LabelAlpha " in the Normal-layer clause.
                        Return Integer.Parse(GetLayerInfoEval(41))
                    End Get
                End Property

                Private ReadOnly Property MiAppGis As Application
                    Get
                        ' The Application is stored at construction. It runs every MiEval and MiDo
                        ' of this class and of HotLinkInfo.
                        Return _MiAppGis
                    End Get
                End Property

                Private ReadOnly Property MapperInfo As IGisApplication.IMapper
                    Get
                        ' The same object that Map returns. It is kept separately as the stored
                        ' field.
                        Return _MapperInfo
                    End Get
                End Property

                Private Function ConvertDblToString(value As Double) As String
                    ' "F" with CultureInfoEn gives two decimals and a dot, e.g. 1500 becomes
                    ' "1500.00".
                    Return value.ToString("F", CultureInfoEn)
                End Function

                ''' <summary>
                ''' Appends the shared clause parts in a fixed order: the Selectable and Editable
                ''' switches, five Global overloads (line, pen, brush, symbol, font), and then the
                ''' Arrows, Nodes and Centroids switches.
                ''' </summary>
                Private Sub AddParameterForNotImageLayer(ByRef kom As String)
                    'checkboxen
                    If Selectable Then
                        ' Same effect as the &= form in the Else branch.
                        kom = kom & "Selectable on "
                    Else
                        kom &= "Selectable off "
                    End If
                    If Editable Then
                        kom = kom & "Editable on "
                    Else
                        kom &= "Editable off "
                    End If

                    'global
                    Dim line As String = OverLoadLine
                    ' Keeps all but the first four characters of the line overload string. A
                    ' string shorter than four characters makes the length negative, and Right
                    ' throws.
                    kom &= "Global Line " & Right(line, line.Length - 4)
                    kom &= " Global " & OverLoadPen
                    ' Trim runs first so that trailing spaces cannot hide the suffix checked
                    ' below.
                    Dim brush As String = OverLoadBrush.Trim
                    ' Unless the brush starts with "Brush (1," or "Brush (2,", a trailing ",
                    ' 16777215)" argument is cut off. For example, "Brush (5, 0, 16777215)"
                    ' becomes "Brush (5, 0)".
                    If Left(brush, 9) <> "Brush (1," AndAlso
                       Left(brush, 9) <> "Brush (2," Then
                        ' The suffix test uses exactly 11 characters, including the comma and the
                        ' space, so "…,16777215)" without the space is left as it is.
                        If Right(brush, 11) = ", 16777215)" Then
                            brush = Left(brush, brush.Length - 11) & ")"
                        End If
                    End If
                    kom &= " Global " & brush
                    kom &= " Global " & OverLoadSymbol
                    kom &= " Global " & OverLoadFont

                    'labels
                    If ShowLineDirection Then
                        kom &= " Arrows on"
                    Else
                        kom &= " Arrows off"
                    End If
                    If ShowNodes Then
                        kom &= " Nodes on"
                    Else
                        kom &= " Nodes off"
                    End If
                    If ShowCentroids Then
                        kom &= " Centroids on"
                    Else
                        kom &= " Centroids off"
                    End If
                End Sub

                Private Sub AddParameterForNormalLayer(ByRef kom As String)
                    ' Builds the Label part in this order: Position Line, Position, Parallel,
                    ' Auto, Visibility, MAX, optional Follow Path, LabelAlpha and Alpha.
                    kom &= " Label"
                    ' The enum name, e.g. Fancy, is written as the keyword.
                    kom &= " Position Line " & LableLineType.ToString
                    Dim labelPos As String
                    ' Only the four corner positions need two-word keywords. The others use the
                    ' enum name as it is, e.g. Centered.
                    Select Case LableLinePosition
                        Case LableLinePositions.AboveLeft : labelPos = "Above Left"
                        Case LableLinePositions.AboveRight : labelPos = "Above Right"
                        Case LableLinePositions.BelowLeft : labelPos = "Below Left"
                        Case LableLinePositions.BelowRight : labelPos = "Below Right"
                        ' Non-corner values pass through by name. For example, 1 writes
                        ' "AboveCenter" and 4 writes "Centered".
                        Case Else : labelPos = LableLinePosition.ToString
                    End Select
                    kom &= " Position " & labelPos
                    If LableLineParallel Then
                        kom &= " Parallel on "
                    Else
                        kom &= " Parallel off "
                    End If
                    ' Labeled queries attribute 28 again here, so this switch matches the Label
                    ' Auto setting at the moment Style is read.
                    If Me.Labeled Then
                        kom &= " Auto on "
                    Else
                        kom &= " Auto off "
                    End If

                    kom &= "Visibility "
                    Select Case LableVisibility
                        Case LabelVisibility.VisibilityOff : kom &= " Off "
                        Case LabelVisibility.VisibilityOn : kom &= " On "

                        Case LabelVisibility.VisibilityZoom
                            ' For example, a label range of 0 to 25000 appends " ZOOM
                            ' (0.00,25000.00)".
                            kom &= " ZOOM (" & ConvertDblToString(LableZoomMin) & "," & ConvertDblToString(LableZoomMax) & ")"
                    End Select

                    ' Read once into a local, so MapInfo is queried once for both the test and the
                    ' output.
                    Dim maxLbl As Integer = MaxLable
                    kom &= " MAX "
                    ' Integer.MaxValue means no limit, so MAX is written without a number.
                    If maxLbl <> Integer.MaxValue Then kom &= maxLbl
                    ' Straight (0) and BestAuto (1) add nothing. Only value 2 adds the Follow Path
                    ' keyword.
                    If LabelOrientation = LabelOrientations.Curved Then
                        kom &= " Follow Path "
                    End If
                    kom &= " LabelAlpha " & LabelAlpha.ToString
                    kom &= " Alpha " & LayerAlpha.ToString
                End Sub

                ''' <summary>
                ''' Index resolves a name-built layer first. After removal, this object still holds
                ''' the old position.
                ''' </summary>
                Public Overrides Sub Remove()
                    ' RemoveLayers turns the 0-based Index back into MapBasic's 1-based number.
                    Map.RemoveLayers(Index)
                End Sub

                Public Overrides Sub ZoomEntire()
                    ' One command string switches redraw off, zooms to this layer's extent and
                    ' switches redraw back on.
                    MiAppGis.MiDo(String.Format("Set Map ReDraw off Set Map window {0} Zoom Entire Layer {1} Set Map ReDraw on", Map.Id, MiIndex))
                End Sub

                ''' <summary>
                ''' Every attribute read goes through this query, using the map id and the 1-based
                ''' layer number.
                ''' </summary>
                Private Function GetLayerInfoKom(ByVal attribute As Integer) As String
                    ' Uses MiIndex, so building the query is what starts the name search on a
                    ' name-built layer. For example, map 3, layer index 1 and attribute 9 give
                    ' "LayerInfo(3, 2, 9)".
                    Return String.Format("LayerInfo({0}, {1}, {2})", Map.Id, MiIndex, attribute)
                End Function

                Private Function GetLayerInfoEval(ByVal attribute As Integer) As String
                    ' Every attribute getter in this class funnels through this one-argument
                    ' MiEval. The direct queries elsewhere pass True as a second argument.
                    Return MiAppGis.MiEval(GetLayerInfoKom(attribute))
                End Function

                Private Function GetLayerInfoEvalBool(ByVal attribute As Integer) As Boolean
                    ' The result is already a String, and ToBool turns it into the Boolean.
                    Return ToBool(GetLayerInfoEval(attribute).ToString)
                End Function

                Private Sub SetMapLayerOnOff(param As String, valOn As Boolean)
                    ' Maps True and False to the keywords On and Off, which all the switch setters
                    ' above share.
                    SetMapLayer(param, If(valOn, "On", "Off"))
                End Sub

                Private Sub SetMapLayer(param As String, val As String)
                    ' For example, SetMapLayer("Display", "Graphic") on map 3, index 1 sends "Set
                    ' Map Window 3 Layer 2 Display Graphic".
                    MiAppGis.MiDo(String.Format("Set Map Window {0} Layer {1} {2} {3}", Map.Id, MiIndex, param, val))
                End Sub

                ''' <summary>
                ''' A nested class, so it can reach the private MiAppGis and MiIndex of the
                ''' LayerInfo it wraps.
                ''' </summary>
                Private Class HotLinkInfo
                    Implements IGisApplication.IMapper.ILayer.HotLinkInfo

                    Public Sub New(lyrInfo As LayerInfo)
                        ' Keeps a reference to the owning layer, not a snapshot of its index.
                        _lyrInfo = lyrInfo
                    End Sub

                    ''' <summary>
                    ''' Evaluated again on every read. It is not cached.
                    ''' </summary>
                    Public ReadOnly Property Expression As String Implements IGisApplication.IMapper.ILayer.HotLinkInfo.Expression
                        Get
                            ' Attribute 34 is queried at the owning layer's current MiIndex.
                            ' MapperInfo.HasHotLinks treats an empty result as no hot link.
                            Return _lyrInfo.MiAppGis.MiEval(String.Format("LayerInfo({0}, {1}, {2})", _lyrInfo.Map.Id, _lyrInfo.MiIndex, 34), True)
                        End Get
                    End Property

                    Private _lyrInfo As LayerInfo

                End Class

            End Class

            ''' <summary>
            ''' The member names are the text that Style writes after "Position Line", so renaming a
            ''' member changes the command.
            ''' </summary>
            Private Enum LableLineTypes As Byte
                [Simple] = 0
                Fancy = 1
                [ASIS] = 2
            End Enum
            ''' <summary>
            ''' The numbers match attribute 20. Only the four corner members are rewritten into two
            ''' words in AddParameterForNormalLayer.
            ''' </summary>
            Private Enum LableLinePositions As Byte
                AboveLeft = 0
                AboveCenter = 1
                AboveRight = 2
                CenteredLeft = 3
                [Centered] = 4
                CenteredRight = 5
                BelowLeft = 6
                BelowCenter = 7
                BelowRight = 8
            End Enum

            ''' <summary>
            ''' Values match attribute 25. Any other value appends nothing after "Visibility".
            ''' </summary>
            Private Enum LabelVisibility As Byte
                VisibilityOff = 0
                VisibilityOn = 1
                VisibilityZoom = 2
            End Enum

            ''' <summary>
            ''' The members are declared out of numeric order, but only the values matter. Style
            ''' checks for Curved alone.
            ''' </summary>
            Private Enum LabelOrientations As Byte
                Curved = 2
                Straight = 0
                BestAuto = 1
            End Enum

            ''' <summary>
            ''' A layer list for one mapper. It queries MapInfo on every call and keeps no layer
            ''' objects.
            ''' </summary>
            Private Class LayersInfo
                Inherits BaseApplicationGis.BaseMapperInfo.BaseLayersInfo

                ''' <summary>
                ''' Stores the application and the mapper whose Id every query here uses.
                ''' </summary>
                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper)
                    _miAppGis = gisApp
                    _mapperInfo = mapperInfo
                End Sub

                ''' <summary>
                ''' Evaluated again on every access.
                ''' </summary>
                Public Overrides ReadOnly Property Count As Integer
                    Get
                        ' MapperInfo attribute 9, parsed with Integer.Parse. LayerInfo.Index and
                        ' MapperInfo loop bounds rely on it.
                        Return Integer.Parse(_miAppGis.MiEval(String.Format("MapperInfo({0},{1})", _mapperInfo.Id, 9), True))
                    End Get
                End Property

                Public Overrides ReadOnly Property Mapper As IGisApplication.IMapper
                    Get
                        ' Returns the mapper given to the constructor.
                        Return _mapperInfo
                    End Get
                End Property

                ''' <summary>
                ''' Fetches names three layers per MiEval, joined by ";" and then split. A layer
                ''' name that contains ";" yields extra entries. The list is rebuilt on every call.
                ''' </summary>
                Public Overrides Function Names() As List(Of String)

                    ' A new list is created on each call, so a list returned earlier is not
                    ' changed later.
                    _names = New List(Of String)

                    ' A format template with {0} for the layer number. For map 3 and layer 2 it
                    ' yields `LayerInfo(3,2,1) & ";" & ` including the nine-character joiner.
                    Dim kom As String = "LayerInfo(" & _mapperInfo.Id & ",{0}," & 1 & ") & "";"" & "
                    Dim komPart As String = ""
                    Dim cntSplit As Integer = 0

                    ' VB evaluates Count once when the loop starts, so one MapperInfo query sets
                    ' the bound.
                    For ix As Integer = 1 To Count
                        cntSplit += 1
                        ' At the fourth layer, the three collected queries are sent, and the
                        ' fourth starts the next batch. For example, 7 layers give batches 1-3 and
                        ' 4-6, plus 7 after the loop.
                        If cntSplit = 4 Then
                            cntSplit = 0
                            ' Removes the trailing nine-character joiner ` & ";" & ` left after
                            ' the last query.
                            komPart = komPart.Substring(0, komPart.Length - 9)
                            ' One evaluation returns up to three names joined by ";".
                            Dim namePart As String = _miAppGis.MiEval(komPart)
                            Dim namesPart() As String = namePart.Split(";"c)
                            For Each name As String In namesPart
                                _names.Add(name)
                            Next
                            komPart = ""
                        End If

                        ' The append happens after the batch check, so the fourth query is the
                        ' first of the new batch.
                        komPart &= String.Format(kom, ix)
                    Next

                    ' Sends the remaining one to three queries. With Count 0, komPart stays "" and
                    ' the list comes back empty.
                    If komPart <> "" Then
                        komPart = komPart.Substring(0, komPart.Length - 9)
                        Dim namePart As String = _miAppGis.MiEval(komPart)
                        Dim namesPart() As String = namePart.Split(";"c)
                        For Each name As String In namesPart
                            _names.Add(name)
                        Next
                    End If

                    ' Returns the list just built. It is also kept in _names until the next call
                    ' replaces it.
                    Return _names
                End Function

            End Class


            ''' <summary>
            ''' Group layer wrapper. Only Name, Alias, Index, Layers, Map and reading Visible work.
            ''' All other members throw NotImplementedException.
            ''' </summary>
            Private Class GroupLayerInfo
                Implements IGisApplication.IMapper.IGroupLayer

                ''' <summary>
                ''' _index keeps its default 0, so MiIndex is 1 and Name reads the first group
                ''' layer.
                ''' </summary>
                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper)
                    _miAppGis = gisApp
                    _Map = mapperInfo
                End Sub

                ''' <summary>
                ''' The index is stored directly. Name is then read lazily from GroupLayerInfo
                ''' attribute 1 at MiIndex.
                ''' </summary>
                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper, ByVal layerIndex As Integer)
                    _miAppGis = gisApp
                    _Map = mapperInfo
                    _index = layerIndex
                    _name = Nothing
                End Sub

                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper, ByVal layerName As String)
                    _miAppGis = gisApp
                    _Map = mapperInfo
                    ' Must be set before the Index search that follows, because the search
                    ' compares each group layer's name with this value.
                    _name = layerName
                    ' Runs the Index search at once. If no group layer has this name, _index keeps
                    ' its default 0, so MiIndex points at the first group layer.
                    _index = Index
                End Sub


                ''' <summary>
                ''' Alias always returns Name.
                ''' </summary>
                Public ReadOnly Property [Alias] As String Implements IGisApplication.IMapper.IGroupLayer.Alias
                    Get
                        Return Name
                    End Get
                End Property

                Public Property DisplayWithinRange As Boolean Implements IGisApplication.IMapper.IGroupLayer.DisplayWithinRange
                    Get
                        Throw New NotImplementedException("DisplayWithinRange")
                    End Get
                    Set(ByVal Value As Boolean)
                        Throw New NotImplementedException("Set DisplayWithinRange")
                    End Set
                End Property

                Public Property DisplayZoomMax As Double Implements IGisApplication.IMapper.IGroupLayer.DisplayZoomMax
                    Get
                        Throw New NotImplementedException("DisplayZoomMax")
                    End Get
                    Set(ByVal Value As Double)
                        Throw New NotImplementedException("Set DisplayZoomMax")
                    End Set
                End Property

                Public Property DisplayZoomMin As Double Implements IGisApplication.IMapper.IGroupLayer.DisplayZoomMin
                    Get
                        Throw New NotImplementedException("DisplayZoomMin")
                    End Get
                    Set(ByVal Value As Double)
                        Throw New NotImplementedException("Set DisplayZoomMin")
                    End Set
                End Property

                Public Property Enabled As Boolean Implements IGisApplication.IMapper.IGroupLayer.Enabled
                    Get
                        Throw New NotImplementedException("Enabled")
                    End Get
                    Set(ByVal Value As Boolean)
                        Throw New NotImplementedException("Set Enabled")
                    End Set
                End Property

                Public Property Index As Integer Implements IGisApplication.IMapper.IGroupLayer.Index
                    Get
                        ' Searches again on every read. A name that is not found leaves the last
                        ' _index unchanged.
                        Dim cntLayers As Integer = Map.GroupLayers.Count
                        Dim ix As Integer = 1
                        Do While ix <= cntLayers
                            ' Attribute 1 is the same value that Name fetches, so names compare
                            ' like with like.
                            Dim name As String = _miAppGis.MiEval(String.Format("GroupLayerInfo({0}, {1}, {2})", Map.Id, ix, 1), True)
                            If name = Me.Name Then
                                ' The match is stored 0-based, and MiIndex adds 1 back.
                                _index = ix - 1
                                Exit Do
                            End If
                            ix += 1
                        Loop
                        Return _index
                    End Get
                    Set(ByVal Value As Integer)
                        Throw New NotImplementedException("Set Index")
                    End Set
                End Property

                Private ReadOnly Property MiIndex As Integer
                    Get
                        ' Reads the field and not Index, so, unlike LayerInfo.MiIndex, it never
                        ' starts a search.
                        Return _index + 1
                    End Get
                End Property

                Public ReadOnly Property Layers As List(Of IGisApplication.IMapper.ILayer) Implements IGisApplication.IMapper.IGroupLayer.Layers
                    Get
                        ' Rebuilt on every read. Each matching index calls Map.Layer twice, and
                        ' each call builds a new LayerInfo.
                        _layers = New List(Of IGisApplication.IMapper.ILayer)
                        For ix As Integer = 0 To Map.Layers.Count - 1
                            ' Matches layers whose GroupLayerId equals this group's 1-based
                            ' number. The list is rebuilt on every read.
                            If Map.Layer(ix).GroupLayerId = MiIndex Then
                                _layers.Add(Map.Layer(ix))
                            End If
                        Next
                        Return _layers
                    End Get
                End Property

                Public ReadOnly Property Map As IGisApplication.IMapper Implements IGisApplication.IMapper.IGroupLayer.Map
                    Get
                        ' Returns the mapper passed at construction. Index, Layers and Name use it
                        ' for the map Id and the counts.
                        Return _Map
                    End Get
                End Property

                Public ReadOnly Property Name As String Implements IGisApplication.IMapper.IGroupLayer.Name
                    Get
                        ' Cached once it is non-empty.
                        If _name.IsEmpty Then _name = _miAppGis.MiEval(String.Format("GroupLayerInfo({0}, {1}, {2})", Map.Id, MiIndex, 1), True)
                        Return _name
                    End Get
                End Property

                Public Property Transparency As Integer Implements IGisApplication.IMapper.IGroupLayer.Transparency
                    Get
                        Throw New NotImplementedException("Get Transparency")
                    End Get
                    Set(ByVal Value As Integer)
                        Throw New NotImplementedException("Set Transparency")
                    End Set
                End Property

                Public Property Visible As Boolean Implements IGisApplication.IMapper.IGroupLayer.Visible
                    Get
                        ' Attribute 3 is read at MiIndex and converted with ToBool.
                        Return _miAppGis.MiEval(String.Format("GroupLayerInfo({0},{1},{2})", Map.Id, MiIndex, 3), True).ToBool
                    End Get
                    Set(ByVal Value As Boolean)
                        Throw New System.NotImplementedException("Visible")
                    End Set
                End Property

                ''' <summary>
                ''' Shared by all members of this group wrapper. _index and _name are filled lazily
                ''' or in the constructors, and _layers is replaced on each Layers read.
                ''' </summary>
                Private _miAppGis As Application
                Private _Map As IGisApplication.IMapper
                Private _index As Integer
                Private _name As String
                Private _layers As List(Of IGisApplication.IMapper.ILayer)

            End Class

            ''' <summary>
            ''' Gives the count and names of a mapper's group layers, querying MapInfo on every
            ''' call.
            ''' </summary>
            Private Class GroupLayersInfo
                Implements IGisApplication.IMapper.IGroupLayers

                Public Sub New(ByVal gisApp As Application, ByVal mapperInfo As IGisApplication.IMapper)
                    _miAppGis = gisApp
                    _mapperInfo = mapperInfo
                End Sub

                Public ReadOnly Property Count As Integer Implements IGisApplication.IMapper.IGroupLayers.Count
                    Get
                        ' Any failure reading the count yields 0, so Names and Index then see no
                        ' group layers.
                        Try
                            ' MapperInfo attribute 29. The Catch turns a parse failure or an
                            ' evaluation error into 0.
                            Return Integer.Parse(_miAppGis.MiEval(String.Format("MapperInfo({0},{1})", _mapperInfo.Id, 29), True))
                        Catch ex As Exception
                            Return 0
                        End Try
                    End Get
                End Property

                Public ReadOnly Property Mapper As IGisApplication.IMapper Implements IGisApplication.IMapper.IGroupLayers.Mapper
                    Get
                        Return _mapperInfo
                    End Get
                End Property

                Public Function Names() As System.Collections.Generic.List(Of String) Implements IGisApplication.IMapper.IGroupLayers.Names

                    Dim glNameList As New List(Of String)
                    ' Count is evaluated once for the loop. Each name then costs its own MiEval,
                    ' with no batching as in LayersInfo.Names.
                    For ix As Integer = 1 To Count
                        glNameList.Add(_miAppGis.MiEval(String.Format("GroupLayerInfo({0},{1},{2})", _mapperInfo.Id, ix, 1), True))
                    Next
                    Return glNameList
                End Function


                Private _miAppGis As Application
                Private _mapperInfo As IGisApplication.IMapper

            End Class

        End Class

    End Class
End Namespace
