' Each item exposes a read-only Key of the generic type TKey.
Namespace Collections

    Public Interface IKeyObservableCollectionItem(Of TKey)
#Region "Properties"
        ReadOnly Property Key As TKey
#End Region
    End Interface

End Namespace
