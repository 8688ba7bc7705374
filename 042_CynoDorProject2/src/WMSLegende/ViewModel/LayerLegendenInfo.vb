' Bundles a parent layer's name and title with the layers carrying its legends.
Namespace WMSLegende.ViewModel
    Public Class LayerLegendenInfo
        Inherits SharedUI.ViewModel.ViewModelBase
        Public Property ParentLayerName As String
        Public Property ParentLayerTitle As String
        Public Property WmsLegendenList As List(Of WmsCapabilitiesLayer)
    End Class


End Namespace
