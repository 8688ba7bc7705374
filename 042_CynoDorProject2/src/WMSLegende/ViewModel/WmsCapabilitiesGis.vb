' Narrows the WMS legend data to the layer names given for a GIS table. GisLegende joins the
' inherited WmsLegende bundles with those names on ParentLayerName, so reading it triggers the
' capabilities download.
Imports System.Collections.ObjectModel
Imports CynoDor.Project2.WMSLegende.ViewModel

Namespace WMSLegende.ViewModel
    Public Class WmsCapabilitiesGis
        Inherits WmsCapabilities

        Private ReadOnly _GisLayerlist As List(Of String)

        Sub New(tablename As String, url As String, gisLayerlist As List(Of String))
            MyBase.New(tablename, url)
            _GisLayerlist = gisLayerlist
        End Sub

        Private _GisLayerlistObser As ObservableCollection(Of String)
        Public ReadOnly Property GisLayerlist As ObservableCollection(Of String)
            Get
                ' Copies the names once, so later changes to the passed list do not show here.
                If _GisLayerlistObser Is Nothing Then
                    _GisLayerlistObser = New ObservableCollection(Of String)
                    For Each item In _GisLayerlist
                        _GisLayerlistObser.Add(item)
                    Next
                End If
                Return _GisLayerlistObser
            End Get
        End Property


        Private _GisLegende As LegendenInfo
        Public ReadOnly Property GisLegende As LegendenInfo
            Get
                If _GisLegende Is Nothing Then
                    If WmsLegende.LayerLegendenInfoList IsNot Nothing Then
                        ' An equality join keeps WmsLegende's order, and a name listed twice
                        ' yields its bundle twice.
                        Dim wmsLegendList = (From wmsli In WmsLegende.LayerLegendenInfoList
                                       Join gisll In GisLayerlist On wmsli.ParentLayerName Equals gisll
                                       Select wmsli).ToList
                        ' With no match, _GisLegende stays Nothing, the property returns Nothing
                        ' and the join reruns on the next read.
                        If wmsLegendList.Count > 0 Then
                            _GisLegende = New LegendenInfo With {.LayerLegendenInfoList = wmsLegendList, .GisTableName = GisTableName}
                        End If
                    End If
                End If
                Return _GisLegende
            End Get
        End Property
    End Class
End Namespace
