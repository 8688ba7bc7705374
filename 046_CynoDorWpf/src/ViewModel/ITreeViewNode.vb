Namespace ViewModel
''' <summary>
''' A node the tree search navigators can walk: its state, its parent and its children.
''' </summary>
Public Interface ITreeViewNode
    Property IsVisible As Boolean
    Property IsExpanded As Boolean
    Property IsSelected As Boolean
    ReadOnly Property Parent As ITreeViewNode
    ReadOnly Property Children As List(Of ITreeViewNode)
End Interface

''' <summary>
''' Decides whether a node matches the search pattern.
''' </summary>
Public Delegate Function TreeViewItemCheckerHandler(node As ITreeViewNode, pattern As String) As Boolean

''' <summary>
''' Which nodes the search navigators look at.
''' </summary>
Public Enum ScanStrategy
    ScanOnlyVisibleItems
    ScanOnlyLoadedItems
    ScanWithLazyLoading
End Enum
End Namespace
