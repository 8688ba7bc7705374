' Adds ordering, child reordering and checkbox multi-selection on top of TreeViewItemViewModel,
' for tree nodes whose subclasses supply a name, alias, order and id. Every insert or move first
' reads the first child's Order, then changes Children, then passes that number to the subclass's
' UpdateChildrenOrder. Each instance subscribes its own PropertyChanged to a handler that turns
' IsChecked changes into either a shift-range selection or a single-item selection, kept in the
' Shared SelectedItems collection. The Shared Items collection holds the roots that the handler
' searches to find the sibling list of the changed item. The selection anchor and the re-entrancy
' guard are also Shared, so they are common to all nodes.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace ViewModel
    Public MustInherit Class BaseTreeViewItem
        Inherits TreeViewItemViewModel

        ''' <summary>
        ''' Shared name made of 100 space characters.
        ''' </summary>
        Public Shared ReadOnly EmptyItemName As String = New String(" "c, 100)

        ''' <summary>
        ''' Root-level nodes of the tree, shared by every instance; GetItemCollection starts its
        ''' search here and falls back to it when a found node has no parent.
        ''' </summary>
        Public Shared Items As New ObservableCollection(Of TreeViewItemViewModel)


        ''' <summary>
        ''' Called after every insert and move, receiving the Order the first child had before the
        ''' change, or -1 if there were no children.
        ''' </summary>
        Public MustOverride Sub UpdateChildrenOrder(Optional ByVal firstOrder As Integer = 1)


        ''' <summary>
        ''' Creates a parentless node that starts with a dummy child, so its children load only on
        ''' first expansion. Both constructors route SaveChanges to Save and subscribe the node's
        ''' own PropertyChanged to the selection handler, so every node takes part in checkbox
        ''' selection.
        ''' </summary>
        Public Sub New()
            MyBase.New(Nothing, True)
            AddHandler Me.SaveChanges, AddressOf Save
            AddHandler PropertyChanged, AddressOf BaseTreeViewItemPropertyChanged
        End Sub

        Public Sub New(ByVal parent As TreeViewItemViewModel, ByVal lazyLoad As Boolean)
            MyBase.New(parent, lazyLoad)
            AddHandler Me.SaveChanges, AddressOf Save
            AddHandler PropertyChanged, AddressOf BaseTreeViewItemPropertyChanged
        End Sub

        ''' <summary>
        ''' Runs on each SaveChanges, which the base class raises when IsSelected or Background
        ''' actually changes; the default does nothing.
        ''' </summary>
        Public Overridable Sub Save()

        End Sub
#Region "Property"
        Public Overridable ReadOnly Property ImgSource As String
            Get
                Return Nothing
            End Get
        End Property

        Public MustOverride Property Order As Integer

        Public MustOverride Property Name As String


        Public MustOverride Property AliasName As String

        Public MustOverride ReadOnly Property Id As Guid

        Public Overridable ReadOnly Property IsEmptyItem As Boolean
            Get
                Return False
            End Get
        End Property


        Public MustOverride ReadOnly Property Hierarchy() As Integer


        ''' <summary>
        ''' Prefers the alias, and an empty or missing AliasName falls back to Name; e.g. Name
        ''' "Orders" with AliasName "" gives "Orders".
        ''' </summary>
        Public Overridable ReadOnly Property ShowName As String
            Get
                If AliasName.IsNullOrEmpty Then
                    Return Name
                End If
                Return AliasName
            End Get
        End Property

#End Region

#Region "MoveChild"
        ''' <summary>
        ''' Index 0 (already first) and -1 (not a child) both give False, so only items from the
        ''' second position on can move up.
        ''' </summary>
        Public Overridable Function CanChildMoveUp(ByVal item As BaseTreeViewItem) As Boolean
            If item.IsNull OrElse Children.IsNull Then Return False
            Return Children.IndexOf(item) >= 1
        End Function
        ''' <summary>
        ''' True only for an index from 0 to Count - 2; with three children, the last one at index 2
        ''' and a missing item at -1 both give False.
        ''' </summary>
        Public Overridable Function CanChildMoveDown(ByVal item As BaseTreeViewItem) As Boolean
            If item.IsNull OrElse Children.IsNull Then Return False
            Dim index As Integer = Children.IndexOf(item)
            Return index >= 0 AndAlso index < Children.Count - 1
        End Function

        ''' <summary>
        ''' Returns -1 for an empty child list; otherwise it casts the first child, so the list must
        ''' not start with the lazy-load dummy, which is not a BaseTreeViewItem.
        ''' </summary>
        Public Overridable ReadOnly Property FirstChildOrder As Integer
            Get
                If Children.IsNotNull AndAlso Children.Count = 0 Then Return -1
                Return CType(Children.First, BaseTreeViewItem).Order
            End Get
        End Property
        ''' <summary>
        ''' The index is read before the check, but MoveChild runs only when CanChildMoveUp passes,
        ''' so a missing item or the first item stays where it is.
        ''' </summary>
        Public Overridable Sub MoveChildUp(ByVal item As BaseTreeViewItem)
            Dim index As Integer = Children.IndexOf(item)
            If CanChildMoveUp(item) Then Me.MoveChild(index, index - 1)
        End Sub
        Public Overridable Sub MoveChildDown(ByVal item As BaseTreeViewItem)
            Dim index As Integer = Children.IndexOf(item)
            If CanChildMoveDown(item) Then Me.MoveChild(index, index + 1)
        End Sub
        Public Overridable Sub MoveChildBefore(ByVal targetItem As BaseTreeViewItem, ByVal item As BaseTreeViewItem)
            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.MoveBefore(targetItem, item)
            UpdateChildrenOrder(firstOrder)
        End Sub
        Public Overridable Sub MoveChildAfter(ByVal targetItem As BaseTreeViewItem, ByVal item As BaseTreeViewItem)
            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.MoveAfter(targetItem, item)
            UpdateChildrenOrder(firstOrder)
        End Sub
        ''' <summary>
        ''' The first child's Order is captured before Move because after moving index 0 elsewhere
        ''' Children.First is a different item; e.g. moving index 0 to 2 among children with Orders
        ''' 1, 2, 3 still passes 1 to UpdateChildrenOrder.
        ''' </summary>
        Public Overridable Sub MoveChild(ByRef oldindex As Integer, ByRef newindex As Integer)
            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.Move(oldindex, newindex)
            UpdateChildrenOrder(firstOrder)
        End Sub

        Public Overridable Sub InsertChildBefore(ByVal targetItem As BaseTreeViewItem, ByVal item As BaseTreeViewItem)
            ' Expanding first lets the IsExpanded setter replace a lazy-load dummy with the loaded
            ' children, so FirstChildOrder and the insert see real items; it also expands every
            ' ancestor.
            Me.IsExpanded = True

            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.InsertBefore(targetItem, item)
            UpdateChildrenOrder(firstOrder)
        End Sub
        Public Overridable Sub InsertChildAfter(ByVal targetItem As BaseTreeViewItem, ByVal item As BaseTreeViewItem)
            Me.IsExpanded = True

            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.InsertAfter(targetItem, item)
            UpdateChildrenOrder(firstOrder)
        End Sub

        ''' <summary>
        ''' Inserting at 0 makes the new item first, so the previous first child's Order is read
        ''' beforehand and used as the starting value instead of the new item's.
        ''' </summary>
        Public Overridable Sub InsertChildFirst(ByVal item As BaseTreeViewItem)
            Me.IsExpanded = True

            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.Insert(0, item)
            UpdateChildrenOrder(firstOrder)
        End Sub

        ''' <summary>
        ''' Appending to a node that has no children passes -1 from FirstChildOrder to
        ''' UpdateChildrenOrder.
        ''' </summary>
        Public Overridable Sub InsertChild(ByVal item As BaseTreeViewItem)
            Me.IsExpanded = True

            Dim firstOrder As Integer = Me.FirstChildOrder
            Children.Add(item)
            UpdateChildrenOrder(firstOrder)
        End Sub

        ''' <summary>
        ''' Unlike the insert and move methods, removal does not call UpdateChildrenOrder, so the
        ''' remaining children keep their Order values.
        ''' </summary>
        Public Overridable Sub RemoveChild(ByVal item As BaseTreeViewItem)
            Children.Remove(item)
        End Sub


#End Region

        ''' <summary>
        ''' Name and Order joined by a space, e.g. "Folder 3".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name & " " & Order
        End Function

        ''' <summary>
        ''' Shared re-entrancy guard: while the handler checks or unchecks other items, their
        ''' PropertyChanged events reach their own copies of the handler, which see this flag and do
        ''' nothing.
        ''' </summary>
        Private Shared _changeSelection As Boolean = False
        ''' <summary>
        ''' Anchor of a shift range. It is set by the last item checked without shift, or by the
        ''' first item clicked with shift when no anchor existed in that sibling list. It is cleared
        ''' when unchecking leaves no checked sibling.
        ''' </summary>
        Private Shared _lastSelectedItem As TreeViewItemViewModel
        ''' <summary>
        ''' Checked items across the whole tree, shared by all nodes and kept in step with IsChecked
        ''' by the handler below.
        ''' </summary>
        Public Shared SelectedItems As New ObservableCollection(Of TreeViewItemViewModel)
        ''' <summary>
        ''' Reacts only to IsChecked. Any exception is swallowed after resetting the shared guard,
        ''' so one failure cannot leave selection handling switched off for every node.
        ''' </summary>
        Private Sub BaseTreeViewItemPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Try
                If Not _changeSelection And TypeOf sender Is TreeViewItemViewModel Then
                    Dim tvi = CType(sender, TreeViewItemViewModel)
                    Select Case e.PropertyName
                        Case "IsChecked"
                            _changeSelection = True
                            ' checked state changed on tree item
                            Dim itemCollection = GetItemCollection(Items, tvi)
                            If itemCollection IsNot Nothing Then
                                ' With shift held and an anchor in the same sibling list, every
                                ' sibling is unchecked and the range between the anchor and the
                                ' clicked item is checked, replacing SelectedItems with that
                                ' range; otherwise the clicked item becomes the new anchor.
                                If (Input.Keyboard.IsKeyDown(Input.Key.LeftShift) Or Input.Keyboard.IsKeyDown(Input.Key.RightShift)) Then
                                    ' we want to modify selection collection
                                    If _lastSelectedItem IsNot Nothing AndAlso itemCollection.Contains(_lastSelectedItem) Then
                                        Dim start = _lastSelectedItem
                                        Dim [end] = tvi
                                        'hack: now lets find a top and bottom
                                        Dim startIndex = GetItemIndex(start, itemCollection)
                                        Dim endIndex = GetItemIndex([end], itemCollection)
                                        ' XOR swap so startIndex holds the smaller value; e.g.
                                        ' start 5, end 2: end = 2 xor 5 = 7, start = 7 xor 5 = 2,
                                        ' end = 7 xor 2 = 5.
                                        If (endIndex < startIndex) Then
                                            endIndex = (endIndex Xor startIndex)
                                            startIndex = (endIndex Xor startIndex)
                                            endIndex = (endIndex Xor startIndex)
                                        End If

                                        ' ok, now we can clean up entire group
                                        For Each itm In itemCollection
                                            itm.IsChecked = False
                                        Next

                                        ' ReturnTrue matches every entry, so all of SelectedItems,
                                        ' including items from other sibling lists, is cleared
                                        ' before the range is added.
                                        SelectedItems.RemoveAll(AddressOf ReturnTrue)

                                        For i = startIndex To endIndex

                                            itemCollection(i).IsChecked = True
                                            SelectedItems.Add(itemCollection(i))
                                        Next
                                        tvi.IsSelected = True
                                    Else
                                        ' this is the first item user clicked on with shift key down
                                        _lastSelectedItem = tvi
                                        If tvi.IsChecked Then SelectedItems.Add(tvi) Else SelectedItems.Remove(tvi)
                                    End If
                                Else
                                    ' shift key is not down
                                    If tvi.IsChecked Then
                                        _lastSelectedItem = tvi
                                        SelectedItems.Add(tvi)
                                    Else
                                        SelectedItems.Remove(tvi)
                                        ' now let's check selection
                                        Dim hasSelectedItem As Boolean = False
                                        ' The loop body only records that at least one checked
                                        ' sibling exists.
                                        For Each tvi1 In itemCollection.Where(Function(testTvi1) testTvi1.IsChecked)
                                            hasSelectedItem = True
                                        Next
                                        If Not hasSelectedItem Then
                                            ' clear last selected item
                                            _lastSelectedItem = Nothing
                                        End If
                                    End If
                                    ' Selecting the clicked node raises SaveChanges if its
                                    ' selection changed, which runs Save.
                                    tvi.IsSelected = True
                                End If
                            End If
                            _changeSelection = False
                    End Select
                End If
            Catch ex As Exception
                _changeSelection = False
            End Try
        End Sub

        ''' <summary>
        ''' Reference search that returns the last matching position; if sp is not in the list, the
        ''' implicit return value stays 0.
        ''' </summary>
        Private Function GetItemIndex(ByVal sp As TreeViewItemViewModel, ByVal itemsList As ObservableCollection(Of TreeViewItemViewModel)) As Integer
            For i As Integer = 0 To itemsList.Count - 1
                If sp Is itemsList(i) Then GetItemIndex = i
            Next
        End Function
        Private Shared Function ReturnTrue(ByVal s As TreeViewItemViewModel) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Depth-first search from observableColl for the list that holds tvi by reference. A hit
        ''' returns the hit's Parent.Children; for a root with no Parent the access throws inside
        ''' the Try, and Items is returned instead. Otherwise each child list is searched, the
        ''' matching one a second time to return its result, and Nothing means tvi is not under
        ''' observableColl.
        ''' </summary>
        Private Function GetItemCollection(ByVal observableColl As ObservableCollection(Of TreeViewItemViewModel), ByVal tvi As TreeViewItemViewModel) As ObservableCollection(Of TreeViewItemViewModel)
            Dim singleItemCollection = From it In observableColl Where it Is tvi Select it
            Dim result = singleItemCollection.ToList
            If result.Count > 0 Then
                Dim singleItem = result(0)
                Try
                    Return singleItem.Parent.Children
                Catch ex As Exception
                    Return Items
                End Try
            Else
                For Each singleItem In From singleItem1 In observableColl Where singleItem1.Children IsNot Nothing Where singleItem1.Children.Count > 0 Where GetItemCollection(singleItem1.Children, tvi) IsNot Nothing
                    Return GetItemCollection(singleItem.Children, tvi)
                Next
            End If
            Return Nothing
        End Function
    End Class
End Namespace
