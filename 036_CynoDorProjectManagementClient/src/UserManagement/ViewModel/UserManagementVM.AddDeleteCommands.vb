' Handles the add and delete commands for users and user groups in the user-management tree.
' Adding a user builds an in-memory user, lets the password dialog fill it in, and then creates
' the real record in a fresh data-store context. That record is given default address values, put
' in the "Jeder" group, saved, and then RefreshUserData rebuilds the view. Deletion dispatches on
' the type of SelectedTreeViewItem. Group deletion refuses two built-in names, asks for
' confirmation, removes the group's memberships and the group in one save, and then moves the
' selection to the preceding element.
Imports CynoDor.Common
Imports System.Windows
Imports System.Windows.Interop
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Raum
Imports CynoDor.Project.Management.Client.SperrungsmanagementService
Imports CynoDor.Project.Management.Client.ComboBoxData
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.UserManagementService
Imports CynoDor.Project.Management.CommonService
Imports CynoDor.Project.Management.Client.ProjektmanagementService
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Windows
Imports CynoDor.Project.Management.Shared
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity
Imports CynoDor.SharedUI.ViewModel.TreeView
Imports CynoDor.Extensions

Namespace UserManagement.ViewModel
    Partial Public Class UserManagementVM
        Inherits CynoDor.SharedUI.ViewModel.ViewModelBase
        Implements CynoDor.SharedUI.DragDrop.IDropTarget

#Region "Command Actions"
        ''' <summary>
        ''' Two contexts are used. The first only yields a free name for a temporary user. The
        ''' second persists the dialog's result, so cancelling the dialog writes nothing.
        ''' </summary>
        Private Sub ExecuteAddUserCommand()

            Dim newUser As User

            Using uc = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL

                ' GetNextFreeName gets the base name "Benutzer", the uc.GetUser lookup and a "{0}"
                ' format. The temporary user has an empty password and all four Boolean flags
                ' False. It only carries the dialog's input to the CreateUser call further down.
                newUser = User.CreateUser(Guid.NewGuid(), CynoDor.Project.Management.Shared.ProjektManagementDataStoreBL.GetNextFreeName("Benutzer", New Func(Of String, Object)(AddressOf uc.GetUser), "{0}"), String.Empty, False, False, False, False)

            End Using

            ' The dialog returns a nullable Boolean, so both Nothing and False mean the user was
            ' not confirmed.
            Dim newUserOK = OpenNewPasswordWindow(newUser, NewPasswordWindowVM.Mode.CreateUser)
            If newUserOK.HasValue AndAlso newUserOK.Value Then

                Using context = ApplicationInfo.GetInfo().ProjektManagementDataStore

                    ' The dialog may have set a group membership on the temporary user. Only the
                    ' first membership is passed on, and Nothing is passed when there is none.
                    Dim currentUserGroup As UserGroup = If(newUser.UserUserGroup.FirstOrDefault().IsNotNull(), newUser.UserUserGroup.First().UserGroup, Nothing)

                    Dim userBusinessLayer As New ProjektManagementDataStoreBL(context)


                    ' The stored user is rebuilt from the temporary user's name, password, Admin,
                    ' Project and City values plus that one group.
                    Dim createdUser As User = userBusinessLayer.CreateUser(newUser.Name, newUser.Password, newUser.Admin, newUser.Project, newUser.City, currentUserGroup)

                    ' This selects the Id of every address-config entry flagged Default. Each Id
                    ' is treated as the number of an address column.
                    Dim result = (From uac In context.UserAddressDataConfig Where uac.Default = True Select uac.Id).ToList

                    If result.Count > 0 Then
                        For Each entry In result

                            Dim data As String = String.Empty

                            ' Ids 1 to 20 each copy the matching AddressColumnN value from the
                            ' first row the User query returns. Any other Id matches no Case and
                            ' is ignored. For example, default Ids {2, 5} copy only AddressColumn2
                            ' and AddressColumn5.
                            Select Case entry

                                Case 1
                                    data = (From u In context.User Select u.AddressColumn1).First
                                    createdUser.AddressColumn1 = data
                                Case 2
                                    data = (From u In context.User Select u.AddressColumn2).First
                                    createdUser.AddressColumn2 = data
                                Case 3
                                    data = (From u In context.User Select u.AddressColumn3).First
                                    createdUser.AddressColumn3 = data
                                Case 4
                                    data = (From u In context.User Select u.AddressColumn4).First
                                    createdUser.AddressColumn4 = data
                                Case 5
                                    data = (From u In context.User Select u.AddressColumn5).First
                                    createdUser.AddressColumn5 = data
                                Case 6
                                    data = (From u In context.User Select u.AddressColumn6).First
                                    createdUser.AddressColumn6 = data
                                Case 7
                                    data = (From u In context.User Select u.AddressColumn7).First
                                    createdUser.AddressColumn7 = data
                                Case 8
                                    data = (From u In context.User Select u.AddressColumn8).First
                                    createdUser.AddressColumn8 = data
                                Case 9
                                    data = (From u In context.User Select u.AddressColumn9).First
                                    createdUser.AddressColumn9 = data
                                Case 10
                                    data = (From u In context.User Select u.AddressColumn10).First
                                    createdUser.AddressColumn10 = data
                                Case 11
                                    data = (From u In context.User Select u.AddressColumn11).First
                                    createdUser.AddressColumn11 = data
                                Case 12
                                    data = (From u In context.User Select u.AddressColumn12).First
                                    createdUser.AddressColumn12 = data
                                Case 13
                                    data = (From u In context.User Select u.AddressColumn13).First
                                    createdUser.AddressColumn13 = data
                                Case 14
                                    data = (From u In context.User Select u.AddressColumn14).First
                                    createdUser.AddressColumn14 = data
                                Case 15
                                    data = (From u In context.User Select u.AddressColumn15).First
                                    createdUser.AddressColumn15 = data
                                Case 16
                                    data = (From u In context.User Select u.AddressColumn16).First
                                    createdUser.AddressColumn16 = data
                                Case 17
                                    data = (From u In context.User Select u.AddressColumn17).First
                                    createdUser.AddressColumn17 = data
                                Case 18
                                    data = (From u In context.User Select u.AddressColumn18).First
                                    createdUser.AddressColumn18 = data
                                Case 19
                                    data = (From u In context.User Select u.AddressColumn19).First
                                    createdUser.AddressColumn19 = data
                                Case 20
                                    data = (From u In context.User Select u.AddressColumn20).First
                                    createdUser.AddressColumn20 = data

                            End Select

                        Next
                    End If

                    ' The new user joins "Jeder" only when exactly one group has that name. With
                    ' zero or several such groups, no membership is added.
                    Dim currentUserGroupCount As Integer = (From ug In context.UserGroup Where ug.Name = "Jeder").Count

                    If (currentUserGroupCount = 1) Then
                        Dim allUsers = (From ug In context.UserGroup Where ug.Name = "Jeder" Select ug).First

                        Dim everyUserInUG As UserUserGroup = UserUserGroup.CreateUserUserGroup(Guid.NewGuid())
                        everyUserInUG.User = createdUser
                        everyUserInUG.UserGroup = allUsers

                        context.AddToUserUserGroup(everyUserInUG)
                        ' This SaveChanges also writes the address defaults set above; when the
                        ' group check fails, the Else branch below saves them instead.
                        context.SaveChanges()

                        Dim createdUserItem As New UserTreeViewItem With {.User = createdUser, .InterfaceName = "default"}

                    Else
                        ' This save writes the new user's address defaults when no membership was
                        ' added.
                        context.SaveChanges()
                    End If


                    ' Reloads the tree with the newly created user passed as the item to show.
                    RefreshUserData(createdUser, Nothing)

                End Using

            End If

        End Sub

        ''' <summary>
        ''' The business layer creates the group, and the new group is handed to RefreshUserData
        ''' before the layer is disposed.
        ''' </summary>
        Private Sub ExecuteAddUserGroupCommand()
            Using uc = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL

                Dim newUserGroup As UserGroup = uc.CreateUserGroup()

                RefreshUserData(Nothing, newUserGroup)

            End Using
        End Sub

        ''' <summary>
        ''' The order of the tests matters. A user whose parent is a group item also passes the
        ''' plain user test, so the user-in-group case must come first. Selecting a user under a
        ''' group therefore removes only that membership, and a user outside any group is deleted
        ''' outright. Any exception is shown to the user instead of propagating.
        ''' </summary>
        Public Sub ExecuteDeleteCommand()
            Try
                If TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                    DeleteUserGroup()
                ElseIf TypeOf SelectedTreeViewItem Is UserTreeViewItem AndAlso TypeOf (CType(SelectedTreeViewItem, UserTreeViewItem)).Parent Is UserGroupTreeViewItem Then
                    DeleteUserFromUserGroup()
                ElseIf TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                    DeleteUser()
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Runs only when a user item is selected; any other selection does nothing.
        ''' </summary>
        Private Sub ExecuteDeleteStileCommand()
            Try
                If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                    DeleteStileUser()
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub
#End Region

#Region "DeleteCommand Actions"

        ''' <summary>
        ''' Deletes the selected group after confirmation, together with all of its user
        ''' assignments.
        ''' </summary>
        Private Sub DeleteUserGroup()

            Dim userGroupItem = CType(SelectedTreeViewItem, UserGroupTreeViewItem)

            ' "Administratoren" and "Jeder" are refused with a warning before any dialog or
            ' database access.
            Select Case userGroupItem.UserGroup.Name
                Case "Administratoren", "Jeder"
                    Helper.MessageBoxWarning($"Die Gruppe {userGroupItem.UserGroup.Name.Highlight()} kann nicht gelöscht werden!")
                    Return
            End Select

            Dim messagetest = $"Möchten Sie die Benutzergruppe {userGroupItem.UserGroup.Name.Highlight()} mit allen Benutzerzuordnungen wirklich entfernen?"

            If Helper.MessageBoxYesNo(messagetest, title:=Nothing, TaskDialog.TaskDialogIcon.FatalError) = MessageBoxResult.Yes Then

                ' The preceding element is captured before deletion so the selection can move
                ' there once the group is gone.
                Dim neuer_selektierter = GetElementBefore(userGroupItem)

                Dim groupToDelete As UserGroup

                Using context = ApplicationInfo.GetInfo().ProjektManagementDataStore


                    ' Memberships are deleted only when the tree item shows children. They are
                    ' queried from the database by group id, so the current stored rows are
                    ' removed.
                    If userGroupItem.Children.Count > 0 Then
                        For Each obj In (From uug In context.UserUserGroup Where uug.UserGroup.UserGroupID = userGroupItem.UserGroup.UserGroupID).ToList
                            context.DeleteObject(obj)
                        Next
                    End If

                    ' The group is loaded again in this context because DeleteObject works on an
                    ' entity attached to the context doing the delete. The tree item's group came
                    ' from elsewhere. First throws if the group no longer exists.
                    groupToDelete = (From ug In context.UserGroup Where ug.UserGroupID = userGroupItem.UserGroup.UserGroupID).Select(Function(ug) ug).First

                    context.DeleteObject(groupToDelete)
                    ' One SaveChanges commits both the membership deletions and the group
                    ' deletion.
                    context.SaveChanges()

                End Using

                ' The refresh runs after the context is disposed and selects the element captured
                ' before the delete.
                RefreshUserData(neuer_selektierter)
            End If
        End Sub
#End Region

    End Class
End Namespace
