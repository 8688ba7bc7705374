' Wraps a set of root nodes in a parentless node whose children are those roots. This lets the
' search navigator walk from one root to the next as if they were siblings under one parent. The
' state flags are plain settable properties.
Imports CynoDor.SharedUI.Contracts

Namespace ViewModel
  Friend Class TreeviewDummyRootVI(Of TNode)
    Implements ITreeViewNode

    Public Property IsVisible As Boolean Implements ITreeViewNode.IsVisible
    Public Property IsExpanded As Boolean Implements ITreeViewNode.IsExpanded
    Public Property IsSelected As Boolean Implements ITreeViewNode.IsSelected

    Public ReadOnly Property Parent As ITreeViewNode Implements ITreeViewNode.Parent
      Get
        Return Nothing
      End Get
    End Property

    Private _Children As List(Of ITreeViewNode)
    Public ReadOnly Property Children As List(Of ITreeViewNode) Implements ITreeViewNode.Children
      Get
        Return Me._Children
      End Get
    End Property

    Public Sub New(nodes As IEnumerable(Of TNode))

      Dim col As New ObjectModel.ObservableCollection(Of TNode)
      For Each node In nodes
        col.Add(node)
      Next

      ' Children is a list copied at construction, so later changes to the source sequence are not
      ' reflected.
      Me._Children = (From c In col Select CType(c, ITreeViewNode)).ToList
    End Sub

  End Class

End Namespace
