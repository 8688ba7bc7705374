' Removes users, group memberships and table styles for the item selected in the user-management
' tree, and adds users to groups. Each delete method opens its own data store from
' ApplicationInfo, checks guard conditions and asks for confirmation. It then deletes entities,
' calls SaveChanges once and calls RefreshUserData. Both admin guards count every user flagged
' Admin in the store and stop when fewer than two exist. Adding a user is handed to the
' business-layer store.
Imports System.Windows
Imports CynoDor.Gis
Imports CynoDor.Project.Management.Client.Documents
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Helpers
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel
    Partial Public Class UserManagementVM
        Inherits CynoDor.SharedUI.ViewModel.ViewModelBase
        Implements CynoDor.SharedUI.DragDrop.IDropTarget

#Region "Methods"

        ''' <summary>
        ''' Removes the membership row that links the selected user to the group of its parent tree
        ''' node. The selected item must be a UserTreeViewItem whose Parent is a
        ''' UserGroupTreeViewItem, otherwise CType throws.
        ''' </summary>
        Private Sub DeleteUserFromUserGroup()
            Dim user As User = CType(SelectedTreeViewItem, UserTreeViewItem).User
            Using db = ApplicationInfo.GetInfo().ProjektManagementDataStore
                Dim userGroup As UserGroup = CType(SelectedTreeViewItem.Parent, UserGroupTreeViewItem).UserGroup
                If userGroup.Name = "Administratoren" Then
                    ' Counts admins across all users, not only this group's members. With one
                    ' admin the count is 1, so the removal is refused before any confirmation is
                    ' shown.
                    Dim adminUsers = (From au In db.User Where au.Admin = True Select au).Count()
                    'falls nur noch ein Benutzer in der Gruppe "Administratoren" seine Admin-Rechte verliert: Ausgabe einer Meldung und Abbruch
                    If adminUsers < 2 Then
                        Helper.MessageBoxWarning("Es muss mindestens ein Benutzer in der Gruppe Administratoren bleiben!")
                        Exit Sub
                    End If
                End If
                If Helper.MessageBoxYesNo($"Möchten Sie den Benutzer {SelectedTreeViewItem.Name.Highlight()} wirklich aus der Benutzergruppe entfernen?", title:=Nothing, CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                    ' Leaving the Administratoren group clears Admin on the tree's User and on the
                    ' instance loaded by this context, whose change SaveChanges writes.
                    If userGroup.Name = "Administratoren" Then
                        user.Admin = False
                        Dim _user As User = (From u In db.User Where u.UserID = user.UserID Select u).First()
                        _user.Admin = False
                    End If
                    ' Taken before the row is deleted, then handed to RefreshUserData.
                    Dim element As TreeViewItemViewModel = GetElementBefore(SelectedTreeViewItem)
                    ' First throws if no membership row matches both the group ID and the user ID.
                    Dim userUserGroupEntry As UserUserGroup = (From uug In db.UserUserGroup Where uug.UserGroup.UserGroupID = userGroup.UserGroupID AndAlso uug.User.UserID = user.UserID Select uug).First()
                    db.DeleteObject(userUserGroupEntry)
                    db.SaveChanges()
                    RefreshUserData(element)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the selected user only after two guards pass. An admin is kept while fewer than
        ''' two admins exist, and the logged-in user, matched by name, cannot delete itself.
        ''' </summary>
        Private Sub DeleteUser()
            Dim user = CType(SelectedTreeViewItem, UserTreeViewItem).User
            Using db = ApplicationInfo.GetInfo().ProjektManagementDataStore
                If user.Admin Then
                    Dim adminUsers = (From au In db.User Where au.Admin = True Select au).Count()
                    'falls nur noch ein Benutzer in der Gruppe "Administratoren" seine Admin-Rechte verliert: Ausgabe einer Meldung und Abbruch
                    If adminUsers < 2 Then
                        Helper.MessageBoxWarning("Es muss mindestens ein Benutzer in der Gruppe Administratoren bleiben!")
                        Exit Sub
                    End If
                End If

                If ApplicationInfo.GetInfo().UserName = user.Name Then
                    Helper.MessageBoxWarning("Der aktuell angemeldete Benutzer kann nicht gelöscht werden!")
                    Exit Sub
                End If

                If Helper.MessageBoxYesNo($"Möchten Sie den Benutzer {SelectedTreeViewItem.Name.Highlight()} wirklich löschen?", title:=Nothing, CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                    Dim element As TreeViewItemViewModel = GetElementBefore(SelectedTreeViewItem)
                    ' Reloaded through db so that DeleteObject receives an entity tracked by this
                    ' context.
                    Dim _user As User = (From u In db.User Where u.UserID = user.UserID Select u).First()
                    db.DeleteObject(_user)
                    db.SaveChanges()
                    RefreshUserData(element)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Resets a user's table layer settings by deleting every TableStyle joined to that user's
        ''' ID. Nothing happens when user is Nothing or the prompt is declined.
        ''' </summary>
        Private Sub DeleteStileUser()
            Dim user = CType(SelectedTreeViewItem, UserTreeViewItem).User
            Using db = ApplicationInfo.GetInfo().ProjektManagementDataStore
                Dim tableStyleCount As Integer
                If user IsNot Nothing Then
                    If Helper.MessageBoxYesNo($"Möchten Sie die Layereigenschaften aller Tabellen des Benutzers {SelectedTreeViewItem.Name.Highlight()} auf den Standard zurücksetzen?", title:=Nothing, CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                        'Prüfen ob TableStyle vorhanden sind
                        tableStyleCount = (From ts In db.TableStyle
                                           Join u In db.User On ts.User.UserID Equals u.UserID
                                           Where user.UserID = u.UserID
                                           Select ts).Count()
                        ' With no styles the list is not loaded and SaveChanges is skipped, but
                        ' RefreshUserData still runs.
                        If tableStyleCount > 0 Then
                            Dim userTableStyles = (From ts In db.TableStyle
                                                   Join u In db.User On ts.User.UserID Equals u.UserID
                                                   Where user.UserID = u.UserID
                                                   Select ts).ToList()
                            For Each uts In userTableStyles
                                db.DeleteObject(uts)
                            Next
                            db.SaveChanges()
                        End If
                        RefreshUserData(SelectedTreeViewItem)
                    End If
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Passes True as the third argument and refreshes the tree only when AddUserToUserGroup
        ''' returns True.
        ''' </summary>
        Private Sub AddUser2UserGroup(user As User, userGroup As UserGroup)
            Using userManagementDataStoreBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                Dim isAdded As Boolean = userManagementDataStoreBL.AddUserToUserGroup(user, userGroup, True)
                If isAdded Then
                    RefreshUserData()
                End If
            End Using
        End Sub

#End Region

    End Class
End Namespace
