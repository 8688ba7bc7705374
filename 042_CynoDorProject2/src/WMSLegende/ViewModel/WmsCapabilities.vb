' Fetches a WMS GetCapabilities document for a base URL and turns its layer tree into legend data
' for one GIS table. Every value is loaded lazily and cached. Reading RootLayers triggers the HTTP
' request through CapabilitiesXml, which also builds the namespace manager that RootLayers and all
' layer objects share for prefixed XPath. LayerList flattens the tree, and WmsLegende keeps every
' layer bundle that holds at least one legend entry.
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports CynoDor.Project2.WMSLegende.ViewModel

Namespace WMSLegende.ViewModel
    Public Class WmsCapabilities
        Inherits SharedUI.ViewModel.ViewModelBase
        Public Property GisTableName As String

        Sub New(lgisTable As String, url As String)
            _url = url
            GisTableName = lgisTable
        End Sub

        Private _url As String

        Private ReadOnly Property Url As String
            Get
                Return _url
            End Get
        End Property

        Private ReadOnly Property CapabilitiesUrl As String
            Get
                Dim capUri As String
                ' A URL that already has a query string gets "&", any other gets "?"; for example
                ' "...wms?map=x" becomes "...wms?map=x&SERVICE=WMS&REQUEST=GetCapabilities".
                If (Url.Contains("?")) Then
                    capUri = "&"
                Else
                    capUri = "?"
                End If

                capUri = Url & capUri & "SERVICE=WMS&REQUEST=GetCapabilities"
                Return capUri
            End Get
        End Property

        Private _CapabilitiesXml As System.Xml.Linq.XDocument
        Private ReadOnly Property CapabilitiesXml As System.Xml.Linq.XDocument
            Get
                ' Downloads and parses only once. A failing request or unparsable response throws
                ' out of the getter and leaves the cache empty, so the next read tries again.
                If _CapabilitiesXml Is Nothing Then
                    Dim requestObject = WebRequest.Create(CapabilitiesUrl)
                    Dim capabilitiesAsXmlDocument = New XmlDocument
                    Using response = requestObject.GetResponse
                        Using fromServer = response.GetResponseStream
                            capabilitiesAsXmlDocument.Load(fromServer)
                        End Using
                    End Using

                    Dim ltable = capabilitiesAsXmlDocument.NameTable
                    _NamespaceManager = New XmlNamespaceManager(ltable)
                    ' WMS elements are unprefixed but namespaced, so the root's default namespace
                    ' is registered under NSM to let XPath address them.
                    NamespaceManager.AddNamespace(NamespaceKey, capabilitiesAsXmlDocument.DocumentElement.NamespaceURI)

                    Using xmlnodereader = New XmlNodeReader(capabilitiesAsXmlDocument)
                        _CapabilitiesXml = XDocument.Load(xmlnodereader)
                    End Using

                End If
                Return _CapabilitiesXml
            End Get
        End Property

        Private Const NamespaceKey As String = "NSM"
        Private _NamespaceManager As XmlNamespaceManager

        Private ReadOnly Property NamespaceManager As XmlNamespaceManager
            Get
                Return _NamespaceManager
            End Get
        End Property

        Private _RootLayers As List(Of WmsCapabilitiesLayer)
        Public ReadOnly Property RootLayers As List(Of WmsCapabilitiesLayer)
            Get
                If _RootLayers Is Nothing Then
                    _RootLayers = New List(Of WmsCapabilitiesLayer)
                    Dim xPath = String.Format("./{0}:Capability", NamespaceKey)

                    ' CapabilitiesXml is evaluated before the NamespaceManager argument, so the
                    ' manager exists by the time it is passed.
                    Dim capaElement = CapabilitiesXml.Root.XPathSelectElement(xPath, NamespaceManager)
                    ' Without a Capability element the empty list is returned and stays cached.
                    If capaElement Is Nothing Then Return _RootLayers

                    xPath = String.Format("./{0}:Layer", NamespaceKey)
                    ' Each direct Layer child of Capability becomes a root layer with no parent;
                    ' deeper layers are built lazily by each layer's ChildLayer.
                    Dim toRetList = From xlayer In capaElement.XPathSelectElements(xPath, NamespaceManager) _
                                     Where xlayer.XPathSelectElements(xPath, NamespaceManager) IsNot Nothing Select New WmsCapabilitiesLayer(xlayer, Nothing, NamespaceKey, NamespaceManager)
                    _RootLayers = toRetList.ToList
                End If

                Return _RootLayers
            End Get
        End Property
        Private _Layerlist As List(Of WmsCapabilitiesLayer)
        Private ReadOnly Property LayerList As List(Of WmsCapabilitiesLayer)
            Get
                If _Layerlist Is Nothing Then
                    _Layerlist = New List(Of WmsCapabilitiesLayer)
                    ' Descendants are added before their root, giving post-order: root R with
                    ' children A (holding A1, A2) and B yields A1, A2, A, B, R.
                    For Each layer In RootLayers
                        AddChildLayers(layer, _Layerlist)
                        _Layerlist.Add(layer)
                    Next
                End If
                Return _Layerlist
            End Get
        End Property
        Private _WmsLegende As LegendenInfo
        Public ReadOnly Property WmsLegende As LegendenInfo
            Get
                If _WmsLegende Is Nothing Then
                    _WmsLegende = New LegendenInfo
                    Dim parent = (From lList In LayerList Where lList.LegendenU IsNot Nothing).ToList
                    ' Each bundle already contains its descendants' legends, so entries repeat
                    ' across levels: if only A1 has a legend URL, the bundles of A1, A and R all
                    ' list A1.
                    Dim WmsLayerLegende = (From lList In LayerList Where lList.LegendenU IsNot Nothing AndAlso lList.LegendenU.WmsLegendenList IsNot Nothing AndAlso lList.LegendenU.WmsLegendenList.Count > 0 Select lList.LegendenU).ToList
                    _WmsLegende.LayerLegendenInfoList = WmsLayerLegende
                    _WmsLegende.GisTableName = GisTableName
                End If
                Return _WmsLegende
            End Get
        End Property


        Private Sub AddChildLayers(sourceLayer As WmsCapabilitiesLayer, ByRef layerlist As List(Of WmsCapabilitiesLayer))

            For Each child In sourceLayer.ChildLayer
                AddChildLayers(child, layerlist)
            Next

            layerlist.AddRange(sourceLayer.ChildLayer)

        End Sub

    End Class
End Namespace
