Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem

Namespace UserManagement.ViewModel

  ''' <summary>
  ''' The can-execute rules of the commands in UserManagementVM.PropertiesAndCommands.vb and removing a group right.
  ''' </summary>
  Partial Public Class UserManagementVM

    ''' <summary>
    ''' Groups are assigned to a user or a user group.
    ''' </summary>
    Private Function AddGroupCanExecute() As Boolean
      Return TypeOf SelectedTreeViewItem Is UserTreeViewItem OrElse TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem
    End Function

    ''' <summary>
    ''' Only a user is added to user groups.
    ''' </summary>
    Private Function AddUserToCollections() As Boolean
      Return TypeOf SelectedTreeViewItem Is UserTreeViewItem
    End Function

    Private Function DeleteGroupCollectionCanExecute() As Boolean
      Return SelectedGroupCollectionItem IsNot Nothing AndAlso SelectedGroupCollectionItem.GroupCollection IsNot Nothing
    End Function

    Private Function RenameCanExecute() As Boolean
      Return DeleteGroupCollectionCanExecute()
    End Function

    Private Function AddGroupCollectionCanExecute() As Boolean
      Return DeleteGroupCollectionCanExecute()
    End Function

    Private Function ArchiveGroupCollectionCanExecute() As Boolean
      Return DeleteGroupCollectionCanExecute()
    End Function

    ''' <summary>
    ''' Takes the selected group right off the selected user or user group.
    ''' </summary>
    Private Sub RemoveGroup()
      Try
        If Not VisibleRemoveGroupCommand() Then Return
        Dim groupId = SelectedGroupAuthorizationItem.Group.GroupID
        Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
          If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
            bl.DeleteGroupUser(CType(SelectedTreeViewItem, UserTreeViewItem).User.UserID, groupId, True)
          ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
            bl.DeleteGroupUserGroup(CType(SelectedTreeViewItem, UserGroupTreeViewItem).UserGroup.UserGroupID, groupId, True)
          End If
        End Using
        RefreshUserGroupAuthorizationData()
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

  End Class

End Namespace
