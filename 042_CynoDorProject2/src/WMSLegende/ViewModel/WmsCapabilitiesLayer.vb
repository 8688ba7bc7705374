' Wraps one Layer element of a WMS capabilities document and exposes its name, title, child layers
' and legend graphic details. Every lookup is a namespace-prefixed XPath using the key and manager
' passed in by the creator, and each value is read from the XML on first access and cached. Child
' layers are created on demand with this layer as parent, so the whole tree shares one namespace
' manager. LegendenU puts this layer's own legend, when it has a legend URL, ahead of those
' collected recursively from its children.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports CynoDor.Project2.WMSLegende.ViewModel

Namespace WMSLegende.ViewModel
    Public Class WmsCapabilitiesLayer

        Private _xlinkNamespace As XNamespace
        Private ReadOnly Property XlinkNamespace As XNamespace
            Get
                If _xlinkNamespace Is Nothing Then
                    ' The legend URL sits in an attribute of the xlink namespace, so this
                    ' namespace is needed to read it.
                    _xlinkNamespace = "http://www.w3.org/1999/xlink"
                End If
                Return _xlinkNamespace
            End Get
        End Property

        Sub New(lLayerxml As System.Xml.Linq.XElement, lParentLayer As WmsCapabilitiesLayer, lNamespaceKey As String, lNamespaceManager As XmlNamespaceManager)
            _NamespaceManager = lNamespaceManager
            _NamespaceKey = lNamespaceKey
            _LayerXML = lLayerxml
            _ParentLayer = lParentLayer
        End Sub

        Private _NamespaceKey As String

        Private ReadOnly Property NamespaceKey As String
            Get
                Return _NamespaceKey
            End Get
        End Property

        Private _NamespaceManager As XmlNamespaceManager

        Private ReadOnly Property NamespaceManager As XmlNamespaceManager
            Get
                Return _NamespaceManager
            End Get
        End Property

        Private _LayerXML As System.Xml.Linq.XElement
        Public ReadOnly Property LayerXml As System.Xml.Linq.XElement
            Get
                Return _LayerXML
            End Get
        End Property

        Private _ChildLayers As List(Of WmsCapabilitiesLayer)
        Public ReadOnly Property ChildLayer As List(Of WmsCapabilitiesLayer)
            Get
                If _ChildLayers Is Nothing Then
                    _ChildLayers = New List(Of WmsCapabilitiesLayer)

                    Dim xPath = String.Format("./{0}:Layer", NamespaceKey)
                    ' The "./" path selects only direct Layer children; deeper layers come from
                    ' each child's own ChildLayer. The empty list created just before is replaced
                    ' here.
                    _ChildLayers = (From xlayer In LayerXml.XPathSelectElements(xPath, NamespaceManager) Select New WmsCapabilitiesLayer(xlayer, Me, NamespaceKey, NamespaceManager)).ToList
                End If

                Return _ChildLayers
            End Get
        End Property
        Private _ParentLayer As WmsCapabilitiesLayer

        Public ReadOnly Property ParentLayer As WmsCapabilitiesLayer
            Get
                Return _ParentLayer
            End Get
        End Property
        Public Property LegendenTitel As String
        Private _Title As String
        Public ReadOnly Property Title As String
            Get
                ' Nothing marks "not yet read", so a layer without a Title element repeats the
                ' lookup on every access.
                If _Title Is Nothing Then
                    _Title = GetStringValueFromXml("Title", LayerXml)
                End If
                Return _Title
            End Get
        End Property
        Private _Name As String
        Public ReadOnly Property Name As String
            Get
                If _Name Is Nothing Then
                    _Name = GetStringValueFromXml("Name", LayerXml)
                End If
                Return _Name
            End Get
        End Property
        Private _StyleXml As XElement
        Private ReadOnly Property StyleXml As XElement
            Get
                If _StyleXml Is Nothing Then
                    _StyleXml = GetElementFromXml("Style", LayerXml)
                End If
                Return _StyleXml
            End Get
        End Property
        Private _LegendeXml As XElement
        Private ReadOnly Property LegendeXml As XElement
            Get
                If _LegendeXml Is Nothing Then
                    ' Without a Style element Nothing is returned and nothing is cached; otherwise
                    ' only the first Style and its first LegendURL are used.
                    If StyleXml Is Nothing Then Return Nothing
                    _LegendeXml = GetElementFromXml("LegendURL", StyleXml)
                End If
                Return _LegendeXml
            End Get
        End Property

        Private _LegendeUrl As String
        Public ReadOnly Property LegendeUrl As String
            Get
                If _LegendeUrl Is Nothing Then
                    ' When LegendeXml is Nothing, GetElementFromXml returns Nothing and so does
                    ' this property.
                    Dim onlineRes = GetElementFromXml("OnlineResource", LegendeXml)
                    If onlineRes Is Nothing Then Return Nothing

                    ' The URL is taken from the xlink-namespaced href attribute, not from a plain
                    ' href.
                    _LegendeUrl = onlineRes.Attribute(XlinkNamespace + "href").Value

                End If
                Return _LegendeUrl
            End Get
        End Property
        Private _LegendeImageWidth As Integer
        Public ReadOnly Property LegendeImageWidth As Integer
            Get
                ' Zero marks "not yet read", so a width of 0 is parsed again on every access; text
                ' that CInt cannot convert throws.
                If _LegendeImageWidth = 0 Then
                    _LegendeImageWidth = CInt(LegendeXml.Attribute("width").Value)
                End If
                Return _LegendeImageWidth
            End Get
        End Property

        Private _LegendeImageHeight As Integer
        Public ReadOnly Property LegendeImageHeight As Integer
            Get
                ' Same caching rule as the width: zero means unread, and text that cannot be
                ' converted throws.
                If _LegendeImageHeight = 0 Then
                    _LegendeImageHeight = CInt(LegendeXml.Attribute("height").Value)
                End If
                Return _LegendeImageHeight
            End Get
        End Property
        Private _Legende As LayerLegendenInfo
        Public ReadOnly Property LegendenU As LayerLegendenInfo
            Get
                If _Legende Is Nothing Then
                    _Legende = New LayerLegendenInfo

                    ' Each child's LegendenU is computed first and flattened into this list. If A1
                    ' and A2 have legend URLs and A has none, A gets [A1, A2]; a parent R with its
                    ' own URL then gets [R, A1, A2]. Children with empty lists add nothing.
                    Dim wmsList = (From child In ChildLayer Where child.LegendenU IsNot Nothing AndAlso child.LegendenU.WmsLegendenList IsNot Nothing AndAlso child.LegendenU.WmsLegendenList.Count > 0).SelectMany(Function(child) child.LegendenU.WmsLegendenList, Function(child, wmsLayer) wmsLayer).ToList
                    If LegendeUrl IsNot Nothing Then
                        ' A layer's own legend always comes before those of its descendants.
                        wmsList.Insert(0, Me)
                    End If
                    _Legende.WmsLegendenList = wmsList
                    _Legende.ParentLayerName = Name
                    _Legende.ParentLayerTitle = Title
                End If
                Return _Legende
            End Get
        End Property

        Private Function GetStringValueFromXml(elementName As String, xmlElement As XElement) As String
            ' Returns Nothing when the element is missing; otherwise returns its text content.
            If GetElementFromXml(elementName, xmlElement) Is Nothing Then Return Nothing
            Return GetElementFromXml(elementName, xmlElement).Value
        End Function

        Private Function GetElementFromXml(elementName As String, xmlElement As XElement) As XElement
            If xmlElement Is Nothing Then Return Nothing
            ' "Title" gives "./NSM:Title", which matches only a direct child in the registered
            ' namespace; XPathSelectElement returns the first match.
            Dim xPath = String.Format("./{0}:{1}", NamespaceKey, elementName)
            Return xmlElement.XPathSelectElement(xPath, NamespaceManager)
        End Function

    End Class
End Namespace
