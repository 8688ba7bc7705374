' A WPF view model for the assignment window, in which users and user groups are picked to receive
' a copy of a group collection. The constructor keeps the collection and puts it in the
' application-wide CopyObject slot. It then fills the source list with user groups (except
' "jeder") and users, minus the passed user or group. The move overrides shift items between the
' source and target lists and keep selection and the letter navigators in step. SaveCollection
' reads CopyObject back, offers read rights for groups each target lacks, copies the collection
' per target and closes the assignment windows.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.ViewModel

Namespace UserManagement.ViewModel

	Public Class AssignUserOrUserGroupToGroupCollectionVm
		Inherits Windows.ViewModel.AssignmentWindowVM

		#Region " Constructor "

		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="gc">Die Gruppensammlung</param>
		Public Sub New(gc As ManagementData.GroupCollection, usr As ManagementData.User, usrgrp As ManagementData.UserGroup)
			' With no collection the constructor stops here, so titles, source list and CopyObject
			' all stay unset.
			If ObjectExtensions.IsNull(gc) Then
				Exit Sub
			End If

			Me.GroupCollection = gc

			Me.User = usr
			Me.UserGroup = usrgrp

			Me.TitleText = String.Format("Collection kopieren {0}", CynoDor.Extensions.StringExtensions.Highlight(gc.Name))
			Me.Icon = "/CynoDor.Management;component/Images/workbook.png"
			Me.DescriptionText = "Bitte wählen Sie die Benutzer oder  Benutzergruppen aus, die Sie hinzufügen möchten."
			Me.SourceHeaderText = "Benutzer / Benutzergruppen"
			Me.TargetHeaderText = "Ausgewählte Benutzer / Benutzergruppen"

			' RefreshSourceData(Nothing) fills the source without selecting anything. Copyobj must
			' run before SaveCollection, which reads the collection back from CopyObject.
			' RefreshTargetData(Nothing) has no effect, because it only acts on a non-null item.
			RefreshSourceData(Nothing)
			Me.Copyobj(Me.GroupCollection)
			RefreshTargetData(Nothing)
		End Sub

		''' <summary>
		''' Stores the collection in the shared ApplicationInfo CopyObject, where SaveCollection
		''' casts it back to GroupCollection. Errors are shown through Fehler.Message.Show and are
		''' not rethrown.
		''' </summary>
		Private Sub Copyobj(gc As ManagementData.GroupCollection)
			Try
				ApplicationInfo.GetInfo().CopyObject = gc
			Catch ex As Exception
				Fehler.Message.Show(ex)
			End Try
		End Sub
		#End Region

		#Region " Properties "

		Private Property GroupCollection As ManagementData.GroupCollection

		''' <summary>
		''' RefreshSourceData uses User only when UserGroup is Nothing, to find the source entry to
		''' leave out.
		''' </summary>
		Private Property User As ManagementData.User
		Private Property UserGroup As ManagementData.UserGroup

		#End Region

		#Region " Overrides "

		''' <summary>
		''' Rebuilds SourceData from the data store on each call: all user groups first, then all
		''' users, each sorted by name. Any exception is shown to the user and leaves SourceData as
		''' it was before the failing step.
		''' </summary>
		Protected Overrides Sub RefreshSourceData(itemToSelect As BaseTreeViewItem)
			Try
				Using GAPMDS As ManagementData.CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
					' The inner ToList runs the "jeder" filter in the store, so the ordering and
					' ProtectedLoadUserGroupUserUserGroup run in memory on the loaded groups.
					Dim lUserGroups As List(Of ManagementData.UserGroup) = (From lug In (From ug In GAPMDS.UserGroup
																						 Where ug.Name.ToLower() <> "jeder").ToList()
																			Order By lug.Name
																			Select ProtectedLoadUserGroupUserUserGroup(lug)).ToList()

					Dim lUserGroupTreeViewItems As New List(Of UserGroupTreeViewItem)

					For Each ug As ManagementData.UserGroup In lUserGroups
						' DbUsers for each group tree item comes from the UserUserGroup join rows
						' loaded just above.
						Dim lUsers As List(Of ManagementData.User) = (From usrug In ug.UserUserGroup
																	  Select usrug.User).ToList()

						lUserGroupTreeViewItems.Add(New UserGroupTreeViewItem() With {.UserGroup = ug, .DbUsers = lUsers})
					Next

					Dim lUsers2 As List(Of UserTreeViewItem) = (From u In GAPMDS.User
																Order By u.Name
																Select New UserTreeViewItem With {.User = u}).ToList()

					Dim lTreeViewItems As New ObjectModel.ObservableCollection(Of BaseTreeViewItem)
					' Groups are added before users, so groups head the list.
					lTreeViewItems.AddRangeUnique(lUserGroupTreeViewItems.Cast(Of BaseTreeViewItem)())
					lTreeViewItems.AddRangeUnique(lUsers2.Cast(Of BaseTreeViewItem)())

					Me.SourceData = lTreeViewItems

					Dim item As BaseTreeViewItem

					' The user or group passed to the constructor is removed from the source by
					' Id. UserGroup takes precedence when both are set.
					If ObjectExtensions.IsNull(Me.UserGroup) Then
						item = Me.SourceData.FirstOrDefault(Function(i) i.Id = Me.User.UserID)
					Else
						item = Me.SourceData.FirstOrDefault(Function(i) i.Id = Me.UserGroup.UserGroupID)
					End If

					If ExtensionFunctions.IsNotNull(item) Then
						Me.SourceData.Remove(item)
						Me.TargetLetterNavigator.TreeViewItems = New SharedUI.Tools.EnumerableWrapper(Of BaseTreeViewItem)(_targetDataView)
					End If

					' Entries already in TargetData are taken out of the rebuilt source by Id, so
					' an entry never shows on both sides.
					If ExtensionFunctions.IsNotNull(Me.TargetData) Then
						For Each itemVM As BaseTreeViewItem In Me.TargetData
							Dim itemToDelete As BaseTreeViewItem = Me.SourceData.FirstOrDefault(Function(i) i.Id = itemVM.Id)

							If ExtensionFunctions.IsNotNull(itemToDelete) Then
								Me.SourceData.Remove(itemToDelete)
								Me.TargetLetterNavigator.TreeViewItems = New SharedUI.Tools.EnumerableWrapper(Of BaseTreeViewItem)(_targetDataView)
							End If
						Next
					End If

					' Selection is matched by Id because the rebuild creates new tree item
					' objects.
					If ExtensionFunctions.IsNotNull(itemToSelect) Then
						' Element das selektiert werden soll
						Dim prjGrpItem As BaseTreeViewItem = Me.SourceData.FirstOrDefault(Function(i) i.Id = itemToSelect.Id)

						If ExtensionFunctions.IsNotNull(prjGrpItem) Then
							prjGrpItem.IsSelected = True
							Me.LetterNavigator.SelectedNode = prjGrpItem
						End If
					End If

				End Using
			Catch ex As Exception
				Fehler.Message.Show(ex)
			End Try

		End Sub

		''' <summary>
		''' Selects the target entry whose Id matches. TargetData itself is not reloaded. If several
		''' entries share the Id, the first by name wins.
		''' </summary>
		Protected Overrides Sub RefreshTargetData(itemToSelect As BaseTreeViewItem)
			If ExtensionFunctions.IsNotNull(itemToSelect) Then
				' Element das selektiert werden soll
				Dim prjGrpItem As BaseTreeViewItem = (From g In Me.TargetData
													  Where g.Id = itemToSelect.Id
													  Order By g.Name
													  Select g).FirstOrDefault()

				If ExtensionFunctions.IsNotNull(prjGrpItem) Then
					prjGrpItem.IsSelected = True
					Me.TargetLetterNavigator.SelectedNode = prjGrpItem
				End If
			End If
		End Sub

		''' <summary>
		''' Causes the "UserUserGroup"-related collection to be read.
		''' </summary>
		''' <param name="userGr">Usergroup.</param>
		''' <returns>Query result.</returns>
		Private Function ProtectedLoadUserGroupUserUserGroup(ByRef userGr As ManagementData.UserGroup) As ManagementData.UserGroup
			' Loads the group's join rows, then each row's User reference and that user's
			' UserAppData. The same instance is returned so the method can be used inside a LINQ
			' Select.
			userGr.UserUserGroup.LazyLoad()

			For Each usg As ManagementData.UserUserGroup In userGr.UserUserGroup
				usg.UserReference.LazyLoad()
				usg.User.UserAppData.LazyLoad()
			Next

			Return userGr
		End Function

		Protected Overrides Sub MoveSelectedSourceToTarget(itemtoMove As BaseTreeViewItem)
			' TargetData is created on the first move.
			If ObjectExtensions.IsNull(Me.TargetData) Then
				Me.TargetData = New ObjectModel.ObservableCollection(Of BaseTreeViewItem)
			End If

			' The item is appended, the target navigator is rebuilt over _targetDataView, and the
			' item is then selected by Id.
			If ExtensionFunctions.IsNotNull(itemtoMove) Then
				Me.TargetData.Add(itemtoMove)
				Me.TargetLetterNavigator.TreeViewItems = New SharedUI.Tools.EnumerableWrapper(Of BaseTreeViewItem)(_targetDataView)
			End If
			If ExtensionFunctions.IsNotNull(itemtoMove) Then
				Dim itemToSelect As BaseTreeViewItem = (From g In Me.TargetData
														Where g.Id = itemtoMove.Id
														Order By g.Name
														Select g).FirstOrDefault()
				If ExtensionFunctions.IsNotNull(itemToSelect) Then
					itemToSelect.IsSelected = True
					Me.TargetLetterNavigator.SelectedNode = itemToSelect
				End If
			End If


		End Sub

		Protected Overrides Sub SaveCollection(itemtoMove As BaseTreeViewItem)
			Using GAPDMBL As [Shared].ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
				' The collection comes from CopyObject set in the constructor. It is fetched again
				' by ID through the business layer so that its GroupCollectionGroup rows can be
				' loaded here.
				Dim targetGroupCollection As ManagementData.GroupCollection = CType(ApplicationInfo.GetInfo().CopyObject, ManagementData.GroupCollection)

				Dim selectedGroupCollection As ManagementData.GroupCollection = GAPDMBL.GetGroupCollection(targetGroupCollection.GroupCollectionID)
				selectedGroupCollection.GroupCollectionGroup.LazyLoad()
				If Me.TargetData IsNot Nothing Then
					For Each userTvi As BaseTreeViewItem In Me.TargetData
						If TypeOf (userTvi) Is UserTreeViewItem Then
							Dim tvi As UserTreeViewItem = CType(userTvi, UserTreeViewItem)
							If tvi IsNot Nothing Then
								'check if user has rights for groups from gcollection
								Dim selectedUser = tvi.User
								If ApplicationInfo.GetInfo().CopyObject IsNot Nothing AndAlso TypeOf (ApplicationInfo.GetInfo().CopyObject) Is ManagementData.GroupCollection Then
									Dim statusUserGroups As List(Of ManagementData.Group) = GAPDMBL.GetGroups(selectedUser).ToList()
									' Collection groups the user lacks are the collection's groups
									' minus those from GetGroups(user), shown by display name.
									' Example: the collection holds A, B and C and the user has A,
									' so the prompt lists B and C.
									Dim groupsOfNichtStatusGroupUser As String() = (selectedGroupCollection.GroupCollectionGroup.Select(Function(cgc) [Shared].ProjektManagementDataStoreBL.Group(cgc))).Except(statusUserGroups.Select(Function(g) g)).Select(Function(gnr) gnr.DisplayName).ToArray()
									If groupsOfNichtStatusGroupUser.Count > 0 Then
										Dim message As String = "Der gewählte Benutzer hat keine Rechte an folgenden Gruppen:" & Environment.NewLine & String.Join(", ", groupsOfNichtStatusGroupUser) & Environment.NewLine & "Soll dem Benutzer an den Gruppen das Leserecht gesetzt werden?"

										' Answering No returns from the whole method. This user
										' and all later target items are not copied, and the
										' windows stay open. Items saved earlier stay saved.
										If [Shared].Helper.MessageBoxYesNo(message, title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.No Then
											Return
										Else
											For Each grp As ManagementData.Group In (selectedGroupCollection.GroupCollectionGroup.Select(Function(cgc) [Shared].ProjektManagementDataStoreBL.Group(cgc))).Except(statusUserGroups.Select(Function(g) g)).Select(Function(gnr) gnr)
												' On Yes, each missing group gets a Read GroupUser
												' entry for the user before the copy.
												GAPDMBL.AddToGroupUser(grp.GroupID, selectedUser.UserID, ManagementData.GroupUserState.Read)
											Next
										End If
									End If

									' Each target is copied and saved on its own, so a later
									' failure does not undo earlier copies.
									GAPDMBL.CopyGroupCollection(targetGroupCollection, selectedUser, Nothing)
									GAPDMBL.SaveChanges()
								End If

							End If
						ElseIf TypeOf (userTvi) Is UserGroupTreeViewItem Then
							Dim tvi As UserGroupTreeViewItem = CType(userTvi, UserGroupTreeViewItem)
							' A group item is processed only if its tree item has children.
							If tvi.Children.Count > 0 Then
								Dim statusUserGroups As List(Of ManagementData.Group) = GAPDMBL.GetGroups(tvi.UserGroup).ToList()
								Dim groupsOfNichtStatusGroupUserGroup As String() = (selectedGroupCollection.GroupCollectionGroup.Select(Function(cgc) [Shared].ProjektManagementDataStoreBL.Group(cgc))).Except(statusUserGroups.Select(Function(g) g)).Select(Function(gnr) gnr.DisplayName).ToArray()
								If groupsOfNichtStatusGroupUserGroup.Count > 0 Then
									Dim message As String = String.Format("Die Benutzergruppe {0} hat keine Rechte an folgenden Gruppen:{1}{2}{3}Soll der Benutzergruppe an den Gruppen das Leserecht gesetzt werden?", tvi.UserGroup.Name.Highlight(), Environment.NewLine, String.Join(", ", groupsOfNichtStatusGroupUserGroup), Environment.NewLine)

									' Unlike the user branch, answering No here only skips
									' granting rights; the collection is still copied to the
									' group.
									If [Shared].Helper.MessageBoxYesNo(message, title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) = MessageBoxResult.Yes Then
										For Each grp As ManagementData.Group In (selectedGroupCollection.GroupCollectionGroup.Select(Function(cgc) [Shared].ProjektManagementDataStoreBL.Group(cgc))).Except(statusUserGroups.Select(Function(g) g)).Select(Function(gnr) gnr)
											Dim usergroupGroup As ManagementData.GroupUserGroup = GAPDMBL.CreateGroupUserGroup(grp.GroupID, tvi.UserGroup.UserGroupID)
											GAPDMBL.AddToGroupUserGroup(usergroupGroup)
										Next
									End If
								End If
								GAPDMBL.CopyGroupCollection(targetGroupCollection, Nothing, tvi.UserGroup)
								GAPDMBL.SaveChanges()
							End If
						End If
					Next
				End If

				' After all targets, every open window whose type name matches "AssignmentWindow"
				' through IsEqual is closed.
				For Each wnd As System.Windows.Window In System.Windows.Application.Current.Windows
					If wnd.GetType().Name.IsEqual("AssignmentWindow", True) Then
						wnd.Close()
					End If
				Next
			End Using
		End Sub

		''' <summary>
		''' Returns the item to the source, removes it from the target and selects a neighbour: the
		''' previous entry, or the second one when the first was removed. Example: target A, B, C;
		''' removing A (index 0) selects B (index 1), and removing C (index 2) selects B (index 1).
		''' </summary>
		Protected Overrides Sub MoveSelectedTargetToSource(itemToMove As BaseTreeViewItem)
			If ObjectExtensions.IsNull(Me.TargetData) Then
				Me.TargetData = New ObjectModel.ObservableCollection(Of BaseTreeViewItem)
			End If

			If ExtensionFunctions.IsNotNull(itemToMove) Then
				Me.SourceData.Add(itemToMove)
			End If

			Dim targetView As CollectionView = DirectCast(CollectionViewSource.GetDefaultView(Me.TargetData), CollectionView)

			Dim parentNode As SharedUI.ViewModel.TreeViewItemViewModel = If(ExtensionFunctions.IsNotNull(itemToMove), itemToMove.Parent, Nothing)

			If ObjectExtensions.IsNull(parentNode) Then
				' The index is taken from the default view before removal, so it still points at
				' the removed item.
				Dim index As Integer = targetView.IndexOf(itemToMove)

				If Me.TargetData.Count > 1 Then
					' Es gibt mindestens noch ein Element in der Liste
					Dim itemToSelect As BaseTreeViewItem = DirectCast(targetView.GetItemAt(If(index <= 0, 1, index - 1)), BaseTreeViewItem)

					If ExtensionFunctions.IsNotNull(itemToMove) Then
						Me.TargetData.Remove(itemToMove)
					End If

					Me.RefreshTargetData(itemToSelect)
				Else
					If ExtensionFunctions.IsNotNull(itemToMove) Then
						Me.TargetData.Remove(itemToMove)
					End If
					' When the removed item was the last one, nothing is selected.
					Me.RefreshTargetData(Nothing)
				End If

			Else
				' ParentNode ist vorhanden
				Dim index As Integer = parentNode.Children.IndexOf(itemToMove)

				If parentNode.Children.Count > 1 Then
					' Es gibt mindestens noch ein Element in der Liste
					Dim itemToSelect As BaseTreeViewItem = DirectCast(parentNode.Children(If(index <= 0, 1, index - 1)), BaseTreeViewItem)

					If ExtensionFunctions.IsNotNull(itemToMove) Then
						Me.TargetData.Remove(itemToMove)
					End If

					Me.RefreshTargetData(itemToSelect)
				Else
					If ExtensionFunctions.IsNotNull(itemToMove) Then
						Me.TargetData.Remove(itemToMove)
					End If
					Me.RefreshTargetData(DirectCast(parentNode, BaseTreeViewItem))
				End If

			End If

		End Sub

		''' <summary>
		''' Key presses are passed to the source navigator here, and to the target navigator in
		''' FindByTargetLetter.
		''' </summary>
		Public Overrides Sub FindByLetter(keyPressed As Key)
			Me.LetterNavigator.FindByLetter(keyPressed)
		End Sub

		Public Overrides Sub FindByTargetLetter(keyPressed As Key)
			Me.TargetLetterNavigator.FindByLetter(keyPressed)
		End Sub

		#End Region

	End Class

End Namespace
