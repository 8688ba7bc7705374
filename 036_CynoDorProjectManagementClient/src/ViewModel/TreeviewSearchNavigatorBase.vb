Imports System.Collections.ObjectModel
Imports CynoDor.SharedUI.Contracts
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel

  Public Class TreeviewSearchNavigatorBase(Of TNode As ITreeViewNode)
    Inherits ViewModelBase

    Public Property Strategy As ScanStrategy

    'The collection of items to search in.
    'Either a list of root nodes (in this case, the whole tree will be scanned).
    'or a set of precisely defined items, e.g the matching items of a letter search.
    Private _TreeViewItems As IEnumerable(Of TNode)
    Public Property TreeViewItems As IEnumerable(Of TNode)
      Get
        Return _TreeViewItems
      End Get
      Set(value As IEnumerable(Of TNode))
        _TreeViewItems = value
        ' The snapshot in the dummy root would otherwise keep the old items.
        _DummyRoot = Nothing 'This causes the dummy root node to be recreated, when the DummyRoot property is next requested
      End Set
    End Property


    'The node where the last match was found.
    Private _SelectedNode As TNode
    Public Property SelectedNode As TNode
      Get
        Return _SelectedNode
      End Get
      Set(value As TNode)
        _SelectedNode = value
        MyBase.RaisePropertyChanged(Function() Me.SelectedNode)
      End Set
    End Property

    'Gets a value indicating wether the current <see cref="Strategy"/> will scan collapsed branches of a tree view.
    Protected ReadOnly Property DoScanCollapsedNodes As Boolean
      Get
        ' Any other strategy scans only expanded branches.
        Return Strategy = ScanStrategy.ScanWithLazyLoading OrElse Strategy = ScanStrategy.ScanOnlyLoadedItems
      End Get
    End Property


    Private _DummyRoot As TreeviewDummyRootVI(Of TNode)
    Private ReadOnly Property DummyRoot As TreeviewDummyRootVI(Of TNode)
      Get
        If _DummyRoot Is Nothing Then
          _DummyRoot = New TreeviewDummyRootVI(Of TNode)(Me.TreeViewItems)
        End If
        Return _DummyRoot
      End Get
    End Property

    'Finds the next item that matches the given pattern.
    Protected Sub FindNext(pattern As String, checkingDelegate As TreeViewItemCheckerHandler)
      'Are we at the beginning?
      Dim beginAgain As Boolean = Me.SelectedNode Is Nothing

      ' With no previous match, the search starts at the first root and checks that node itself.
      If beginAgain Then 'Scan from the root item on
        Me.SelectedNode = Me.TreeViewItems.FirstOrDefault
        If Me.SelectedNode Is Nothing Then Exit Sub
      End If

      'Find next child in current subtree
      Dim result = Me.FindNextRecursively(Me.SelectedNode, 0, beginAgain, True, pattern, checkingDelegate)

      'Expand the parent item and flag the found item as selected
      If result IsNot Nothing Then
        ' All ancestors are expanded, so a match deep in a collapsed branch is shown.
        Dim ancestor As ITreeViewNode = result.Parent
        While ancestor IsNot Nothing
          ancestor.IsExpanded = True
          ancestor = ancestor.Parent
        End While
        Me.SelectedNode = CType(result, TNode)
        result.IsSelected = True
      End If
    End Sub

    'Finds the next match, starting from the given node.
    'Child items will be searched first. If there are no more child nodes, the parent node will be scanned.
    'This could end up in a recusrive call to the parent node. Therefore some parameters are given to control
    'recursion.
    '-> startNode: The node where to start the search (checkStartNode=True), or the parent node to be scanned
    'for the next child node.
    '-> startChildIndex if checkStartNode=False, this is the index of the child node of startNode, where to start the next scan.
    '-> checkStartNode If set to True, checks if startNode matches. If set to False, startNode is the parent of the node to be checked.
    '-> searchParent This flag is to avoid returning to the child where the scan came from.
    '-> pattern: The pattern to match.
    '-> checkingDelegate: A delegate that checks an item for a match with the given pattern.
    Private Function FindNextRecursively(startNode As ITreeViewNode, startChildIndex As Integer, checkStartNode As Boolean, scanAbove As Boolean, pattern As String,
                                         checkingDelegate As TreeViewItemCheckerHandler) As ITreeViewNode

      ' Invisible nodes are never returned, but their children are still scanned.
      If checkStartNode AndAlso startNode.IsVisible AndAlso checkingDelegate.Invoke(startNode, pattern) Then Return startNode

      'Allow for lazy loading of treeview items (subnodes will only be loaded when the parent node is expanded)
      If Me.Strategy = ScanStrategy.ScanWithLazyLoading And TypeOf startNode Is TreeViewItemViewModel Then
        Dim vmNode As TreeViewItemViewModel = startNode

        'Expand and then collapse the node to load subitems (without changing the IsExpanded property)
        Dim IsExp As Boolean = vmNode.IsExpanded
        ' Expanding loads the children; the old state is restored straight after, so only the
        ' loading remains.
        If vmNode.HasDummyChild Then vmNode.IsExpanded = True
        vmNode.IsExpanded = IsExp
      End If

      'Start scanning children
      If Me.DoScanCollapsedNodes OrElse startNode.IsExpanded OrElse TypeOf startNode Is TreeviewDummyRootVI(Of TNode) Then
        For i = startChildIndex To startNode.Children.Count - 1
          ' scanAbove is False so a descent never climbs back up and repeats siblings.
          Dim result As ITreeViewNode = Me.FindNextRecursively(startNode.Children(i), 0, True, False, pattern, checkingDelegate)

          If result IsNot Nothing Then Return result
        Next
      End If

      'We iterated through all children and did not find a match -> scan parent
      If startNode.Parent IsNot Nothing And scanAbove Then
        'Start scanning next sibbling items in parent subtree
        Dim IndexOfStartNode As Integer = startNode.Parent.Children.IndexOf(startNode)

        ' Continues with the next sibling after startNode; scanAbove True lets the search climb
        ' further.
        Dim result As ITreeViewNode = Me.FindNextRecursively(startNode.Parent, IndexOfStartNode + 1, False, True, pattern, checkingDelegate)

        If result IsNot Nothing Then Return result

        'RootViewModels have no parent -> scan next root sibbling
      ElseIf Me.DummyRoot.Children.Contains(startNode) And scanAbove Then
        'Start scanning next sibbling items in parent subtree
        Dim IndexOfStartNode As Integer = Me.DummyRoot.Children.IndexOf(startNode)

        Dim result As ITreeViewNode = Me.FindNextRecursively(Me.DummyRoot, IndexOfStartNode + 1, False, True, pattern, checkingDelegate)

        If result IsNot Nothing Then Return result

      End If

      'We arrived at RootViewModel level. -> Start loop within all root nodes. -> In case startNode was not the last sibbling item. -> Rescan from
      'root node level.
      If scanAbove Then
        ' Wraps around to the first root, so a match before the selection, or the selection itself
        ' if it is the only match, can still be found.
        Dim result As ITreeViewNode = Me.FindNextRecursively(Me.DummyRoot, 0, True, False, pattern, checkingDelegate)
        If result IsNot Nothing Then Return result
      End If

      'No match found yet => go down or return to previous level
      Return Nothing
    End Function

  End Class

End Namespace
