Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Windows.Model
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem
Imports CynoDor.SharedUI.Contracts
Imports CynoDor.SharedUI.Tools

Namespace Windows.ViewModel
''' <summary>
''' Continaing the properties used by the views which have a source and a target <see cref="TreeView"></see>
''' </summary>
Public Class AssignmentWindowVM
    Inherits ViewModelBase
    Implements IDropTarget

    ''' <summary>
    ''' Both orders must be in place before SourceData or TargetData is assigned, because the sort
    ''' descriptions are added only in those setters. Changing an order later does not re-sort a
    ''' view that already exists.
    ''' </summary>
    Sub New()
        SourceOrder = New String() {"Hierarchy", "Name"}
        TargetOrder = New String() {"Hierarchy", "Name"}
    End Sub

#Region "public Properties"

    ''' <summary>
    ''' Gets or Sets a boolean value that determines if a data element has been changed
    ''' </summary>
    Public Property DataChanged As Boolean
    ''' <summary>
    ''' Gets or Sets the <see cref="IEnumerable">enumerable</see> of strings that determine the sort of the source collection
    ''' </summary>
    Public Property SourceOrder As IEnumerable(Of String)
    ''' <summary>
    ''' Gets or Sets the <see cref="IEnumerable">enumerable</see> of strings that determine the sort of the target collection
    ''' </summary>
    Public Property TargetOrder As IEnumerable(Of String)

    Private _icon As String
    ''' <summary>
    ''' Gets or Sets the icon
    ''' </summary>
    Public Property Icon() As String
        Get
            Return _icon
        End Get
        Set(ByVal Value As String)
            _icon = Value
            Me.RaisePropertyChanged("Icon")
        End Set
    End Property
    Private _titleText As String
    ''' <summary>
    ''' Gets or Sets the title of the window
    ''' </summary>
    Public Property TitleText() As String
        Get
            Return _titleText
        End Get
        Set(ByVal Value As String)
            _titleText = Value
            Me.RaisePropertyChanged("TitleText")
        End Set
    End Property
    Private _groupText As String
    ''' <summary>
    ''' Gets or Sets the text in the group header
    ''' </summary>
    Public Property GroupText() As String
        Get
            Return _groupText
        End Get
        Set(ByVal Value As String)
            _groupText = Value
            Me.RaisePropertyChanged("GroupText")
        End Set
    End Property
    Private _headerText As String
    ''' <summary>
    ''' Gets or Sets the  description 
    ''' </summary>
    Public Property DescriptionText() As String
        Get
            Return _headerText
        End Get
        Set(ByVal Value As String)
            _headerText = Value
            Me.RaisePropertyChanged("DescriptionText")
        End Set
    End Property
    Private _sourceHeaderText As String
    ''' <summary>
    ''' Gets or Sets the source text in the header
    ''' </summary>
    Public Property SourceHeaderText() As String
        Get
            Return _sourceHeaderText
        End Get
        Set(ByVal Value As String)
            _sourceHeaderText = Value
            Me.RaisePropertyChanged("SourceHeaderText")
        End Set
    End Property
    Private _targetHeaderText As String
    ''' <summary>
    ''' Gets or Sets the target text in the header
    ''' </summary>
    Public Property TargetHeaderText() As String
        Get
            Return _targetHeaderText
        End Get
        Set(ByVal Value As String)
            _targetHeaderText = Value
            Me.RaisePropertyChanged("TargetHeaderText")
        End Set
    End Property

    Protected _sourceDataView As CollectionView
    Protected _sourceData As ObservableCollection(Of BaseTreeViewItem)
    ''' <summary>
    ''' Gets or Sets the source <see cref="Data.CollectionView">collectionv view</see>
    ''' </summary>
    Public Property SourceData() As ObservableCollection(Of BaseTreeViewItem)
        Get
            Return _sourceData
        End Get
        Set(ByVal Value As ObservableCollection(Of BaseTreeViewItem))
            _sourceData = Value
            If _sourceData.IsNull Then
                _sourceDataView = Nothing
            Else
                ' The default view is shared by every binding to the same collection, so the sort
                ' added here is what both trees display.
                _sourceDataView = CollectionViewSource.GetDefaultView(_sourceData)
                AddCollectionViewSortDescriptions(_sourceDataView, SourceOrder)
                ' If the navigator does not exist yet, this first access builds it over the view
                ' just created. After that, its items are the collection itself.
                Me.LetterNavigator.TreeViewItems = _sourceData
            End If

            Me.RaisePropertyChanged("SourceData")
        End Set
    End Property

    Protected _targetDataView As CollectionView
    Protected _targetData As ObservableCollection(Of BaseTreeViewItem)
    ''' <summary>
    ''' Gets or Sets the target <see cref="Data.CollectionView">collectionv view</see>
    ''' </summary>
    Public Property TargetData() As ObservableCollection(Of BaseTreeViewItem)
        Get
            Return _targetData
        End Get
        Set(ByVal Value As ObservableCollection(Of BaseTreeViewItem))
            _targetData = Value
            If _targetData.IsNull Then
                _targetDataView = Nothing
            Else
                _targetDataView = CollectionViewSource.GetDefaultView(_targetData)
                AddCollectionViewSortDescriptions(_targetDataView, TargetOrder)
                Me.TargetLetterNavigator.TreeViewItems = _targetData
            End If

            Me.RaisePropertyChanged("TargetData")
        End Set
    End Property

    Private _selectedSourceItem As TreeViewItemViewModel
    ''' <summary>
    ''' Gets or Sets the selected <see cref="TreeViewItemViewModel">element</see> from the source
    ''' </summary>
    Public Property SelectedSourceItem() As TreeViewItemViewModel
        Get
            Return _selectedSourceItem
        End Get
        Set(ByVal Value As TreeViewItemViewModel)
            _selectedSourceItem = Value
            ' Keeps the source navigator's current node in step with the selection.
            LetterNavigator.SelectedNode = _selectedSourceItem
            Me.RaisePropertyChanged("SelectedSourceItem")
        End Set
    End Property

    Private _selectedSubSourceItem As TreeViewItemViewModel
    ''' <summary>
    ''' Gets or Sets the selected <see cref="TreeViewItemViewModel">sub element</see> from the source
    ''' </summary>
    Public Overridable Property SelectedSubSourceItem() As TreeViewItemViewModel
        Get
            Return _selectedSubSourceItem
        End Get
        Set(ByVal Value As TreeViewItemViewModel)
            _selectedSubSourceItem = Value
            ' This setter and SelectedSourceItem write to the same navigator, so whichever was set
            ' last decides its current node.
            LetterNavigator.SelectedNode = _selectedSubSourceItem
            Me.RaisePropertyChanged("SelectedSubSourceItem")
        End Set
    End Property

    Private _selectedTargetItem As TreeViewItemViewModel
    ''' <summary>
    ''' Gets or Sets the selected <see cref="TreeViewItemViewModel">element</see> from the target
    ''' </summary>
    Public Property SelectedTargetItem() As TreeViewItemViewModel
        Get
            Return _selectedTargetItem
        End Get
        Set(ByVal Value As TreeViewItemViewModel)
            _selectedTargetItem = Value
            TargetLetterNavigator.SelectedNode = _selectedTargetItem
            Me.RaisePropertyChanged("SelectedTargetItem")
        End Set
    End Property


    Private _selectedsubTargetItem As TreeViewItemViewModel
    ''' <summary>
    ''' Gets or Sets the selected <see cref="TreeViewItemViewModel">sub element</see> from the target
    ''' </summary>
    Public Overridable Property SelectedsubTargetItem() As TreeViewItemViewModel
        Get
            Return _selectedsubTargetItem

        End Get
        Set(ByVal Value As TreeViewItemViewModel)
            _selectedsubTargetItem = Value
            TargetLetterNavigator.SelectedNode = _selectedsubTargetItem
            Me.RaisePropertyChanged("SelectedsubTargetItem")
        End Set
    End Property




    Private _loadingVisibility As Visibility
    ''' <summary>
    ''' Gets or Sets the visibility for the loading
    ''' </summary>
    Public Property LoadingVisibility() As Visibility
        Get
            Return _loadingVisibility
        End Get
        Set(ByVal Value As Visibility)
            _loadingVisibility = Value
            Me.RaisePropertyChanged("LoadingVisibility")
        End Set
    End Property

    ''' <summary>
    ''' Raises the notification without changing the value, so bindings read LoadingVisibility
    ''' again.
    ''' </summary>
    Public Sub ChangeOfProperty()
        Me.RaisePropertyChanged("LoadingVisibility")

    End Sub

#End Region

#Region "Commands"

    Private _moveSelectedSourceToTargetCommand As ICommand
    ''' <summary>
    ''' Gets the <see cref="Input.ICommand">command</see> that moves the selected element from the source to the target
    ''' </summary>
    Public ReadOnly Property MoveSelectedSourceToTargetCommand() As ICommand
        Get
            ' The command is created once, and every later read returns the same instance.
            If (_moveSelectedSourceToTargetCommand.IsNull) Then _moveSelectedSourceToTargetCommand = New ViewModelCommand(Of AssignmentWindowVM)(Me, AddressOf CanMoveSelectedSourceToTargetCommand, AddressOf ExecuteMoveSelectedSourceToTargetCommand)
            Return _moveSelectedSourceToTargetCommand
        End Get
    End Property
    Private _moveSelectedTargetToSourceCommand As ICommand
    ''' <summary>
    ''' Gets the <see cref="Input.ICommand">command</see> hat moves the selected element from the target to the source
    ''' </summary>
    Public ReadOnly Property MoveSelectedTargetToSourceCommand() As ICommand
        Get
            If (_moveSelectedTargetToSourceCommand.IsNull) Then _moveSelectedTargetToSourceCommand = New ViewModelCommand(Of AssignmentWindowVM)(Me, AddressOf CanMoveSelectedTargetToSourceCommand, AddressOf ExecuteMoveSelectedTargetToSourceCommand)
            Return _moveSelectedTargetToSourceCommand
        End Get
    End Property


    Private _okCommand As ICommand
    ''' <summary>
    ''' Gets the <see cref="Input.ICommand">command</see> that assingns the selection
    ''' </summary>
    Public ReadOnly Property OkCommand() As ICommand
        Get
            ' Confirming is possible only while a target item is selected.
            If (_okCommand.IsNull) Then _okCommand = New ViewModelCommand(Of AssignmentWindowVM)(Me, Function() SelectedTargetItem IsNot Nothing, AddressOf ExecuteSaveCollection)
            Return _okCommand
        End Get
    End Property


#End Region


#Region "Navigate by letter"

    Private _LetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
    ''' <summary>
    ''' Gets the <see cref="TreeViewLetterSearchNavigator(Of T)">navigator</see> for the source tree view
    ''' </summary>
    Public ReadOnly Property LetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
        Get
            ' The navigator wraps whatever source view exists at first access. Setting SourceData
            ' replaces its items afterwards.
            If _LetterNavigator Is Nothing Then
                _LetterNavigator = New TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
                _LetterNavigator.TreeViewItems = New EnumerableWrapper(Of BaseTreeViewItem)(_sourceDataView)
                ' Only visible items are searched, so children of collapsed nodes are skipped.
                _LetterNavigator.Strategy = ScanStrategy.ScanOnlyVisibleItems
                _LetterNavigator.ItemStartsWithFunction = AddressOf CheckNode
            End If
            Return _LetterNavigator
        End Get
    End Property

    Private _TargetLetterNavigator As TreeViewLetterSearchNavigator(Of BaseTreeViewItem)
    ''' <summary>
    ''' Gets the <see cref="TreeViewLetterSearchNavigator(Of T)">navigator</see> for the target tree view
    ''' </summary>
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
    ''' Case-insensitive prefix match under the current culture: "apple" matches "A". Nodes that are
    ''' not BaseTreeViewItem never match.
    ''' </summary>
    Private Function CheckNode(ByVal node As ITreeViewNode, ByVal letter As String) As Boolean

        Dim binode = TryCast(node, BaseTreeViewItem)
        If binode IsNot Nothing Then
            Return binode.Name.StartsWith(letter, StringComparison.CurrentCultureIgnoreCase)
        Else
            Return False
        End If

    End Function

#End Region

#Region "Command Actions"

    Protected Overridable Sub ExecuteMoveSelectedSourceToTargetCommand()

        Dim bElement = TryCast(SelectedSourceItem, BaseTreeViewItem)
        If bElement IsNot Nothing Then
            ' A child moves as its parent, but only one level is climbed: a grandchild resolves to
            ' its own parent, not to the root.
            Dim parent = bElement.Parent
            If parent.IsNotNull Then bElement = parent
            MoveSelectedSourceToTargetAndRefresh(bElement)
        End If

    End Sub
    ''' <summary>
    ''' Like the move commands, a selected child saves through its parent.
    ''' </summary>
    Protected Overridable Sub ExecuteSaveCollection()

        Dim bElement = TryCast(SelectedTargetItem, BaseTreeViewItem)
        If bElement IsNot Nothing Then
            Dim parent = bElement.Parent
            If parent.IsNotNull Then bElement = parent
            SaveCollection(bElement)
        End If

    End Sub
    Protected Overridable Sub ExecuteMoveSelectedTargetToSourceCommand()
        Dim bElement = TryCast(SelectedTargetItem, BaseTreeViewItem)
        If bElement IsNot Nothing Then
            Dim parent = bElement.Parent
            If parent.IsNotNull Then bElement = parent
            MoveSelectedTargetToSourceAndRefresh(bElement)
        End If

    End Sub
    Protected Overridable Function CanMoveSelectedSourceToTargetCommand() As Boolean

        Return SelectedSourceItem IsNot Nothing

    End Function
    Protected Overridable Function CanMoveSelectedTargetToSourceCommand() As Boolean

        Return SelectedTargetItem IsNot Nothing
    End Function
    ''' <summary>
    ''' The element to select is computed after the move has run, against the source view as the
    ''' move left it.
    ''' </summary>
    Public Overridable Sub MoveSelectedSourceToTargetAndRefresh(ByVal itemtoMove As BaseTreeViewItem)

        MoveSelectedSourceToTarget(itemtoMove)
        DataChanged = True
        'refresh the source
        RefreshSourceData(GetElementBefore(_sourceDataView, itemtoMove))
        RefreshTargetData(itemtoMove)

    End Sub
    ''' <summary>
    ''' The mirror of the source-to-target move: here the target view supplies the element to
    ''' select.
    ''' </summary>
    Public Overridable Sub MoveSelectedTargetToSourceAndRefresh(ByVal itemToMove As BaseTreeViewItem)

        MoveSelectedTargetToSource(itemToMove)
        DataChanged = True
        RefreshSourceData(itemToMove)
        RefreshTargetData(GetElementBefore(_targetDataView, itemToMove))

    End Sub
    ''' <summary>
    ''' Does nothing here; a derived class performs the transfer. Without an override, a move only
    ''' sets DataChanged and calls the refresh hooks.
    ''' </summary>
    Protected Overridable Sub MoveSelectedSourceToTarget(ByVal itemtoMove As BaseTreeViewItem)

    End Sub
    Protected Overridable Sub MoveSelectedTargetToSource(ByVal itemToMove As BaseTreeViewItem)

    End Sub

    ''' <summary>
    ''' Hook for a derived class. itemToSelect may be Nothing when no neighbour was found.
    ''' </summary>
    Protected Overridable Sub RefreshSourceData(ByVal itemToSelect As BaseTreeViewItem)

    End Sub

    Protected Overridable Sub RefreshTargetData(ByVal itemToSelect As BaseTreeViewItem)

    End Sub

    Protected Overridable Sub SaveCollection(ByVal itemToSelect As BaseTreeViewItem)

    End Sub

    ''' <summary>
    ''' Returns the neighbour to select once elm has left the list. The previous element is chosen,
    ''' or the next one when elm is first. Top-level elements use the view's sorted order. Example:
    ''' for [A, B, C], B gives A and A gives B. For a single element, or when elm is absent, the
    ''' result is Nothing. A child whose parent has no other children, or who is not found among
    ''' them, gives the parent. elm must not be Nothing.
    ''' </summary>
    Private Function GetElementBefore(ByVal list As CollectionView, ByVal elm As BaseTreeViewItem) As BaseTreeViewItem

        Dim parent = elm.Parent
        ' This check comes first, so an empty or missing view gives Nothing even for a child
        ' element.
        If list.IsNull OrElse list.Count = 0 Then
            Return Nothing
        End If

        ' Return the first element in list if the element is not present.  
        If parent.IsNull Then
            Dim currentIndex As Integer = list.IndexOf(elm)
            If list.Count > 1 AndAlso currentIndex >= 0 Then
                Return CType(list.GetItemAt(If(currentIndex = 0, 1, currentIndex - 1)), BaseTreeViewItem)
            End If
            Return Nothing
        End If

        Dim currIndex As Integer = parent.Children.IndexOf(elm)
        If parent.Children.Count > 1 AndAlso currIndex >= 0 Then
            Return CType(parent.Children(If(currIndex = 0, 1, currIndex - 1)), BaseTreeViewItem)
        End If
        Return parent

    End Function

    ''' <summary>
    ''' The keys are appended in order, all ascending. With "Hierarchy", "Name", items with equal
    ''' Hierarchy are ordered by Name. Each key is a property name read from the items.
    ''' </summary>
    Private Sub AddCollectionViewSortDescriptions(ByRef collView As CollectionView, ByVal sorters As IEnumerable(Of String))

        If collView.IsNull OrElse sorters.IsNullOrEmpty Then Return

        For Each s As String In sorters
            collView.SortDescriptions.Add(New SortDescription(s, ListSortDirection.Ascending))
        Next

    End Sub

#End Region

#Region "Drag and Drop"
    ''' <summary>
    ''' The default handler is reached only when a BaseTreeViewItem is dragged between two different
    ''' collections of the same type. Reordering within one tree never gets there.
    ''' </summary>
    Public Overridable Sub DragOver(ByVal dropInfo As CynoDor.SharedUI.DragDrop.IDropInfo) Implements IDropTarget.DragOver

        'check the data type
        If Not TypeOf (dropInfo.Data) Is BaseTreeViewItem Then Return

        'check the source collection and the target collection
        If dropInfo.DragInfo.SourceCollection Is dropInfo.TargetCollection Then Return
        If Not dropInfo.DragInfo.SourceCollection.[GetType]() Is dropInfo.TargetCollection.[GetType]() Then Return

        CynoDor.SharedUI.DragDrop.DragDrop.DefaultDropHandler.DragOver(dropInfo)

    End Sub
    Public Overridable Sub Drop(ByVal dropInfo As CynoDor.SharedUI.DragDrop.IDropInfo) Implements IDropTarget.Drop

        ' Like the buttons, a dropped child moves as its parent.
        Dim item As BaseTreeViewItem = TryCast(dropInfo.Data, BaseTreeViewItem)
        If item IsNot Nothing Then
            Dim parent = item.Parent
            If parent.IsNotNull Then item = parent

            ' Only a top-level item of SourceData counts as coming from the source. Every other
            ' item takes the target-to-source path.
            If SourceData.IndexOf(item) >= 0 Then
                'Item is part of the source collection
                MoveSelectedSourceToTargetAndRefresh(item)
            Else
                MoveSelectedTargetToSourceAndRefresh(item)
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Called with the pressed key; the source navigator does the search.
    ''' </summary>
    Public Overridable Sub FindByLetter(keyPressed As Key)

        'Send key to the navigator control
        LetterNavigator.FindByLetter(keyPressed)

    End Sub

    Public Overridable Sub FindByTargetLetter(keyPressed As Key)

        'Send key to the navigator control
        TargetLetterNavigator.FindByLetter(keyPressed)

    End Sub


End Class
End Namespace
