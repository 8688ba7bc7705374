' A WPF control that hosts a group tree and binds it to a lazily created view model. The control
' re-raises that view model's drag-over and drop events as its own events, so a host only
' subscribes to the control. A read-only flag is stored both here and in the view model. While the
' flag is set, right-click selection is turned off.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ImExport.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.SharedUI.DragDrop

Namespace ImExport
Public Class GroupTreeControl
    Inherits BaseManagementControl


    Private _viewModel As GroupTreeControlVM
    Public Event DoDragOver(ByVal dropInfo As IDropInfo)
    Public Event DoDrop(ByVal dropInfo As DragAndDropInfo)


    Public Sub New()
        InitializeComponent()
        ' Reading ViewModel here creates it and wires its event forwarding before the view can
        ' bind to it.
        DataContext = ViewModel
    End Sub


    Friend ReadOnly Property ViewModel As GroupTreeControlVM
        Get
            ' The view model is created on first access only, so each handler is attached exactly
            ' once.
            If _viewModel.IsNull Then
                _viewModel = New GroupTreeControlVM
                AddHandler _viewModel.DoDrop, AddressOf ViewModel_DoDrop
                AddHandler _viewModel.DoDragOver, AddressOf ViewModel_DoDragOver
            End If
            Return _viewModel
        End Get
    End Property


    Private _isReadonlyControl As Boolean
    Public Property IsReadonlyControl As Boolean
        Get
            Return _isReadonlyControl
        End Get
        Set(ByVal value As Boolean)
            _isReadonlyControl = value
            ' The view model keeps its own copy of the flag. Setting only the field would leave
            ' the bindings out of step with the control.
            ViewModel.IsReadonlyControl = _isReadonlyControl
        End Set
    End Property

    Private Sub Control_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        GroupTreeView.Focus()
    End Sub

    Private Sub TreeViewItem_Selected(sender As Object, e As RoutedEventArgs)
        ' Selection events raised before the control is loaded are ignored, so items are only
        ' scrolled into view once the tree is on screen.
        If IsLoaded Then
            If TypeOf e.OriginalSource Is TreeViewItem Then
                Dim item As TreeViewItem = CType(e.OriginalSource, TreeViewItem)
                item.BringIntoView()
            End If
        End If

    End Sub


    Private Sub GroupTreeView_MouseRightButtonDown(ByVal sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles GroupTreeView.MouseRightButtonDown
        If IsReadonlyControl Then Exit Sub
        ' Walks up from the clicked element to its enclosing TreeViewItem. A click on empty tree
        ' space finds none and exits.
        Dim treeViewItem As TreeViewItem = CType(e.OriginalSource, DependencyObject).FindAnchestor(Of TreeViewItem)()
        If treeViewItem Is Nothing Then Return
        Dim item As BaseTreeViewItem = TryCast(treeViewItem.DataContext, BaseTreeViewItem)
        If item IsNot Nothing Then
            ' Selecting the item under the pointer makes later context actions apply to it rather
            ' than to the earlier selection.
            item.IsSelected = True
        End If
    End Sub

    Private Sub ViewModel_DoDragOver(dropInfo As IDropInfo)
        RaiseEvent DoDragOver(dropInfo)
    End Sub


    Private Sub ViewModel_DoDrop(dropInfo As DragAndDropInfo)
        RaiseEvent DoDrop(dropInfo)
    End Sub
End Class
End Namespace
