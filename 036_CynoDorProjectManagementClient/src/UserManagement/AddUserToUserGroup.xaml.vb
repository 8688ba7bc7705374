' Code-behind for a window that picks user groups for a user: it lazily creates one
' AddUserToUserGroupVM as DataContext, can seed it with the selected user tree item, mirrors list
' box selection changes into the view model's SelectedUserGroups, and closes itself when the view
' model raises CloseWindow.
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.UserManagement.ViewModel

Namespace UserManagement
  Public Class AddUserToUserGroup

    Public Sub New()
      InitializeComponent()
      DataContext = ViewModel
    End Sub

    Public Sub New(userTreeViewItem As UserTreeViewItem)
      InitializeComponent()
      ViewModel.SelectedUserTreeViewItem = userTreeViewItem
      DataContext = ViewModel
    End Sub

    Private WithEvents _viewModel As AddUserToUserGroupVM

    Private ReadOnly Property ViewModel As AddUserToUserGroupVM
      Get
        ' Lazy creation on first access; because the field is WithEvents, this assignment also
        ' hooks the CloseWindow handler below.
        If _viewModel Is Nothing Then
          _viewModel = New AddUserToUserGroupVM
        End If
        Return _viewModel
      End Get
    End Property

    Private Sub ListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

      ' Only UserGroupTreeViewItem entries are mirrored; any other item type in the change set is
      ' ignored.
      For Each addedItem As Object In e.AddedItems
        If TypeOf addedItem Is UserGroupTreeViewItem Then
          Dim userGroupTVItem = DirectCast(addedItem, UserGroupTreeViewItem)
          ViewModel.SelectedUserGroups.Add(userGroupTVItem.UserGroup)
        End If
      Next

      For Each removedItem As Object In e.RemovedItems
        If TypeOf removedItem Is UserGroupTreeViewItem Then
          Dim userGroupTVItem = DirectCast(removedItem, UserGroupTreeViewItem)
          ViewModel.SelectedUserGroups.Remove(userGroupTVItem.UserGroup)
        End If
      Next

      ' Self-assignment runs the property setter again after the in-place Add/Remove calls.
      ViewModel.SelectedUserGroups = ViewModel.SelectedUserGroups

    End Sub

    Private Sub mViewModel_CloseWindow() Handles _viewModel.CloseWindow
      Close()
    End Sub

  End Class
End Namespace
