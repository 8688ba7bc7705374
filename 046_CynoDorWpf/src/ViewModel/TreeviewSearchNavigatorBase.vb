' Finds the next tree node after the current selection that a caller-supplied delegate accepts,
' walking depth first and wrapping to the start, then expands the node's ancestors and selects it.
' Top-level items are wrapped in a cached dummy root so they can be traversed like siblings, and
' replacing TreeViewItems drops that cache. Strategy decides whether children of collapsed nodes
' are scanned and whether lazy loading is triggered.
Imports System.Collections.Generic

Namespace ViewModel
Public Class TreeviewSearchNavigatorBase(Of TNode As ITreeViewNode)
    Inherits ViewModelBase

#Region "Startswith extension"

    Public Property Strategy As ScanStrategy

    Public Property TreeViewItems As IEnumerable(Of TNode)
        Get
            Return _TreeViewItems
        End Get
        Set(value As IEnumerable(Of TNode))
            _TreeViewItems = value
            _DummyRoot = Nothing
        End Set
    End Property
    Private _TreeViewItems As IEnumerable(Of TNode)

    Public Property SelectedNode As TNode
        Get
            Return _SelectedNode
        End Get
        Set(value As TNode)
            _SelectedNode = value
            RaisePropertyChanged(Function() SelectedNode)
        End Set
    End Property
    Private _SelectedNode As TNode

#End Region

#Region "Find next item (recursively)"

    ''' <summary>
    ''' Only ScanWithLazyLoading and ScanOnlyLoadedItems descend into collapsed nodes; otherwise
    ''' only expanded nodes and the dummy root are searched below.
    ''' </summary>
    Protected ReadOnly Property DoScanCollapsedNodes As Boolean
        Get
            Return Me.Strategy = ScanStrategy.ScanWithLazyLoading OrElse
                   Me.Strategy = ScanStrategy.ScanOnlyLoadedItems
        End Get
    End Property

    Private ReadOnly Property DummyRoot As TreeviewDummyRootVI(Of TNode)
        Get
            If _DummyRoot Is Nothing Then _DummyRoot = New TreeviewDummyRootVI(Of TNode)(Me.TreeViewItems)
            Return _DummyRoot
        End Get
    End Property
    Private _DummyRoot As TreeviewDummyRootVI(Of TNode)

    Protected Sub FindNext(pattern As String, checkingDelegate As TreeViewItemCheckerHandler)
        ' Without a selection, the first top-level item becomes the start and is itself a
        ' candidate; with a selection, the search begins after it. No items means nothing happens.
        Dim noneSelection As Boolean = (SelectedNode Is Nothing)
        If noneSelection Then SelectedNode = TreeViewItems.FirstOrDefault
        If SelectedNode Is Nothing Then Return
        Dim newSelection As ITreeViewNode = FindNextRecursively(SelectedNode, 0, noneSelection, True, pattern, checkingDelegate)
        If newSelection IsNot Nothing Then
            ' All ancestors are expanded, and SelectedNode is not updated here.
            Dim ancestor As ITreeViewNode = newSelection.Parent
            While ancestor IsNot Nothing
                ancestor.IsExpanded = True
                ancestor = ancestor.Parent
            End While
            newSelection.IsSelected = True
        End If
    End Sub

    ''' <summary>
    ''' Order: the start node if allowed, its children from startChildIndex, then (if scanAbove) the
    ''' following siblings via the parent or dummy root, then a pass from the top. Child calls pass
    ''' scanAbove False, so they never climb or wrap. Example: with top-level A, B, C, B selected
    ''' and nothing below B, the climb checks C and then the wrap checks A, B and C.
    ''' </summary>
    Private Function FindNextRecursively(startNode As ITreeViewNode, startChildIndex As Integer, checkStartNode As Boolean, scanAbove As Boolean, pattern As String, checkingDelegate As TreeViewItemCheckerHandler) As ITreeViewNode
        'Prüfen, ob startNode noch ein neues entsprechendes Item enthält
        If checkStartNode AndAlso startNode.IsVisible AndAlso checkingDelegate.Invoke(startNode, pattern) Then
            'Ok, weiterverwenden!
            Return startNode
        End If

        'LazyLoading prüfen
        If Me.Strategy = ScanStrategy.ScanWithLazyLoading And TypeOf startNode Is TreeViewItemViewModel Then
            ' A node with a dummy child is expanded and then set back to its previous state, so
            ' whatever expansion triggers runs while the node's visible state ends unchanged.
            Dim itemVM As TreeViewItemViewModel = TryCast(startNode, TreeViewItemViewModel)
            Dim before As Boolean = itemVM.IsExpanded
            If itemVM.HasDummyChild Then itemVM.IsExpanded = True
            itemVM.IsExpanded = before
        End If

        'Nach unten scannen
        If DoScanCollapsedNodes OrElse startNode.IsExpanded OrElse TypeOf startNode Is TreeviewDummyRootVI(Of TNode) Then
            For i = startChildIndex To startNode.Children.Count - 1
                Dim result As ITreeViewNode = FindNextRecursively(startNode.Children.Item(i), 0, True, False, pattern, checkingDelegate)
                If result IsNot Nothing Then Return result
            Next
        End If

        If startNode.Parent IsNot Nothing And scanAbove Then
            'Nach oben (parent und dessen nachfolger) scannen
            Dim parentIdx As Integer = startNode.Parent.Children.IndexOf(startNode)
            ' checkStartNode is False, so the parent, already passed on the way down, isn't
            ' matched again.
            Dim result As ITreeViewNode = FindNextRecursively(startNode.Parent, parentIdx + 1, False, True, pattern, checkingDelegate)
            If result Is Nothing = False Then Return result

        ElseIf DummyRoot.Children.Contains(startNode) And scanAbove Then
            'Nach oben scannen, bis alle treeviewItems gescannt wurden. Bis hierher kommt man nur wenn man schon unten war.
            Dim rootIdx As Integer = DummyRoot.Children.IndexOf(startNode)
            Dim result As ITreeViewNode = FindNextRecursively(DummyRoot, rootIdx + 1, False, True, pattern, checkingDelegate)
            If result Is Nothing = False Then Return result
        End If

        'Am Ende des Arrays angekommen. Von vorn anfangen, sofern erlaubt
        If scanAbove Then
            ' The dummy root itself is never returned, because its IsVisible is never set here and
            ' stays False.
            Dim result As ITreeViewNode = FindNextRecursively(DummyRoot, 0, True, False, pattern, checkingDelegate)
            If result Is Nothing = False Then Return result
        End If

        Return Nothing
    End Function

#End Region


End Class
End Namespace
