' Carries out the user-management commands of the view model: each command reads the current tree
' or collection selection, opens a modal dialog owned by the window that hosts Owner, writes
' through a short-lived ProjektManagementDataStoreBL when it changes stored data, and then reloads
' the affected user, authorization or group-collection data. Most command bodies catch exceptions
' and show them through Fehler.Message.Show, so a failed dialog or save leaves the view as it was.
' The class also acts as the drop target for the user tree: DragOver and Drop accept only user
' items dragged onto a user group, or onto a user that sits inside a group.
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.Project.Management.Client.Windows
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.ViewModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.Resources
Imports CynoDor.SharedUI.Windows
Imports CynoDor.Project.Management.Client.Windows.Customization

Namespace UserManagement.ViewModel

    Partial Public Class UserManagementVM
        Inherits ViewModelBase
        Implements IDropTarget

#Region "Private Fields"

#End Region

#Region "Command Methods"

        ''' <summary>
        ''' The dialog depends on the selected tree item's type: a user gets the AddUserToUserGroup
        ''' dialog, a user group gets an AssignmentWindow, and any other selection does nothing.
        ''' </summary>
        Private Sub ExecuteAddToUserGroupCommand()

            Try
                If TypeOf SelectedTreeViewItem Is UserTreeViewItem Then

                    Dim dlg As New AddUserToUserGroup(CType(SelectedTreeViewItem, UserTreeViewItem))
                    If Owner.IsNotNull Then dlg.Owner = Window.GetWindow(Owner)
                    dlg.ShowDialog()
                    ' User data is reloaded after the user dialog closes, whatever button was
                    ' used.
                    RefreshUserData()

                ElseIf TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then

                    Dim assignmentWnd As New AssignmentWindow(New AssignUserToUserGroupVM(SelectedTreeViewItem))
                    If Owner.IsNotNull Then assignmentWnd.Owner = Window.GetWindow(Owner)

                    If assignmentWnd.IsNull Then
                        Return
                    End If

                    assignmentWnd.ShowDialog()

                    ' For the group branch, a reload happens only when the assignment window
                    ' reports DataChanged, so cancelling skips the refresh.
                    If assignmentWnd.DataChanged Then
                        RefreshUserData()
                    End If

                End If

            Catch ex As Exception

                Fehler.Message.Show(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Assigns data groups to the selected user or user group; the selected item is passed
        ''' unchanged to AssignDataGroupToUserOrUserGroupVM.
        ''' </summary>
        Private Sub ExecuteAddGroupCommand()

            Try

                Dim assignmentWnd As New AssignmentWindow(New AssignDataGroupToUserOrUserGroupVM(SelectedTreeViewItem))

                If assignmentWnd.IsNull Then
                    Return
                End If

                If Owner.IsNotNull Then assignmentWnd.Owner = Window.GetWindow(Owner)
                assignmentWnd.ShowDialog()

                ' Authorization data is reloaded even when the dialog was cancelled.
                RefreshUserGroupAuthorizationData()

            Catch ex As Exception

                Fehler.Message.Show(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Copies the selected user inside one data-store session and asks for the copy's password;
        ''' the copy is saved before the answer is checked, so a declined dialog needs a separate
        ''' delete.
        ''' </summary>
        Private Sub ExecuteCopyUserCommand()

            Dim usertvi = TryCast(SelectedTreeViewItem, UserTreeViewItem)
            If usertvi Is Nothing Then
                Return
            End If

            Dim usr = usertvi.User

            Using oProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

                'Um den "Ersteller"-User ins Treeview aufzunehmen, diesen neu selektieren:
                Dim olduser = oProjektManagementDataStore.GetUser(usr.UserID)
                ' Loading the original user's group memberships here lets RefreshUserData rebuild
                ' the tree around that user afterwards.
                olduser.UserUserGroup.LazyLoad()

                Dim newuser = oProjektManagementDataStore.CopyUser(usr.UserID)

                ' GetValueOrDefault turns a dialog closed without a result (Nothing) into False,
                ' so closing the window counts the same as cancelling.
                Dim btn = OpenNewPasswordWindow(newuser, NewPasswordWindowVM.Mode.EditUser).GetValueOrDefault()
                oProjektManagementDataStore.SaveChanges()

                If btn = False Then

                    oProjektManagementDataStore.Dispose() 'loescht sonst User, wenn im Passwortdlg nicht ok geklickt wurde

                    ' A second, fresh data store loads the already saved copy by its ID and
                    ' deletes it, removing the copy when no password was confirmed.
                    Using oProjektManagementDataStore2 = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                        Dim newuser2 = oProjektManagementDataStore2.GetUser(newuser.UserID)
                        oProjektManagementDataStore2.DeleteObject(newuser2)
                        oProjektManagementDataStore2.SaveChanges()
                    End Using

                End If

                ' The view is reloaded with the original user passed as the item to reselect.
                RefreshUserData(olduser, Nothing)

            End Using

        End Sub

        ''' <summary>
        ''' Builds a rights PDF for the selected user group or user; the two-button prompt picks
        ''' between the current selection and every entry of that kind.
        ''' </summary>
        Private Sub ExecuteReportUserRightsCommand()

            If TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                Dim openGroups As New List(Of Guid)
                Dim btnresult = Helper.ShowMessageTwoButtons("Report", "/CynoDor.Management;component/Images/report.png", "Report für Benutzergruppe erstellen", "Für gewählte Benutzergruppe", "Für alle Benutzergruppen")

                If btnresult = MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum.Button1 Then
                    ' Button1 puts only the selected group's Id in the list; for Button2 the list
                    ' stays empty and is passed as is, so an empty list stands for "all user
                    ' groups". Any other result creates no report.
                    openGroups.Add(DirectCast(SelectedTreeViewItem, UserGroupTreeViewItem).Id)
                    StartCreatingUserGroupRightsReport(openGroups)
                ElseIf btnresult = MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum.Button2 Then
                    StartCreatingUserGroupRightsReport(openGroups)
                End If

            ElseIf TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                Dim collectionUsers As New List(Of Guid)
                Dim btnresult = Helper.ShowMessageTwoButtons("Report", "/CynoDor.Management;component/Images/report.png", "Report für Benutzer erstellen", "Für gewählten Benutzer", "Für alle Benutzer")

                If btnresult = MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum.Button1 Then
                    ' The ID comes from SelectedUser rather than from the tree item that was
                    ' type-checked above.
                    collectionUsers.Add(SelectedUser.User.UserID)
                    StartCreatingUserRightsReport(collectionUsers)
                ElseIf btnresult = MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum.Button2 Then
                    StartCreatingUserRightsReport(collectionUsers)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Shows the wait cursor while the user-rights PDF is generated; the Finally block restores
        ''' the default cursor even when creation throws.
        ''' </summary>
        Private Sub StartCreatingUserRightsReport(ByRef openusers As List(Of Guid))
            Try
                Forms.Cursor.Current = Forms.Cursors.WaitCursor
                Dim userReport As New UserRightsReportPdf
                userReport.CreateUserRightsPdf(openusers)

            Catch ex As Exception
                Fehler.Message.Show(ex)
            Finally
                Forms.Cursor.Current = Forms.Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Same flow as StartCreatingUserRightsReport, but calls CreateUserGroupRightsPdf with
        ''' group IDs.
        ''' </summary>
        Private Sub StartCreatingUserGroupRightsReport(ByRef openGroups As List(Of Guid))
            Try
                Forms.Cursor.Current = Forms.Cursors.WaitCursor
                Dim userReport As New UserRightsReportPdf
                userReport.CreateUserGroupRightsPdf(openGroups)

            Catch ex As Exception
                Fehler.Message.Show(ex)
            Finally
                Forms.Cursor.Current = Forms.Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the selected group collection after a yes/no warning; any answer other than Yes
        ''' leaves the data untouched.
        ''' </summary>
        Public Sub ExecuteDeleteGroupCollectionCommand()

            Try
                Dim groupColl = SelectedGroupCollectionItem.GroupCollection
                Dim buttN = String.Format("Möchten Sie die Collection {0} wirklich löschen?", groupColl.Name.Highlight)

                If [Shared].Helper.MessageBoxYesNo(buttN, title:=Nothing, TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.Yes Then

                    Using oProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                        oProjektManagementDataStore.DeleteGroupCollection(groupColl.GroupCollectionID)
                        oProjektManagementDataStore.SaveChanges()
                    End Using

                    ' The refresh runs after the Using block, so it reads data that has already
                    ' been saved and the store has been disposed.
                    RefreshGroupCollectionData()
                End If

            Catch ex As Exception

                Fehler.Message.Show(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Renames the selected group collection through EnterNameDialog, checking the new name
        ''' against the names of all other collections.
        ''' </summary>
        Private Sub ExecuteRenameGroupCollectionCommand()

            Try
                Dim oEnterNameDialog As New EnterNameDialog()

                Dim coll = SelectedGroupCollectionItem.GroupCollection

                ' The collection being renamed is left out of the comparison list, so keeping its
                ' current name is not treated as a duplicate.
                Dim groupCollColl = (From gcd In UserGroupCollectionData.OfType(Of GroupCollectionTreeViewItem)()
                                     Where gcd.GroupCollection.GroupCollectionID <> coll.GroupCollectionID
                                     Select gcd.GroupCollection).ToList()

                Dim CollectionNames = (From grpcol In groupCollColl
                                       Select grpcol.Name).ToList()

                ' With AllowOverride off, the dialog is given no option to reuse a name that is
                ' already in CompareList.
                oEnterNameDialog.ViewModel.AllowOverride = False
                oEnterNameDialog.ViewModel.CompareList = CollectionNames
                oEnterNameDialog.ViewModel.Name = coll.Name
                oEnterNameDialog.ViewModel.User = SelectedUser.User

                If Owner.IsNotNull Then oEnterNameDialog.Owner = Window.GetWindow(Owner)

                If oEnterNameDialog.ShowDialog() = True Then
                    Using oProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

                        ' The collection is loaded again from this store and renamed there, so
                        ' only the stored copy is changed before SaveChanges.
                        Dim storedCollection = oProjektManagementDataStore.GetGroupCollection(coll.GroupCollectionID)
                        storedCollection.Name = oEnterNameDialog.ViewModel.Name

                        ' When the dialog marks the collection as the start collection, its ID is
                        ' stored as a string in SelectedUser.StartGroupCollection.
                        If oEnterNameDialog.ViewModel.HasStartGroupCollection Then
                            SelectedUser.StartGroupCollection = coll.GroupCollectionID.ToString
                        End If

                        oProjektManagementDataStore.SaveChanges()

                    End Using

                    RefreshGroupCollectionData()
                End If

            Catch ex As Exception

                Fehler.Message.Show(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Assigns users or user groups to the selected group collection; the selected user group
        ''' is passed only when IsUsergroupSelected is true, otherwise Nothing.
        ''' </summary>
        Private Sub ExecuteUserCollectionCommand()

            Try
                Dim GroupCol = SelectedGroupCollectionItem.GroupCollection

                Dim selectedUserGroup As UserGroup
                If IsUsergroupSelected Then
                    Dim groupItem = CType(SelectedTreeViewItem, UserGroupTreeViewItem)
                    selectedUserGroup = groupItem.UserGroup
                Else
                    selectedUserGroup = Nothing
                End If

                ' The extra Visibility.Visible argument is passed only by this command among the
                ' AssignmentWindow calls here.
                Dim assignmentWnd As New AssignmentWindow(New AssignUserOrUserGroupToGroupCollectionVm(GroupCol, SelectedUser.User, selectedUserGroup), Visibility.Visible)
                If assignmentWnd.IsNull Then
                    Return
                End If

                If Owner.IsNotNull Then assignmentWnd.Owner = Window.GetWindow(Owner)
                assignmentWnd.ShowDialog()
                ' Group-collection data is reloaded after the dialog closes, whether or not
                ' anything changed.
                RefreshGroupCollectionData()

            Catch ex As Exception

                Fehler.Message.Show(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Opens the archiving dialog for the selected group collection and reloads the collection
        ''' list when it closes.
        ''' </summary>
        Private Sub ExecuteArchiveCollectionCommand()
            Try
                Dim GroupCol = SelectedGroupCollectionItem.GroupCollection
                Dim ArchWnd As New Archiving.ArchivingDlg(GroupCol)
                If ArchWnd.IsNull Then
                    Return
                End If

                If Owner.IsNotNull Then ArchWnd.Owner = Window.GetWindow(Owner)
                ArchWnd.ShowDialog()
                RefreshGroupCollectionData()

            Catch ex As Exception

                Fehler.Message.Show(ex)

            End Try
        End Sub

        ''' <summary>
        ''' Unlike most commands here, this one has no Try block, so a failure in the address dialog
        ''' or the refresh is not shown through Fehler.Message.
        ''' </summary>
        Private Sub ExecuteEditAddressConfigCommand()

            Dim oUserAddressConfigWindow As New UserAddressConfigWindow(SelectedUser.User)
            If Owner.IsNotNull Then oUserAddressConfigWindow.Owner = Window.GetWindow(Owner)

            oUserAddressConfigWindow.ShowDialog()

            RefreshAddressControls()
            ' Passing the selected user reloads the user tree with that user as the item to
            ' reselect.
            RefreshUserData(SelectedUser.User, Nothing)

        End Sub

        Private Sub ExecuteNewPasswordCommand()

            ' Only a UserTreeViewItem can have its password set; any other selection, or none,
            ' returns at once.
            If SelectedTreeViewItem Is Nothing OrElse TypeOf SelectedTreeViewItem IsNot UserTreeViewItem Then
                Return
            End If

            With CType(SelectedTreeViewItem, UserTreeViewItem)
                Dim usr = .User

                OpenNewPasswordWindow(usr, NewPasswordWindowVM.Mode.SetPassword)
                ' The user is passed ByRef, so if the dialog replaces the reference, the tree item
                ' is given the new object.
                .User = usr
            End With

        End Sub

        ''' <summary>
        ''' Returns the dialog's ShowDialog result: True, False or Nothing. If the dialog throws,
        ''' the error is shown and False is returned, which ExecuteCopyUserCommand treats as a
        ''' cancel.
        ''' </summary>
        Private Function OpenNewPasswordWindow(ByRef usr As User, Optional mode As NewPasswordWindowVM.Mode = NewPasswordWindowVM.Mode.CreateUser) As Boolean?

            Try
                Dim dlg As New NewPasswordWindow(usr, mode)
                If Owner.IsNotNull Then dlg.Owner = Window.GetWindow(Owner)
                Dim btn = dlg.ShowDialog()

                Return btn

            Catch ex As Exception
                Fehler.Message.Show(ex)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Finds the neighbour to select when elm goes away: the item just before it, or the one
        ''' after it when elm is first. Example: index 3 gives index 2, and index 0 gives index 1.
        ''' </summary>
        Private Function GetElementBefore(elm As TreeViewItemViewModel) As TreeViewItemViewModel
            Dim parent = elm.Parent

            If parent.IsNull Then
                Dim idx = UserData.IndexOf(elm)
                ' A root item that is the only entry in the view has no neighbour, so the result
                ' is Nothing.
                If _userDataView.Count > 1 Then
                    Return DirectCast(_userDataView.GetItemAt(If(idx = 0, 1, idx - 1)), TreeViewItemViewModel)
                Else
                    Return Nothing
                End If
            Else
                Dim idx = parent.Children.IndexOf(elm)
                If parent.Children.Count > 1 Then
                    Return parent.Children(If(idx = 0, 1, idx - 1))
                Else
                    ' A child with no siblings falls back to its parent.
                    Return parent
                End If
            End If
        End Function

        ''' <summary>
        ''' Only UserTreeViewItem data gets a drop effect: Move with Highlight over a user group, or
        ''' Move with Insert over a user inside a group. For any other target no effect or adorner
        ''' is set here.
        ''' </summary>
        Public Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver

            If TypeOf dropInfo.Data Is UserTreeViewItem Then
                If TypeOf dropInfo.TargetItem Is UserGroupTreeViewItem Then
                    dropInfo.DropTargetAdorner = DropTargetAdorners.Highlight
                    dropInfo.Effects = DragDropEffects.Move
                ElseIf TypeOf dropInfo.TargetItem Is UserTreeViewItem AndAlso TypeOf CType(dropInfo.TargetItem, UserTreeViewItem).Parent Is UserGroupTreeViewItem Then
                    dropInfo.DropTargetAdorner = DropTargetAdorners.Insert
                    dropInfo.Effects = DragDropEffects.Move
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the same target rules as DragOver: the group is either the target itself or the
        ''' parent of the user that was dropped on. Any other target returns without change, and
        ''' valid drops go to AddUser2UserGroup.
        ''' </summary>
        Public Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop

            If TypeOf dropInfo.Data Is UserTreeViewItem Then

                Dim droppedItem As UserTreeViewItem = dropInfo.Data

                Dim groupItem As UserGroupTreeViewItem

                If TypeOf dropInfo.TargetItem Is UserGroupTreeViewItem Then
                    groupItem = dropInfo.TargetItem
                ElseIf TypeOf dropInfo.TargetItem Is UserTreeViewItem Then
                    Dim usergroup2 As UserTreeViewItem = dropInfo.TargetItem
                    If TypeOf usergroup2.Parent Is UserGroupTreeViewItem Then
                        groupItem = usergroup2.Parent
                    Else
                        Return
                    End If
                Else
                    Return
                End If

                AddUser2UserGroup(droppedItem.User, groupItem.UserGroup)
            End If
        End Sub

#End Region

    End Class

End Namespace
