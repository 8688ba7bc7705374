' Base view model for a two-pane window in which tree items are moved between a source list and a
' target list. Moves start from the move commands, which act on the selected item, or from a drag
' and drop. Both paths go through the same "AndRefresh" methods: first the overridable move hook
' runs, then DataChanged is set, then each side is refreshed with an item to select. The move,
' refresh and save hooks are empty here, so a subclass supplies the actual data work. Each side
' gets a sorted default collection view and its own letter navigator for keyboard search.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CynoDor.Shared
Imports CynoDor.Wpf.Annotations
Imports CynoDor.Wpf.DragDrop
Imports CynoDor.Wpf.ViewModel
Namespace Windows.ViewModel
Public Class AssignmentWindowVM
	Inherits ViewModelBase
	Implements IDropTarget
	Public Property DataChanged As Boolean
	''' <summary>
	''' Property names to sort by, ascending, with the first name as the primary key. They are read
	''' when SourceData or TargetData is assigned, so they must be set before that.
	''' </summary>
	Public Property SourceOrder As IEnumerable(Of String) = {"Hierarchy", "Name"}
	Public Property TargetOrder As IEnumerable(Of String) = {"Hierarchy", "Name"}

	Private _icon As String

	Public Property Icon As String
		Get
			Return _icon
		End Get
		Set(value As String)
			_icon = value
			RaisePropertyChanged("Icon")
		End Set
	End Property

	Private _titleText As String

	Public Property TitleText As String
		Get
			Return _titleText
		End Get
		Set(value As String)
			_titleText = value
			RaisePropertyChanged("TitleText")
		End Set
	End Property

	Private _groupText As String

	Public Property GroupText As String
		Get
			Return _groupText
		End Get
		Set(value As String)
			_groupText = value
			RaisePropertyChanged("GroupText")
		End Set
	End Property

	''' <summary>
	''' Backs DescriptionText despite its name.
	''' </summary>
	Private _headerText As String

	Public Property DescriptionText As String
		Get
			Return _headerText
		End Get
		Set(value As String)
			_headerText = value
			RaisePropertyChanged("DescriptionText")
		End Set
	End Property

	Private _sourceHeaderText As String

	Public Property SourceHeaderText As String
		Get
			Return _sourceHeaderText
		End Get
		Set(value As String)
			_sourceHeaderText = value
			RaisePropertyChanged("SourceHeaderText")
		End Set
	End Property

	Private _targetHeaderText As String

	Public Property TargetHeaderText As String
		Get
			Return _targetHeaderText
		End Get
		Set(value As String)
			_targetHeaderText = value
			RaisePropertyChanged("TargetHeaderText")
		End Set
	End Property

	''' <summary>
	''' Obtained from CollectionViewSource.GetDefaultView, so the sort order applies to every
	''' binding that uses the default view of the same collection.
	''' </summary>
	Protected _sourceDataView As CollectionView
	Protected _sourceData As ObservableCollection(Of BaseTreeViewItem)

	Public Property SourceData As ObservableCollection(Of BaseTreeViewItem)
		Get
			Return _sourceData
		End Get
		Set(value As ObservableCollection(Of BaseTreeViewItem))
			_sourceData = value
			' A null collection clears the view, and the navigator keeps whatever items it had
			' before.
			If _sourceData.IsNull Then
				_sourceDataView = Nothing
			Else
				_sourceDataView = CollectionViewSource.GetDefaultView(_sourceData)
				AddCollectionViewSortDescriptions(_sourceDataView, SourceOrder)
				' The navigator now scans the raw collection. This replaces the wrapped view it
				' may have been given when it was first created.
				LetterNavigator.TreeViewItems = _sourceData
			End If
			RaisePropertyChanged("SourceData")
		End Set
	End Property

	Protected _targetDataView As CollectionView
	Protected _targetData As ObservableCollection(Of BaseTreeViewItem)

	Public Property TargetData As ObservableCollection(Of BaseTreeViewItem)
		Get
			Return _targetData
		End Get
		Set(value As ObservableCollection(Of BaseTreeViewItem))
			_targetData = value
			If _targetData.IsNull Then
				_targetDataView = Nothing
			Else
				_targetDataView = CollectionViewSource.GetDefaultView(_targetData)
				AddCollectionViewSortDescriptions(_targetDataView, TargetOrder)
				TargetLetterNavigator.TreeViewItems = _targetData
			End If
			RaisePropertyChanged("TargetData")
		End Set
	End Property

	Private _selectedSourceItem As TreeViewItemViewModel

	Public Property SelectedSourceItem As TreeViewItemViewModel
		Get
			Return _selectedSourceItem
		End Get
		Set(value As TreeViewItemViewModel)
			_selectedSourceItem = value
			' Top-level and sub selections share one navigator, so whichever was set last becomes
			' its current node.
			LetterNavigator.SelectedNode = value
			RaisePropertyChanged("SelectedSourceItem")
		End Set
	End Property

	Private _selectedSubSourceItem As TreeViewItemViewModel

	Public Overridable Property SelectedSubSourceItem As TreeViewItemViewModel
		Get
			Return _selectedSubSourceItem
		End Get
		Set(value As TreeViewItemViewModel)
			_selectedSubSourceItem = value
			LetterNavigator.SelectedNode = value
			RaisePropertyChanged("SelectedSubSourceItem")
		End Set
	End Property

	Private _selectedTargetItem As TreeViewItemViewModel

	Public Property SelectedTargetItem As TreeViewItemViewModel
		Get
			Return _selectedTargetItem
		End Get
		Set(value As TreeViewItemViewModel)
			_selectedTargetItem = value
			TargetLetterNavigator.SelectedNode = value
			RaisePropertyChanged("SelectedTargetItem")
		End Set
	End Property

	Private _selectedsubTargetItem As TreeViewItemViewModel

	Public Overridable Property SelectedsubTargetItem As TreeViewItemViewModel
		Get
			Return _selectedsubTargetItem
		End Get
		Set(value As TreeViewItemViewModel)
			_selectedsubTargetItem = value
			TargetLetterNavigator.SelectedNode = value
			RaisePropertyChanged("SelectedsubTargetItem")
		End Set
	End Property

	Private _loadingVisibility As Visibility

	Public Property LoadingVisibility As Visibility
		Get
			Return _loadingVisibility
		End Get
		Set(value As Visibility)
			_loadingVisibility = value
			RaisePropertyChanged("LoadingVisibility")
		End Set
	End Property

	''' <summary>
	''' Re-raises the LoadingVisibility notification without changing the value, for callers that
	''' need bindings to re-read it.
	''' </summary>
	Public Sub ChangeOfProperty()
		RaisePropertyChanged("LoadingVisibility")
	End Sub

	Private _moveSelectedSourceToTargetCommand As ICommand

	Public ReadOnly Property MoveSelectedSourceToTargetCommand As ICommand 
		Get
			If _moveSelectedSourceToTargetCommand.IsNull Then
				' Created once on first read. Its enabled state comes from the overridable Can-
				' function, so subclasses can tighten it.
				_moveSelectedSourceToTargetCommand = New ViewModelCommand(Of AssignmentWindowVM)(Me, Function() CanMoveSelectedSourceToTargetCommand(), Sub() ExecuteMoveSelectedSourceToTargetCommand())
			End If
			Return _moveSelectedSourceToTargetCommand
		End Get
	End Property

	Private _moveSelectedTargetToSourceCommand As ICommand

	Public ReadOnly Property MoveSelectedTargetToSourceCommand As ICommand 
		Get
			If _moveSelectedTargetToSourceCommand.IsNull Then
				_moveSelectedTargetToSourceCommand = New ViewModelCommand(Of AssignmentWindowVM)(Me, Function() CanMoveSelectedTargetToSourceCommand(), Sub() ExecuteMoveSelectedTargetToSourceCommand())
			End If
			Return _moveSelectedTargetToSourceCommand
		End Get
	End Property

	Private _okCommand As ICommand

	Public ReadOnly Property OkCommand As ICommand 
		Get
			If _okCommand.IsNull Then
				' OK is enabled only while a target item is selected, and it hands that item's
				' top-level item to SaveCollection.
				_okCommand = New ViewModelCommand(Of AssignmentWindowVM)(Me, Function() SelectedTargetItem IsNot Nothing, Sub() ExecuteSaveCollection())
			End If
			Return _okCommand
		End Get
	End Property

	Private _LetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)

	Public ReadOnly Property LetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
		Get
			' Created on first read. It first wraps the source view, which is Nothing if
			' SourceData is not yet assigned, and the SourceData setter later swaps in the
			' collection itself.
			If _LetterNavigator Is Nothing Then
				_LetterNavigator = New TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
				_LetterNavigator.TreeViewItems = New EnumerableWrapper(Of BaseTreeViewItem)(_sourceDataView)
				_LetterNavigator.Strategy = ScanStrategy.ScanOnlyVisibleItems
				_LetterNavigator.ItemStartsWithFunction = AddressOf CheckNode
			End If
			Return _LetterNavigator
		End Get
	End Property

	Private _TargetLetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)

	Public ReadOnly Property TargetLetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
		Get
			If _TargetLetterNavigator Is Nothing Then
				_TargetLetterNavigator = New TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
				_TargetLetterNavigator.TreeViewItems = New EnumerableWrapper(Of BaseTreeViewItem)(_targetDataView)
				_TargetLetterNavigator.Strategy = ScanStrategy.ScanOnlyVisibleItems
				_TargetLetterNavigator.ItemStartsWithFunction = AddressOf CheckNode
			End If
			Return _TargetLetterNavigator
		End Get
	End Property

	''' <summary>
	''' Matches case-insensitively under the current culture: "Berlin" matches "b". Nodes that are
	''' not BaseTreeViewItem never match.
	''' </summary>
	Private Function CheckNode(node As ITreeViewNode, letter As String) As Boolean
		Dim itm As BaseTreeViewItem = TryCast(node, BaseTreeViewItem)
		Return itm IsNot Nothing AndAlso itm.Name.StartsWith(letter, StringComparison.CurrentCultureIgnoreCase)
	End Function

	Protected Overridable Sub ExecuteMoveSelectedSourceToTargetCommand()
		' A selected child is replaced by its parent, so only whole top-level items move. This
		' goes one level up only.
		Dim itm As BaseTreeViewItem = TryCast(SelectedSourceItem, BaseTreeViewItem)
		If itm IsNot Nothing Then
			Dim p = itm.Parent
			If p.IsNotNull Then
				itm = p
			End If
			MoveSelectedSourceToTargetAndRefresh(itm)
		End If
	End Sub

	Protected Overridable Sub ExecuteSaveCollection()
		Dim itm As BaseTreeViewItem = TryCast(SelectedTargetItem, BaseTreeViewItem)
		If itm IsNot Nothing Then
			Dim p = itm.Parent
			If p.IsNotNull Then
				itm = p
			End If
			SaveCollection(itm)
		End If
	End Sub

	Protected Overridable Sub ExecuteMoveSelectedTargetToSourceCommand()
		Dim itm As BaseTreeViewItem = TryCast(SelectedTargetItem, BaseTreeViewItem)
		If itm IsNot Nothing Then
			Dim p = itm.Parent
			If p.IsNotNull Then
				itm = p
			End If
			MoveSelectedTargetToSourceAndRefresh(itm)
		End If
	End Sub

	Protected Overridable Function CanMoveSelectedSourceToTargetCommand() As Boolean
		Return SelectedSourceItem IsNot Nothing
	End Function

	Protected Overridable Function CanMoveSelectedTargetToSourceCommand() As Boolean
		Return SelectedTargetItem IsNot Nothing
	End Function

	''' <summary>
	''' The source side is refreshed with a neighbour of the moved item as its new selection, while
	''' the target side selects the moved item itself. The neighbour is looked up after the move
	''' hook has run.
	''' </summary>
	Public Overridable Sub MoveSelectedSourceToTargetAndRefresh(itemtoMove As BaseTreeViewItem)
		MoveSelectedSourceToTarget(itemtoMove)
		DataChanged = True
		RefreshSourceData(GetElementBefore(_sourceDataView, itemtoMove))
		RefreshTargetData(itemtoMove)
	End Sub

	Public Overridable Sub MoveSelectedTargetToSourceAndRefresh(itemToMove As BaseTreeViewItem)
		MoveSelectedTargetToSource(itemToMove)
		DataChanged = True
		RefreshSourceData(itemToMove)
		RefreshTargetData(GetElementBefore(_targetDataView, itemToMove))
	End Sub

	''' <summary>
	''' The empty hooks make the base class move, refresh and save nothing. A subclass overrides
	''' them to change the collections.
	''' </summary>
	Protected Overridable Sub MoveSelectedSourceToTarget(itemtoMove As BaseTreeViewItem)
	End Sub

	Protected Overridable Sub MoveSelectedTargetToSource(itemToMove As BaseTreeViewItem)
	End Sub

	Protected Overridable Sub RefreshSourceData(itemToSelect As BaseTreeViewItem)
	End Sub

	Protected Overridable Sub RefreshTargetData(itemToSelect As BaseTreeViewItem)
	End Sub

	Protected Overridable Sub SaveCollection(itemToSelect As BaseTreeViewItem)
	End Sub

	''' <summary>
	''' Picks the item to select once elm leaves its list. The choice is the previous sibling, or
	''' the next one when elm is first. For a view of A, B, C: removing C gives B, and removing A
	''' gives B. A top-level item that is alone or not found gives Nothing, while a child that is
	''' alone falls back to its parent.
	''' </summary>
	Private Function GetElementBefore(list As CollectionView, elm As BaseTreeViewItem) As BaseTreeViewItem
		Dim p = elm.Parent
		' elm must not be Nothing, because its Parent is read before any check.
		If list.IsNull OrElse list.Count = 0 Then
			Return Nothing
		ElseIf p.IsNull Then
			Dim i As Integer = list.IndexOf(elm)
			If list.Count > 1 AndAlso i >= 0 Then
				Return DirectCast(list.GetItemAt(If(i = 0, 1, i - 1)), BaseTreeViewItem)
			Else
				Return Nothing
			End If
		Else
			Dim i As Integer = p.Children.IndexOf(elm)
			If p.Children.Count > 1 AndAlso i >= 0 Then
				Return DirectCast(p.Children(If(i = 0, 1, i - 1)), BaseTreeViewItem)
			Else
				Return DirectCast(p, BaseTreeViewItem)
			End If
		End If
	End Function

	''' <summary>
	''' Each name becomes one ascending SortDescription, added in sequence order. For example
	''' {"Hierarchy", "Name"} sorts by Hierarchy and then by Name. A null view or an empty sequence
	''' adds nothing.
	''' </summary>
	Private Sub AddCollectionViewSortDescriptions(ByRef collView As CollectionView, sorters As IEnumerable(Of String))
		If collView.IsNotNull AndAlso Not sorters.IsNullOrEmpty Then
			For Each s In sorters
				collView.SortDescriptions.Add(New SortDescription(s, ListSortDirection.Ascending))
			Next
		End If
	End Sub

	''' <summary>
	''' Hands off to the default handler only when a BaseTreeViewItem is dragged between two
	''' different collections of the same type. Drags within one list, or between lists of different
	''' types, are not passed on.
	''' </summary>
	Public Overridable Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver
		If TypeOf dropInfo.Data Is BaseTreeViewItem AndAlso dropInfo.DragInfo.SourceCollection IsNot dropInfo.TargetCollection AndAlso dropInfo.DragInfo.SourceCollection.[GetType]() Is dropInfo.TargetCollection.[GetType]() Then
			DragDrop.DragDrop.DefaultDropHandler.DragOver(dropInfo)
		End If
	End Sub

	''' <summary>
	''' Unlike the buttons, a drop ignores the selection and the Can- checks, and uses the dragged
	''' item directly.
	''' </summary>
	Public Overridable Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop
		Dim d = TryCast(dropInfo.Data, BaseTreeViewItem)
		If d.IsNotNull Then
			' Like the buttons, a dropped child moves as its parent.
			Dim p = d.Parent
			If p.IsNotNull Then d = p
			' Direction depends on top-level membership in SourceData only; any other item goes
			' target-to-source.
			If SourceData.IndexOf(d) >= 0 Then
				MoveSelectedSourceToTargetAndRefresh(d)
			Else
				MoveSelectedTargetToSourceAndRefresh(d)
			End If
		End If
	End Sub

	''' <summary>
	''' Key presses are forwarded to the source navigator. FindByTargetLetter does the same for the
	''' target side.
	''' </summary>
	Public Overridable Sub FindByLetter(keyPressed As Key)
		LetterNavigator.FindByLetter(keyPressed)
	End Sub

	Public Overridable Sub FindByTargetLetter(keyPressed As Key)
		TargetLetterNavigator.FindByLetter(keyPressed)
	End Sub
End Class
End Namespace
