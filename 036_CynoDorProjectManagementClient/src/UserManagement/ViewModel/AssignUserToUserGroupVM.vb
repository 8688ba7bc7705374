' View model for a two-list window that assigns users to one user group. The left list holds users
' outside the group and the right list holds its members. Moving a user right adds the link
' through the business layer. Moving a user left deletes the link row directly in the data store.
' Each operation opens and disposes its own data store, and both lists depend on the group set in
' the constructor.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Data.Entity.Core
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Namespace UserManagement.ViewModel


    Public Class AssignUserToUserGroupVM
        Inherits AssignmentWindowVM

        Private Property UserGroup As UserGroup

        Public Sub New(ByVal tvi As BaseTreeViewItem)
            Dim item As UserGroupTreeViewItem = TryCast(tvi, UserGroupTreeViewItem)
            ' If the item is not a UserGroupTreeViewItem, TryCast yields Nothing and the
            ' constructor stops here. UserGroup then stays Nothing, and no titles are set.
            If item.IsNull Then
                Return
            End If
            UserGroup = item.UserGroup
            Me.TitleText = "Benutzergruppenverwaltung"
            Me.Icon = "/CynoDor.Management;component/Images/group.png"

            Me.DescriptionText = "Bitte wählen Sie die Benutzer aus, die Sie der Gruppe zuordnen möchten."
            Me.SourceHeaderText = "vorhandene Benutzer"
            Me.TargetHeaderText = "zugeordnete Benutzer"
            ' Both lists load with nothing preselected, and both need UserGroup from the step
            ' above.
            RefreshSourceData(Nothing)
            RefreshTargetData(Nothing)
        End Sub

        Protected Overrides Sub RefreshSourceData(ByVal itemToSelect As BaseTreeViewItem)
            Using dsbl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Dim data = New ObservableCollection(Of BaseTreeViewItem)
                If UserGroup IsNot Nothing Then

                    ' ToList reads the rows before the store is disposed at the end of the Using
                    ' block, and the users are then sorted by name in ascending order.
                    Dim users As IEnumerable(Of User) = dsbl.GetUserExcludeUserGroup(UserGroup.UserGroupID).ToList().OrderBy(Function(u) u.Name)
                    Dim items As IEnumerable(Of UserTreeViewItem) = users.Select(Function(u) New UserTreeViewItem(u, Nothing))
                    data.AddRangeUnique(items.Cast(Of BaseTreeViewItem)())
                    ' The whole collection is replaced rather than updated in place, so each
                    ' refresh builds new item objects.
                    Me.SourceData = data
                End If
                If itemToSelect.IsNotNull Then


                    ' Because the items are new instances, the earlier selection is found again by
                    ' Id rather than by reference. If UserGroup is Nothing, this searches the
                    ' previous SourceData.
                    Dim item = SourceData.Where(Function(g) g.Id = itemToSelect.Id).Select(Function(s) s).FirstOrDefault()
                    If item.IsNotNull Then
                        item.IsSelected = True

                    End If
                End If

            End Using
        End Sub
        Protected Overrides Sub RefreshTargetData(ByVal itemToSelect As BaseTreeViewItem)
            Using dsbl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Dim data = New ObservableCollection(Of BaseTreeViewItem)
                If UserGroup IsNot Nothing Then

                    ' Mirrors the source list, but loads the users who already belong to the
                    ' group.
                    Dim users As IEnumerable(Of User) = dsbl.GetUserFromUserGroup(UserGroup.UserGroupID).ToList().OrderBy(Function(u) u.Name)
                    Dim items As IEnumerable(Of UserTreeViewItem) = users.Select(Function(u) New UserTreeViewItem(u, Nothing))
                    data.AddRangeUnique(items.Cast(Of BaseTreeViewItem)())
                    Me.TargetData = data
                End If
                If itemToSelect.IsNotNull Then
                    Dim item = TargetData.Where(Function(g) g.Id = itemToSelect.Id).Select(Function(s) s).FirstOrDefault()
                    If item.IsNotNull Then
                        item.IsSelected = True
                    End If
                End If
            End Using
        End Sub

        Protected Overrides Sub MoveSelectedSourceToTarget(ByVal itemtoMove As BaseTreeViewItem)
            Dim item As UserTreeViewItem = TryCast(itemtoMove, UserTreeViewItem)
            If item.IsNull Then
                Return
            End If
            Using dsbl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                dsbl.AddUserToUserGroup(item.User, UserGroup, True)
            End Using
        End Sub

        Protected Overrides Sub MoveSelectedTargetToSource(ByVal itemToMove As BaseTreeViewItem)
            Using ds As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                Dim userUserGroup As UserUserGroup
                Dim item As UserTreeViewItem = TryCast(itemToMove, UserTreeViewItem)
                If item.IsNull Then
                    Return
                End If
                ' The group with this name is protected: the count covers every user with the
                ' Admin flag, not only group members. With one such user, 1 < 2 gives the warning
                ' and nothing is deleted.
                If UserGroup.Name = "Administratoren" Then
                    If ds.User.Where(Function(u) u.Admin = True).
                        Select(Function(u) u).Count() < 2 Then
                        Helper.MessageBoxWarning("Es muss mindestens ein Benutzer in der Gruppe Administratoren bleiben!")
                        Return
                    Else
                        ' The flag is cleared on the displayed item's User and on the entity
                        ' loaded from this store. Only the second is tracked, so SaveChanges
                        ' persists it.
                        item.User.Admin = False
                        Dim user As User = ds.User.Where(Function(u) u.UserID = item.User.UserID).Select(Function(u) u).First()
                        user.Admin = False
                    End If

                End If
                ' First throws if no link row matches. The delete and any Admin change are saved
                ' together by the single SaveChanges below.
                userUserGroup = ds.UserUserGroup.Where(Function(uug) uug.UserGroup.UserGroupID = UserGroup.UserGroupID AndAlso uug.User.UserID = item.User.UserID).Select(Function(uug) uug).First()
                ds.DeleteObject(userUserGroup)
                ds.SaveChanges()
            End Using
        End Sub

    End Class
End Namespace
