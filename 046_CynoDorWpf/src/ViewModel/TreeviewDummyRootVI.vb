' Parentless root whose children are the top-level tree nodes, so the search can step from one
' top-level node to the next as between siblings. Children is a list built once in the
' constructor.
Namespace ViewModel
Friend Class TreeviewDummyRootVI(Of TNode)
    Implements ITreeViewNode

    Public Sub New(ByVal nodes As IEnumerable(Of TNode))
        Dim col As New ObjectModel.ObservableCollection(Of TNode)
        For Each node As TNode In nodes
            col.Add(node)
        Next
        ' Casting through Object lets the unconstrained TNode be cast to ITreeViewNode; an item
        ' that doesn't implement it throws InvalidCastException.
        _Children = (From c As TNode In col Select DirectCast(DirectCast(c, Object), ITreeViewNode)).ToList
    End Sub

    Public Property IsVisible As Boolean Implements ITreeViewNode.IsVisible

    Public Property IsExpanded As Boolean Implements ITreeViewNode.IsExpanded

    Public Property IsSelected As Boolean Implements ITreeViewNode.IsSelected

    Public ReadOnly Property Parent As ITreeViewNode Implements ITreeViewNode.Parent
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Children As List(Of ITreeViewNode) Implements ITreeViewNode.Children
End Class
End Namespace
