' Window hosting a source tree and a target tree, both bound to a supplied AssignmentWindowVM; its
' handlers turn selection changes, double-clicks and key presses into view-model calls.
' Double-clicking a node in one tree asks the view model to move it to the other tree and refresh,
' and typed keys are passed on for letter search in the matching tree. The constructors set the
' loading indicator's visibility before calling ChangeOfProperty. DataChanged lets the caller
' read, once the window is closed, whether the view model recorded changes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Namespace Windows
Public Class AssignmentWindow

#Region "Constructor"
  ''' <summary>
  ''' This overload always hides the loading indicator, while the second one lets the caller pass
  ''' any visibility.
  ''' </summary>
  Public Sub New(vm As ViewModel.AssignmentWindowVM)
    InitializeComponent()
    ' _ViewModel is the backing field of the read-only auto-property, so assigning it here is the
    ' only way ViewModel gets a value.
    _ViewModel = vm
    DataContext = ViewModel
    vm.LoadingVisibility = Visibility.Collapsed
    vm.ChangeOfProperty()
  End Sub

  Public Sub New(vm As ViewModel.AssignmentWindowVM, vis As Visibility)
    InitializeComponent()
    _ViewModel = vm
    DataContext = ViewModel
    vm.LoadingVisibility = vis
    vm.ChangeOfProperty()
  End Sub
#End Region

#Region "Property"

  Private ReadOnly Property ViewModel As ViewModel.AssignmentWindowVM

  ''' <summary>
  ''' Returns False when no view model is present, so callers need no null check of their own.
  ''' </summary>
  Public ReadOnly Property DataChanged As Boolean
    Get
      If ExtensionFunctions.IsNotNull(ViewModel) Then
        Return ViewModel.DataChanged
      Else
        Return False
      End If
    End Get
  End Property
#End Region

#Region "Methoden"

  Private Sub SourceTreeViewSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
    Try
      Dim selItem = TryCast(sender, TreeView)
      If ObjectExtensions.IsNull(selItem) OrElse ObjectExtensions.IsNull(ViewModel) Then Exit Sub
      ' The same node is stored as both the source item and the sub-source item; a selection that
      ' is not a BaseTreeViewItem stores Nothing in both.
      ViewModel.SelectedSourceItem = TryCast(selItem.SelectedItem, Client.ViewModel.BaseTreeViewItem)
      ViewModel.SelectedSubSourceItem = TryCast(selItem.SelectedItem, Client.ViewModel.BaseTreeViewItem)
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  Private Sub TargetTreeViewSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
    Try
      Dim selItem = TryCast(sender, TreeView)
      If ObjectExtensions.IsNull(selItem) OrElse ObjectExtensions.IsNull(ViewModel) Then Exit Sub
      ' Same pattern for the target side: one selected node fills both target properties.
      ViewModel.SelectedTargetItem = TryCast(selItem.SelectedItem, Client.ViewModel.BaseTreeViewItem)
      ViewModel.SelectedsubTargetItem = TryCast(selItem.SelectedItem, Client.ViewModel.BaseTreeViewItem)
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  Private Sub SourceTreeViewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
    ' e.OriginalSource is the element actually hit, which can be a part inside an item's template,
    ' so FindAnchestor(Of TreeViewItem) is used to reach the TreeViewItem whose DataContext is the
    ' bound node; a click that reaches none is ignored.
    Dim clickedObject As DependencyObject = TryCast(e.OriginalSource, DependencyObject)
    If ObjectExtensions.IsNull(clickedObject) Then Exit Sub

    Dim item As TreeViewItem = clickedObject.FindAnchestor(Of TreeViewItem)()

    If item Is Nothing Then Exit Sub

    Dim clickedItem = TryCast(item.DataContext, Client.ViewModel.BaseTreeViewItem)
    If ObjectExtensions.IsNull(clickedItem) Then Exit Sub
    ViewModel.MoveSelectedSourceToTargetAndRefresh(clickedItem)
  End Sub

  Private Sub TargetTreeViewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
    Dim clickedObject As DependencyObject = TryCast(e.OriginalSource, DependencyObject)
    If ObjectExtensions.IsNull(clickedObject) Then Exit Sub

    Dim item As TreeViewItem = clickedObject.FindAnchestor(Of TreeViewItem)()

    If item Is Nothing Then Exit Sub

    Dim clickedItem = TryCast(item.DataContext, Client.ViewModel.BaseTreeViewItem)
    If ObjectExtensions.IsNull(clickedItem) Then Exit Sub
    ' Mirror of the source handler: a double-clicked target node is moved back to the source side.
    ViewModel.MoveSelectedTargetToSourceAndRefresh(clickedItem)
  End Sub

  Private Sub SourceTreeViewKeyUp(sender As Object, e As KeyEventArgs)
    ' Keys that originate in a TextBox inside the tree are skipped, so typing there does not also
    ' start a letter search.
    If TypeOf e.OriginalSource Is TextBox Then Exit Sub
    ViewModel.FindByLetter(e.Key)
  End Sub

  Private Sub TargetTreeViewKeyUp(sender As Object, e As KeyEventArgs)
    If TypeOf e.OriginalSource Is TextBox Then Exit Sub
    ViewModel.FindByTargetLetter(e.Key)
  End Sub

  Private Sub CancelClick(sender As Object, e As RoutedEventArgs) Handles Abbrechen.Click
    Close()
  End Sub
#End Region

End Class
End Namespace
