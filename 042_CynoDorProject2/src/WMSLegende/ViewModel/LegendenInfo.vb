' Groups the per-layer legend bundles gathered for one GIS table name.
Namespace WMSLegende.ViewModel
    Public Class LegendenInfo
        Inherits SharedUI.ViewModel.ViewModelBase
        Public Property GisTableName As String
        Public Property LayerLegendenInfoList As List(Of LayerLegendenInfo)
    End Class
End Namespace
