' Rebuilds the user-management tree from the project data store while keeping expansion and
' selection across the reload. RefreshUserData first works out what to reselect and records which
' top-level nodes were expanded or selected. It then replaces UserData with freshly queried group
' nodes followed by user nodes. Finally it reapplies expansion by ID and selects the requested
' user, group, or user inside a group, falling back to the first node.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel
Partial Public Class UserManagementVM
    Inherits ViewModelBase
    Implements IDropTarget

#Region "Methods"

    ''' <summary>
    ''' When either argument is given, the current SelectedTreeViewItem is ignored; passing both
    ''' selects the user beneath that group's node.
    ''' </summary>
    Private Sub RefreshUserData(selectUser As User, selectUserGroup As UserGroup)
        Dim expandedUserGroupIDs As New List(Of Guid)
        Dim targetUser As User = selectUser
        Dim targetUserGroup As UserGroup = selectUserGroup
        ' Only one of the two targets is filled from the current selection, so the combined
        ' user-in-group case can be reached only through the arguments.
        If targetUser Is Nothing AndAlso targetUserGroup Is Nothing AndAlso
            SelectedTreeViewItem IsNot Nothing Then

            If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                targetUser = DirectCast(SelectedTreeViewItem, UserTreeViewItem).User
            ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                targetUserGroup = DirectCast(SelectedTreeViewItem, UserGroupTreeViewItem).UserGroup
            End If

        End If

        If Me.UserData IsNot Nothing AndAlso
            Me.UserData.Count > 0 Then

            ' User and group IDs go into one shared list, and only top-level nodes are scanned.
            ' Selected nodes are recorded as well, so they come back expanded after the reload.
            For Each childItem In Me.UserData.Where(Function(x) x.IsExpanded OrElse x.IsSelected)
                If TypeOf childItem Is UserTreeViewItem Then
                    Dim userTVI As UserTreeViewItem = childItem
                    expandedUserGroupIDs.Add(userTVI.User.UserID)
                ElseIf TypeOf childItem Is UserGroupTreeViewItem Then
                    Dim userGroupTVI As UserGroupTreeViewItem = childItem
                    expandedUserGroupIDs.Add(userGroupTVI.UserGroup.UserGroupID)
                End If
            Next

        End If


        Dim contentUsers As List(Of User)
        Dim contentGroupItems As List(Of UserGroupTreeViewItem)
        ' Every query is forced with ToList while the store is open, because the store is disposed
        ' at End Using.
        Using dbCon = ApplicationInfo.GetInfo.ProjektManagementDataStore
            contentUsers = (From u In dbCon.User Order By u.Name Select u).ToList
            ' The group named "Jeder" is left out of the tree; groups and users are both ordered
            ' by name.
            contentGroupItems = (From g In dbCon.UserGroup Where g.Name <> "Jeder" Order By g.Name Select New UserGroupTreeViewItem With {.UserGroup = g}).ToList
            Dim contentItems As New ObservableCollection(Of TreeViewItemViewModel)

            For Each item As UserGroupTreeViewItem In contentGroupItems
                Dim groupID As Guid = item.UserGroup.UserGroupID
                ' One query per group loads its members through the UserUserGroup link, so a
                ' refresh makes one extra query for each listed group.
                Dim dbUsers As List(Of User) = (From u In dbCon.User
                                                Join uug In dbCon.UserUserGroup.Where(Function(ug) ug.UserGroup.UserGroupID = groupID) On
                                            u Equals uug.User
                                            Order By u.Name
                                            Select u).ToList

                item.DbUsers = dbUsers

                contentItems.Add(item)
            Next

            ' User nodes are appended after all group nodes at the top level.
            contentItems.AddRangeUnique(From c In contentUsers Select New UserTreeViewItem With {.User = c})

            Me.UserData = contentItems

        End Using

        ' Expansion is reapplied to the new node instances by matching IDs, because the old
        ' instances were replaced with UserData.
        If expandedUserGroupIDs.Count > 0 Then
            For Each child In Me.UserData
                If TypeOf child Is UserTreeViewItem Then
                    Dim userTVI As UserTreeViewItem = child
                    If expandedUserGroupIDs.Contains(userTVI.User.UserID) Then
                        child.IsExpanded = True
                    End If
                ElseIf TypeOf child Is UserGroupTreeViewItem Then
                    Dim userGroupTVI As UserGroupTreeViewItem = child
                    If expandedUserGroupIDs.Contains(userGroupTVI.UserGroup.UserGroupID) Then
                        child.IsExpanded = True
                    End If
                End If
            Next
        End If

        ' With both targets, only the first group node with the matching ID is searched. Each of
        ' its Children is cast to UserTreeViewItem, and if the user is not among them nothing is
        ' selected.
        If targetUser.IsNotNull AndAlso
            targetUserGroup.IsNotNull Then
            Dim find = Me.UserData.Where(Function(w) TypeOf w Is UserGroupTreeViewItem).Select(Function(s) DirectCast(s, UserGroupTreeViewItem))
            For Each item In find.Where(Function(w) w.UserGroup.UserGroupID = targetUserGroup.UserGroupID)
                For Each childUser In item.Children
                    Dim innerUser As UserTreeViewItem = childUser
                    If targetUser.UserID = innerUser.User.UserID Then
                        innerUser.IsSelected = True
                        Exit For
                    End If
                Next
                Exit For
            Next
        ElseIf targetUser.IsNotNull Then
            ' A user on its own is matched only among top-level user nodes, not among the children
            ' of group nodes.
            Dim find = Me.UserData.Where(Function(w) TypeOf w Is UserTreeViewItem).Select(Function(s) DirectCast(s, UserTreeViewItem))
            For Each item In find
                If targetUser.UserID = item.User.UserID Then
                    item.IsSelected = True
                    Exit For
                End If
            Next
        ElseIf targetUserGroup.IsNotNull Then
            Dim find = Me.UserData.Where(Function(w) TypeOf w Is UserGroupTreeViewItem).Select(Function(s) DirectCast(s, UserGroupTreeViewItem))
            For Each item In find
                If targetUserGroup.UserGroupID = item.UserGroup.UserGroupID Then
                    item.IsSelected = True
                    Exit For
                End If
            Next
        Else
            ' With no target, the first node is both assigned to SelectedTreeViewItem and marked
            ' selected, while the other branches only set IsSelected on the node. An empty tree is
            ' left with no selection.
            Dim find = Me.UserData.Where(Function(w) TypeOf w Is TreeViewItemViewModel).Select(Function(s) CType(s, TreeViewItemViewModel))
            If find.Count > 0 Then
                Me.SelectedTreeViewItem = find.First
                Me.SelectedTreeViewItem.IsSelected = True
            End If
        End If


    End Sub

#End Region


End Class
End Namespace
