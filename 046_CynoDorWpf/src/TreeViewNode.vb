' Wraps a WPF TreeViewItem in the ITreeViewNode interface. Every member reads or writes the
' wrapped Node, so Node must be set before any other member is used. Parent and Children build new
' wrappers on each call, so two calls never return the same wrapper object.
Imports System.Windows

Public Class TreeViewNode
    Implements ViewModel.ITreeViewNode


    Private _Node As System.Windows.Controls.TreeViewItem

    Public Property Node() As System.Windows.Controls.TreeViewItem
        Get
            Return _Node
        End Get
        Set(ByVal value As System.Windows.Controls.TreeViewItem)
            _Node = value
        End Set
    End Property

    Public Property IsVisible As Boolean Implements CynoDor.Wpf.ViewModel.ITreeViewNode.IsVisible
        Get
            ' UIElement.IsVisible also depends on ancestors and on the item being displayed, so
            ' after setting True this can still read False.
            Return Node.IsVisible
        End Get
        Set(value As Boolean)
            If (value = True) Then
                Node.Visibility = Visibility.Visible
            Else
                ' Collapsed rather than Hidden, so a hidden item takes up no space in the tree.
                Node.Visibility = Visibility.Collapsed
            End If
        End Set
    End Property

    Public Property IsExpanded As Boolean Implements CynoDor.Wpf.ViewModel.ITreeViewNode.IsExpanded
        Get
            Return Node.IsExpanded
        End Get
        Set(Value As Boolean)
            Node.IsExpanded = Value
        End Set
    End Property

    Public Property IsSelected As Boolean Implements CynoDor.Wpf.ViewModel.ITreeViewNode.IsSelected
        Get
            Return Node.IsSelected
        End Get
        Set(value As Boolean)
            Node.IsSelected = value
        End Set
    End Property

    Public ReadOnly Property Parent As CynoDor.Wpf.ViewModel.ITreeViewNode Implements CynoDor.Wpf.ViewModel.ITreeViewNode.Parent
        Get
            ' For a top-level item the logical parent is the TreeView itself, not a TreeViewItem,
            ' so the result is Nothing.
            Dim parentItem = TryCast(Node.Parent, System.Windows.Controls.TreeViewItem)
            If parentItem Is Nothing Then Return Nothing
            Return New TreeViewNode() With {.Node = parentItem}
        End Get
    End Property

    Public ReadOnly Property Children As List(Of ViewModel.ITreeViewNode) Implements CynoDor.Wpf.ViewModel.ITreeViewNode.Children
        Get
            ' Treats every entry of Items as a TreeViewItem, builds a new list on each call, and
            ' returns an empty list when the item has no children.
            Return Node.Items.Cast(Of Object).Select(Function(i) New TreeViewNode() With {.Node = i}).Select(Function(i) CType(i, CynoDor.Wpf.ViewModel.ITreeViewNode)).ToList()
        End Get
    End Property
End Class
