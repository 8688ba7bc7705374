' Serves as the abstract base for nodes of a checkable tree, combining ordered child editing with
' shared multi-selection state. Each reorder or insert first reads the Order of the current first
' child, then changes Children, then hands that value to the subclass's UpdateChildrenOrder. Check
' changes arrive through the inherited PropertyChanged event. The handler finds the sibling list
' holding the item by searching the shared root Items, applies plain or Shift-click range
' checking, and mirrors the result in SelectedItems. The static fields are shared by every node,
' so the anchor and the re-entrancy flag span the whole tree.
Imports System.Windows.Input
Imports CynoDor.SharedUI.ViewModel
Namespace ViewModel
Public MustInherit Class BaseTreeViewItem
	Inherits TreeViewItemViewModel
	Public Shared ReadOnly EmptyItemName As String = New String(CType(" ", Char), 100)
	''' <summary>
	''' Anchor for Shift-click ranges. It is set by a plain check or by a Shift-click that has no
	''' usable anchor, and cleared when a plain uncheck leaves nothing checked in its list.
	''' </summary>
	Shared _lastSelectedItem As TreeViewItemViewModel
	''' <summary>
	''' Set while the handler changes IsChecked on other nodes, so that their own PropertyChanged
	''' handlers skip those changes instead of recursing.
	''' </summary>
	Shared _changeSelection As Boolean = False
	Public Shared SelectedItems As New ObjectModel.ObservableCollection(Of TreeViewItemViewModel)

	Public Sub New()
		' Root-level node: it has no parent and lazy loading is enabled.
		MyBase.New(Nothing, True)
	End Sub

	Public Sub New(parent As TreeViewItemViewModel, lazyLoad As Boolean)
		MyBase.New(parent, lazyLoad)
	End Sub

	Public Overridable Sub Save() Handles MyBase.SaveChanges
	End Sub


	Public Overridable ReadOnly Property ImgSource As String
		Get
			Return Nothing
		End Get
	End Property

	Public Overridable ReadOnly Property IsEmptyItem As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overridable ReadOnly Property ShowName As String
		Get
			If AliasName.IsNullOrEmpty() Then
				Return Name
			Else
				Return AliasName
			End If
		End Get
	End Property

	Public Overridable Function CanChildMoveUp(item As BaseTreeViewItem) As Boolean
		If item.IsNull OrElse Children.IsNull() Then Return False
		' IndexOf returns -1 for an item that is not among the children, so only items at index 1
		' or later can move up.
		Return (Children.IndexOf(item) >= 1)
	End Function

	Public Overridable Function CanChildMoveDown(item As BaseTreeViewItem) As Boolean
		If item.IsNull OrElse Children.IsNull() Then Return False
		Dim index As Integer = Children.IndexOf(item)
		' With three children, index 2 gives 2 < 2, which is false. A missing item gives -1 and
		' also fails.
		Return (index >= 0 AndAlso index < Children.Count - 1)
	End Function

	Public Overridable ReadOnly Property FirstChildOrder As Integer
		Get

			' An empty child list yields -1, which the insert methods then pass on to
			' UpdateChildrenOrder.
			If Children.IsNotNull AndAlso Children.Count = 0 Then
				Return -1
			Else
				Return DirectCast(Children.First, BaseTreeViewItem).Order

			End If
		End Get
	End Property


	Public Overridable Sub MoveChildUp(item As BaseTreeViewItem)
		' The index is read before the check. When the item is absent it is -1, but CanChildMoveUp
		' rejects it, so MoveChild is not reached.
		Dim oldIndex As Integer = Children.IndexOf(item)

		If CanChildMoveUp(item) Then
			MoveChild(oldIndex, oldIndex - 1)
		End If
	End Sub

	Public Overridable Sub MoveChildDown(item As BaseTreeViewItem)
		Dim oldIndex As Integer = Children.IndexOf(item)
		If CanChildMoveDown(item) Then
			MoveChild(oldIndex, oldIndex + 1)
		End If
	End Sub

	Public Overridable Sub MoveChildBefore(targetItem As BaseTreeViewItem, item As BaseTreeViewItem)
		Dim order As Integer = FirstChildOrder
		Children.MoveBefore(targetItem, item)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub MoveChildAfter(targetItem As BaseTreeViewItem, item As BaseTreeViewItem)
		Dim order As Integer = FirstChildOrder
		Children.MoveAfter(targetItem, item)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub MoveChild(ByRef oldindex As Integer, ByRef newindex As Integer)
		' Captured before the move. If children with orders 5, 6, 7 become 7, 5, 6, the value
		' passed on is still 5, the first order before the change.
		Dim order As Integer = FirstChildOrder
		Children.Move(oldindex, newindex)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub InsertChildBefore(targetItem As BaseTreeViewItem, item As BaseTreeViewItem)
		' Expands this node before the child is added.
		IsExpanded = True
		Dim order As Integer = FirstChildOrder
		Children.InsertBefore(targetItem, item)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub InsertChildAfter(targetItem As BaseTreeViewItem, item As BaseTreeViewItem)
		IsExpanded = True
		Dim order As Integer = FirstChildOrder
		Children.InsertAfter(targetItem, item)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub InsertChildFirst(item As BaseTreeViewItem)
		IsExpanded = True
		Dim order As Integer = FirstChildOrder
		Children.Insert(0, item)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub InsertChild(item As BaseTreeViewItem)
		IsExpanded = True
		Dim order As Integer = FirstChildOrder
		Children.Add(item)
		UpdateChildrenOrder(order)
	End Sub

	Public Overridable Sub RemoveChild(item As BaseTreeViewItem)
		' Removal does not call UpdateChildrenOrder, so the remaining siblings keep their Order
		' values.
		Children.Remove(item)
	End Sub

	Public Overrides Function ToString() As String
		Return Name & " " & Order
	End Function

	Private Sub BaseTreeViewItemPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles MyBase.PropertyChanged

		Try

			If Not _changeSelection And TypeOf sender Is TreeViewItemViewModel Then
				Dim tvi As TreeViewItemViewModel = CType(sender, TreeViewItemViewModel)

				' Only IsChecked changes drive selection. The flag is raised before any other node
				' is touched.
				If e.PropertyName = "IsChecked" Then
					_changeSelection = True
					Dim itemList As ObjectModel.ObservableCollection(Of TreeViewItemViewModel) = GetItemCollection(Items, tvi)
					If itemList IsNot Nothing Then
						If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
							'Shift+Click going on here
							If _lastSelectedItem IsNot Nothing AndAlso itemList.Contains(_lastSelectedItem) Then
								Dim startTvi As TreeViewItemViewModel = _lastSelectedItem
								Dim stopTvi As TreeViewItemViewModel = tvi
								Dim startIndex As Integer = GetItemIndex(startTvi, itemList)
								Dim stopIndex As Integer = GetItemIndex(stopTvi, itemList)
								If stopIndex < startIndex Then
									' The XOR swap puts the smaller index first. With start 4 and
									' stop 1, stop becomes 5, start becomes 1 and stop becomes 4,
									' so the loop runs from 1 to 4.
									stopIndex = stopIndex Xor startIndex
									startIndex = stopIndex Xor startIndex
									stopIndex = stopIndex Xor startIndex
								End If

								' Every item in this list is unchecked and SelectedItems is
								' emptied before the range between the anchor and the clicked item
								' is checked and added.
								For Each s As TreeViewItemViewModel In itemList
									s.IsChecked = False
								Next
								' ReturnTrue accepts every entry, so this removal also takes
								' entries that belong to other lists.
								SelectedItems.RemoveAll(AddressOf ReturnTrue)

								For ii As Integer = startIndex To stopIndex
									itemList(ii).IsChecked = True
									SelectedItems.Add(itemList(ii))
								Next
								tvi.IsSelected = True

							Else
								' With no anchor yet (or one in another list), a shift-click records
								' this item as the start of the next range.
								_lastSelectedItem = tvi
								If tvi.IsChecked Then SelectedItems.Add(tvi) Else SelectedItems.Remove(tvi)
							End If


						Else
							'No shift key

							If tvi.IsChecked Then
								_lastSelectedItem = tvi
								SelectedItems.Add(tvi)
							Else
								SelectedItems.Remove(tvi)

								' Scans the list for any item that is still checked. If none
								' remain, the anchor is dropped so the next Shift-click starts
								' fresh.
								Dim textForCheckedItem As Boolean = False
								For Each testTvi1 In From testTvi In itemList Where testTvi.IsChecked = True
									textForCheckedItem = True
								Next
								If Not textForCheckedItem Then
									_lastSelectedItem = Nothing
								End If
							End If
							tvi.IsSelected = True
						End If

					End If

					_changeSelection = False

				End If
			End If

		Catch ex As Exception
			' Resets the flag so that one failure does not cause every later check change to be
			' ignored.
			_changeSelection = False
		End Try

	End Sub

	''' <summary>
	''' Compares by reference and keeps the last match. An item that is not in the list leaves the
	''' default of 0.
	''' </summary>
	Private Function GetItemIndex(sp As TreeViewItemViewModel, itemsList As ObjectModel.ObservableCollection(Of TreeViewItemViewModel)) As Integer
		Dim index As Integer
		For ctr As Integer = 0 To itemsList.Count - 1
			If sp Is itemsList(ctr) Then
				index = ctr
			End If
		Next
		Return index
	End Function

	Private Shared Function ReturnTrue(s As TreeViewItemViewModel) As Boolean
		Return True
	End Function

	Private Function GetItemCollection(observableColl As ObjectModel.ObservableCollection(Of TreeViewItemViewModel), tvi As TreeViewItemViewModel) As ObjectModel.ObservableCollection(Of TreeViewItemViewModel)


		' Looks for the item directly in this collection. If it is present, the list to use is its
		' parent's children.
		Dim itemList = (From singleItem In observableColl Where singleItem Is tvi Select singleItem).ToList

		If itemList.Count > 0 Then
			Dim firstItem As TreeViewItemViewModel = itemList(0)
			Try
				Return firstItem.Parent.Children
			Catch ex As Exception
				' A node without a Parent throws when .Children is read here, and the shared root
				' Items is used instead.
				Return Items
			End Try

		Else
			' Otherwise searches depth-first through non-empty child collections and returns the
			' first subtree that contains the item. Nothing means the item is not in the tree.
			For Each singleItem1 In From singleItem In observableColl Where singleItem.Children IsNot Nothing Where singleItem.Children.Count > 0 Where GetItemCollection(singleItem.Children, tvi) IsNot Nothing
				Return GetItemCollection(singleItem1.Children, tvi)
			Next
		End If
		Return Nothing

	End Function

	''' <summary>
	''' Root collection of the tree, shared by all nodes, from which GetItemCollection starts its
	''' search.
	''' </summary>
	Public Shared Items As New ObjectModel.ObservableCollection(Of TreeViewItemViewModel)
	''' <summary>
	''' Receives the first child's Order from before a move or insert, or -1 when there were no
	''' children.
	''' </summary>
	Public MustOverride Sub UpdateChildrenOrder(Optional ByVal firstOrder As Integer = 1)

	Public MustOverride Property Order As Integer
	Public MustOverride Property Name As String
	Public MustOverride Property AliasName As String
	Public MustOverride ReadOnly Property Id As Guid
	Public MustOverride ReadOnly Property Hierarchy As Integer


End Class


End Namespace
