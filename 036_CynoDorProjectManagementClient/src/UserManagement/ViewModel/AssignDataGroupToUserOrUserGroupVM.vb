' Runs a two-tree assignment window in which groups and group folders move between a source tree,
' filled from the data store's group query for one user or user group, and a target tree built
' from that user's GroupUser or that user group's GroupUserGroup links. The constructor picks the
' user or user group from the tree item it is given and loads both trees. Each move, by command or
' by drop, writes or deletes links in the data store, sets DataChanged and then rebuilds both
' trees. GetElementBefore reads the tree view as still displayed, before that side is rebuilt, to
' choose which neighbour to select afterwards. The two expansion flags are the state shared
' between GetElementBefore and the refresh methods, and they decide whether the reselected folder
' gets expanded.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem
Imports System.Windows
Imports System.Windows.Data

Namespace UserManagement.ViewModel

    ''' <summary>
    ''' Takes the two-tree layout, commands, data views and DataChanged from AssignmentWindowVM and
    ''' supplies the group-specific loading, selection and database writes.
    ''' </summary>
    Public Class AssignDataGroupToUserOrUserGroupVM
        Inherits AssignmentWindowVM

#Region "Constructor"

        ''' <summary>
        ''' Any item that is neither a user nor a user group item returns before texts are set or
        ''' data is loaded, leaving both User and UserGroup Nothing.
        ''' </summary>
        Public Sub New(tvi As BaseTreeViewItem)

            If TypeOf tvi Is UserTreeViewItem Then
                User = CType(tvi, UserTreeViewItem).User
                TargetHeaderText = $"Benutzer: {User.Name}"
            ElseIf TypeOf tvi Is UserGroupTreeViewItem Then
                UserGroup = CType(tvi, UserGroupTreeViewItem).UserGroup
                TargetHeaderText = $"Benutzergruppe: {UserGroup.Name}"
            Else
                Return
            End If

            TitleText = "Gruppenverwaltung"
            GroupText = "Gruppenverwaltung"
            Icon = "/CynoDor.Management;component/Images/layergroup.png"
            DescriptionText = "Bitte wählen Sie die Gruppen aus, die Sie dem Benutzer zuordnen möchten."
            SourceHeaderText = "vorhandene Gruppen"

            ' Both refreshes get Nothing, so each selects the first item of its view, or of its
            ' collection when the view is empty.
            RefreshSourceData(Nothing)
            RefreshTargetData(Nothing)

        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' The constructor sets at most one of User and UserGroup. Every query branches on which
        ''' one is set, and User is tested first wherever both are tested.
        ''' </summary>
        Private Property User As User


        Private Property UserGroup As UserGroup


        ''' <summary>
        ''' When True, the source refresh expands the reselected folder if it has children. The
        ''' source refresh sets it when it falls back to a parent, and GetElementBefore sets it per
        ''' branch. Only GetElementBefore clears it.
        ''' </summary>
        Private _cblSourceItemExpanded As Boolean = False

        ''' <summary>
        ''' Target-side counterpart of the source flag, read by RefreshTargetData and set by it and
        ''' by GetElementBefore.
        ''' </summary>
        Private _cblTargetItemExpanded As Boolean = False

        ''' <summary>
        ''' ExecuteMoveSelectedSourceToTargetCommand moves this item, not SelectedSourceItem, so a
        ''' nested group can be moved on its own.
        ''' </summary>
        Public Overrides Property SelectedSubSourceItem As TreeViewItemViewModel

            Get
                Return _selectedsubSourceItem
            End Get

            Set(value As TreeViewItemViewModel)
                _selectedsubSourceItem = value
                RaisePropertyChanged(NameOf(SelectedsubSourceItem))
            End Set
        End Property

        Private _selectedsubSourceItem As TreeViewItemViewModel


        Public Overrides Property SelectedsubTargetItem As TreeViewItemViewModel
            Get
                Return _selectedsubTargetItem
            End Get
            Set(value As TreeViewItemViewModel)
                _selectedsubTargetItem = value
                RaisePropertyChanged(NameOf(SelectedsubTargetItem))
            End Set
        End Property

        Private _selectedsubTargetItem As TreeViewItemViewModel

        ''' <summary>
        ''' Scratch lists rebuilt by each refresh: GroupData holds the flat group items and
        ''' MainItems the structured items GroupTreeHelper builds from them. Source and target
        ''' refreshes overwrite the same lists, so they hold only the data of the last refresh.
        ''' </summary>
        Private Property GroupData As List(Of GroupTreeViewItem)

        Private Property MainItems As List(Of BaseGroupTreeViewItem)

#End Region

#Region "Methods"
        ''' <summary>
        ''' Refresh Source data
        ''' </summary>
        ''' <param name="itemToSelect">Item which should be selected</param>
        Protected Overrides Sub RefreshSourceData(itemToSelect As BaseTreeViewItem)

            MainItems = New List(Of BaseGroupTreeViewItem)()
            GroupData = New List(Of GroupTreeViewItem)()

            ' Groupdata for SourceTreeview
            Dim tmpGroupTreeViewItem As IEnumerable(Of GroupTreeViewItem) = Nothing

            Using datastore = ApplicationInfo.GetInfo().ProjektManagementDataStore

                If User IsNot Nothing Then
                    ' Each group returned for the user is wrapped in a new GroupTreeViewItem. The
                    ' LINQ Select is deferred, so the wrapping happens at AddRangeUnique below
                    ' while the data store is still open.
                    tmpGroupTreeViewItem = datastore.GetInverseGroupsFromUser(User.UserID).[Select](Function(g) New GroupTreeViewItem() With {.Group = g})
                ElseIf UserGroup IsNot Nothing Then
                    tmpGroupTreeViewItem = datastore.GetInverseGroupsFromUserGroup(UserGroup.UserGroupID).[Select](Function(g) New GroupTreeViewItem() With {.Group = g})
                End If

                GroupData.AddRangeUnique(tmpGroupTreeViewItem.Cast(Of GroupTreeViewItem)())

                Using gth = New GroupTreeHelper(ApplicationInfo.GetInfo().ProjektManagementDataStore)
                    ' GroupTreeHelper arranges the flat groups into their folder structure, and
                    ' the source tree shows these structured items, not the flat list.
                    MainItems = gth.GetGroupsInStructure(GroupData).ToList()
                End Using

                Dim TmpSourceData As New ObservableCollection(Of BaseTreeViewItem)

                TmpSourceData.AddRangeUnique(MainItems.Cast(Of BaseTreeViewItem)())
                SourceData = TmpSourceData
                Dim itemselect As BaseTreeViewItem

                itemselect = Nothing

                ' Selection rule: with no item given, match by Id the first entry of the displayed
                ' view, or take the first item when the view is empty. With an item given, use its
                ' parent if it has one (and set the expansion flag), else the item itself. Lookups
                ' compare Id only against the items directly in SourceData, not their children, so
                ' an element nested below the top level finds no match and nothing is selected.
                If SourceData.Count > 0 Then

                    If itemToSelect Is Nothing Then

                        If _sourceDataView.Count > 0 Then
                            ' A sorted or filtered view may start with a different item than
                            ' SourceData does, so the view's order decides the default selection.
                            Dim chosenElement = CType(_sourceDataView.GetItemAt(0), BaseTreeViewItem)
                            itemselect = (From g As BaseTreeViewItem In SourceData Where g.Id = chosenElement.Id Select g).FirstOrDefault()
                            If itemselect IsNot Nothing Then itemselect.IsSelected = True
                        Else
                            ' First cannot throw here because SourceData.Count > 0 was checked
                            ' above.
                            itemselect = (From g As BaseTreeViewItem In SourceData Select g).First()
                            If itemselect IsNot Nothing Then itemselect.IsSelected = True
                        End If

                    Else
                        Dim chosenElement As BaseTreeViewItem

                        Dim tmpParent = itemToSelect.Parent
                        If tmpParent IsNot Nothing Then

                            chosenElement = tmpParent
                            _cblSourceItemExpanded = True
                        Else
                            chosenElement = itemToSelect

                        End If

                        If itemToSelect IsNot Nothing Then
                            ' Counting first keeps First from throwing when no top-level item has
                            ' the Id.
                            Dim g1 As Integer = (From g As BaseTreeViewItem In SourceData Where g.Id = chosenElement.Id Select g).Count()

                            If g1 > 0 Then
                                itemselect = (From g As BaseTreeViewItem In SourceData Where g.Id = chosenElement.Id Select g).First()
                                If itemselect IsNot Nothing Then itemselect.IsSelected = True
                            End If
                        Else
                            itemselect = (From g As BaseTreeViewItem In SourceData Select g).First()
                            If itemselect IsNot Nothing Then itemselect.IsSelected = True
                        End If
                    End If

                    If itemselect IsNot Nothing Then

                        ' A folder is expanded only when it has children and the flag was set,
                        ' either by the parent fallback above or by GetElementBefore before this
                        ' refresh.
                        If TypeOf itemselect Is GroupFolderTreeViewItem And itemselect.Children.Count > 0 And _cblSourceItemExpanded = True Then

                            itemselect.IsExpanded = True
                        End If
                    End If

                End If

            End Using

        End Sub

        ''' <summary>
        ''' Checks, if a group can be assigned
        ''' </summary>
        ''' <returns>True, if a group can be assigned</returns>
        Protected Overrides Function CanMoveSelectedSourceToTargetCommand() _
            As Boolean

            ' Enables the assign command only for a selected group or folder.
            ' MoveSelectedSourceToTargetAndRefresh repeats the type test for drops and for the
            ' sub-selection.
            Return SelectedSourceItem.IsNotNull() AndAlso (
               TypeOf SelectedSourceItem Is GroupTreeViewItem _
               Or TypeOf SelectedSourceItem Is GroupFolderTreeViewItem)

        End Function

        ''' <summary>
        ''' Checks, if a group can be diassigned
        ''' </summary>
        ''' <returns>True, if a group can be diassigned</returns>
        Protected Overrides Function CanMoveSelectedTargetToSourceCommand() _
            As Boolean

            ' Enables the unassign command only for a selected group or folder.
            Return SelectedTargetItem.IsNotNull() AndAlso (
                TypeOf SelectedTargetItem Is GroupTreeViewItem _
                Or TypeOf SelectedTargetItem Is GroupFolderTreeViewItem)

        End Function

        ''' <summary>
        ''' Accepts only group and folder items, and only over the other tree. When the drag started
        ''' in the same visual, it returns without setting Effects or calling the default handler.
        ''' </summary>
        Public Overrides Sub DragOver(dropInfo As IDropInfo)

            If TypeOf dropInfo.Data Is GroupTreeViewItem _
                Or TypeOf dropInfo.Data Is GroupFolderTreeViewItem Then

                If dropInfo.DragInfo.VisualSource Is dropInfo.VisualTarget Then Return

                dropInfo.Effects = DragDropEffects.Move
                dropInfo.DropTargetAdorner = DropTargetAdorners.Highlight
                CynoDor.SharedUI.DragDrop.DragDrop.DefaultDropHandler.DragOver(dropInfo)
            End If

        End Sub

        ''' <summary>
        ''' The direction depends only on the name of the drop target: a drop onto the element named
        ''' TargetTreeView assigns, and a drop onto any other target unassigns. The CType casts
        ''' throw unless dropInfo is the library's DropInfo and its VisualTarget is a
        ''' FrameworkElement.
        ''' </summary>
        Public Overrides Sub Drop(dropInfo As IDropInfo)

            Dim itemToMoveTVI = TryCast(dropInfo.Data, BaseTreeViewItem)

            If itemToMoveTVI Is Nothing Then Return

            Dim administrateSource As Boolean

            If CType(CType(dropInfo, CynoDor.SharedUI.DragDrop.DropInfo).VisualTarget, FrameworkElement).Name.IsEqual("TargetTreeView", True) Then
                administrateSource = True
            End If

            If administrateSource = True Then
                MoveSelectedSourceToTargetAndRefresh(itemToMoveTVI)
            Else
                MoveSelectedTargetToSourceAndRefresh(itemToMoveTVI)
            End If
        End Sub

#Region "Refresh TargetData"

        ''' <summary>
        ''' Refresh Target data
        ''' </summary>
        ''' <param name="itemToSelect">Item which should be selected</param>
        Protected Overrides Sub RefreshTargetData(itemToSelect As BaseTreeViewItem)

            ' Replaces the scratch lists that the source refresh filled.
            MainItems = New List(Of BaseGroupTreeViewItem)()
            GroupData = New List(Of GroupTreeViewItem)()

            Dim tmpTargetData = New ObservableCollection(Of BaseTreeViewItem)()

            Using datastore = ApplicationInfo.GetInfo().ProjektManagementDataStore

                Using gth = New GroupTreeHelper(ApplicationInfo.GetInfo().ProjektManagementDataStore)

                    If User IsNot Nothing Then

                        ' For a user, each of its GroupUser links becomes a rights item. For a
                        ' user group, each of its GroupUserGroup links becomes one.
                        Dim groupuserInfos = From gu In datastore.GroupUser Where gu.User.UserID = User.UserID
                            Select New GroupUserRightsTreeViewItem() With {.GroupUser = gu}

                        tmpTargetData.AddRangeUnique(groupuserInfos.Cast(Of BaseTreeViewItem)())
                    ElseIf UserGroup IsNot Nothing Then

                        Dim groupusergroupInfos = From gu In datastore.GroupUserGroup Where gu.UserGroup.UserGroupID = UserGroup.UserGroupID
                            Select New GroupUserGroupRightsTreeViewItem() With {.GroupUserGroup = gu}

                        tmpTargetData.AddRangeUnique(groupusergroupInfos.Cast(Of BaseTreeViewItem)())
                    End If


                    ' Group items in Target data
                    GroupData.AddRangeUnique(tmpTargetData.Cast(Of GroupTreeViewItem)())
                    ' get ancestors
                    MainItems = gth.GetGroupsInStructure(GroupData).ToList()
                    ' The Cast to GroupTreeViewItem above throws unless every rights item is one.
                    ' GroupTreeHelper then places the linked groups into their folder structure
                    ' for the target tree.
                    Dim tmpTargetdata1 = New ObservableCollection(Of BaseTreeViewItem)()
                    tmpTargetdata1.AddRangeUnique(MainItems.Cast(Of BaseTreeViewItem)())
                    TargetData = tmpTargetdata1

                End Using

                Dim itemselect As BaseTreeViewItem
                itemselect = Nothing

                ' Same selection and expansion rule as RefreshSourceData, applied to TargetData,
                ' the target view and the target flag.
                If TargetData.Count > 0 Then
                    If itemToSelect Is Nothing Then
                        If _targetDataView.Count > 0 Then

                            Dim chosenElement = CType(_targetDataView.GetItemAt(0), BaseTreeViewItem)
                            itemselect = (From g As BaseTreeViewItem In TargetData Where g.Id = chosenElement.Id Select g).FirstOrDefault()
                            If itemselect IsNot Nothing Then itemselect.IsSelected = True

                        Else
                            itemselect = (From g As BaseTreeViewItem In TargetData Select g).First()
                            If itemselect IsNot Nothing Then itemselect.IsSelected = True
                        End If
                    Else
                        Dim chosenElement As BaseTreeViewItem

                        Dim tmpParent = itemToSelect.Parent
                        If tmpParent IsNot Nothing Then
                            chosenElement = tmpParent
                            _cblTargetItemExpanded = True
                        Else
                            chosenElement = itemToSelect
                        End If

                        If itemToSelect IsNot Nothing Then
                            Dim g1 As Integer = (From g As BaseTreeViewItem In TargetData Where g.Id = chosenElement.Id Select g).Count()
                            If g1 > 0 Then
                                itemselect = (From g As BaseTreeViewItem In TargetData Where g.Id = chosenElement.Id Select g).First()
                                If itemselect IsNot Nothing Then itemselect.IsSelected = True
                            End If
                        Else
                            ' Fallback
                            itemselect = (From g As BaseTreeViewItem In TargetData Select g).First()
                            If itemselect IsNot Nothing Then itemselect.IsSelected = True
                        End If
                    End If

                    If itemselect IsNot Nothing Then

                        If TypeOf itemselect Is GroupFolderTreeViewItem And itemselect.Children.Count > 0 And _cblTargetItemExpanded = True Then

                            itemselect.IsExpanded = True
                        End If
                    End If

                End If

            End Using

        End Sub

#End Region

#Region "Move items to source/Target"


        ''' <summary>
        ''' TryCast turns a sub-selection that is not a BaseTreeViewItem into Nothing. The type test
        ''' in the next method rejects Nothing, because TypeOf Nothing is False.
        ''' </summary>
        Protected Overrides Sub ExecuteMoveSelectedSourceToTargetCommand()

            Dim selItem = TryCast(SelectedSubSourceItem, BaseTreeViewItem)
            MoveSelectedSourceToTargetAndRefresh(selItem)

        End Sub

        ''' <summary>
        ''' Order matters: the links are written first so both refreshes read the new state.
        ''' GetElementBefore runs as an argument before RefreshSourceData rebuilds, so it indexes
        ''' the source view while it still shows the moved item. Example: moving the third of five
        ''' root groups, each with at most one child, gives index 2, so the second group is
        ''' selected.
        ''' </summary>
        Public Overrides Sub MoveSelectedSourceToTargetAndRefresh(itemtoMove As BaseTreeViewItem)
            If Not (TypeOf itemtoMove Is GroupFolderTreeViewItem Or TypeOf itemtoMove Is GroupTreeViewItem) Then Return
            MoveSelectedSourceToTarget(itemtoMove)

            DataChanged = True

            Dim ptvi As TreeViewItemViewModel
            ptvi = itemtoMove.Parent

            If ptvi IsNot Nothing Then
                RefreshSourceData(GetElementBefore(ptvi, "Source"))
            Else
                RefreshSourceData(GetElementBefore(itemtoMove, "Source"))
            End If
            ' The moved item, or its parent if it had one, is looked up by Id among the new target
            ' items.
            RefreshTargetData(itemtoMove)

        End Sub

        ''' <summary>
        ''' Chooses what to select after elm leaves the side named by srctgt ("Source", or any other
        ''' string for the target). Normally it returns the previous sibling, or the next one when
        ''' elm is first. Index 0 and -1 (not found) both map to 1. A root folder with more than one
        ''' child is returned itself. Both flags are reset first and then set per branch for the
        ''' following refresh to read.
        ''' </summary>
        Private Function GetElementBefore(elm As BaseTreeViewItem, srctgt As String) As BaseTreeViewItem

            _cblSourceItemExpanded = False
            _cblTargetItemExpanded = False

            Dim ptvi As TreeViewItemViewModel
            ptvi = elm.Parent

            Dim rpti As BaseTreeViewItem
            rpti = Nothing

            Dim srcdatavw As CollectionView

            If srctgt = "Source" Then
                srcdatavw = _sourceDataView
            Else
                srcdatavw = _targetDataView
            End If

            Dim inx = srcdatavw.IndexOf(elm)
            ' Root element whose view holds other items.
            If ptvi Is Nothing AndAlso srcdatavw.Count > 1 Then
                    If elm.Children.Count > 1 Then
                        If TypeOf elm Is GroupFolderTreeViewItem Then
                            If srctgt = "Source" Then
                                _cblSourceItemExpanded = True
                            Else
                                _cblTargetItemExpanded = True
                            End If
                            rpti = elm
                        Else
                            ' Example: inx 0 gives item 1, inx 4 gives item 3. The result is a
                            ' sibling, not elm, because elm is about to leave the view.
                            rpti = CType(srcdatavw.GetItemAt(If(inx <= 0, 1, inx - 1)), BaseTreeViewItem)
                        End If
                    Else
                        ' For the source side this leaves only the target flag set, and for the
                        ' target side only the source flag. The refresh of the opposite tree then
                        ' expands a folder that has children when it reselects it.
                        If srctgt = "Source" Then
                            _cblSourceItemExpanded = False
                            _cblTargetItemExpanded = True
                        Else
                            _cblSourceItemExpanded = True
                            _cblTargetItemExpanded = False
                        End If

                        rpti = CType(srcdatavw.GetItemAt(If(inx <= 0, 1, inx - 1)), BaseTreeViewItem)

                    End If

                    ' Only group or folder items are returned. Anything else gives Nothing, so the
                    ' refresh falls back to its default selection.
                    If TypeOf rpti Is GroupFolderTreeViewItem Then
                        Return CType(rpti, GroupFolderTreeViewItem)
                    ElseIf TypeOf rpti Is GroupTreeViewItem Then
                        Return CType(rpti, GroupTreeViewItem)
                    Else
                        Return Nothing
                    End If
                Else
                    If ptvi IsNot Nothing Then
                        ' For a child, the same previous-or-next rule works on the parent's
                        ' children. An only child returns itself, and the refresh then selects its
                        ' parent.
                        inx = ptvi.Children.IndexOf(elm)
                        If ptvi.Children.Count > 1 Then
                            rpti = CType(ptvi.Children(If(inx <= 0, 1, inx - 1)), BaseTreeViewItem)
                            If TypeOf rpti Is GroupFolderTreeViewItem Then
                                Return (CType(rpti, GroupFolderTreeViewItem))
                            ElseIf TypeOf rpti Is GroupTreeViewItem Then
                                Return (CType(rpti, GroupTreeViewItem))
                            Else
                                Return CType(ptvi.Children(If(inx = 0, 1, inx - 1)), BaseTreeViewItem)
                            End If

                        Else
                            If TypeOf elm Is GroupFolderTreeViewItem Then
                                Return CType(elm, GroupFolderTreeViewItem)
                            ElseIf TypeOf elm Is GroupTreeViewItem Then
                                Return CType(elm, GroupTreeViewItem)
                            End If

                        End If
                    ElseIf ptvi Is Nothing Then
                        ' A lone root element is returned only when it is a folder with more than
                        ' one child. Otherwise the method ends with Nothing.
                        If srcdatavw.Count = 1 Then

                            If elm.Children.Count > 1 Then
                                If TypeOf elm Is GroupFolderTreeViewItem Then
                                    If srctgt = "Source" Then
                                        _cblSourceItemExpanded = True
                                    Else
                                        _cblTargetItemExpanded = True
                                    End If
                                    rpti = elm
                                End If
                                If TypeOf rpti Is GroupFolderTreeViewItem Then
                                    Return (CType(rpti, GroupFolderTreeViewItem))
                                ElseIf TypeOf rpti Is GroupTreeViewItem Then
                                    Return (CType(rpti, GroupTreeViewItem))
                                Else
                                    Return Nothing
                                End If

                            End If
                        End If
                    End If
                End If
            ' This is also reached when no selectable element is found. The refresh then selects the
            ' first item of the view.
            Return Nothing
        End Function

        ''' <summary>
        ''' Counterpart of the assign command, moving the target sub-selection.
        ''' </summary>
        Protected Overrides Sub ExecuteMoveSelectedTargetToSourceCommand()

            Dim selItem = TryCast(SelectedsubTargetItem, BaseTreeViewItem)
            MoveSelectedTargetToSourceAndRefresh(selItem)

        End Sub

        ''' <summary>
        ''' Reverse order to assigning: the source tree is rebuilt first, selecting the returned
        ''' item. GetElementBefore then reads the target view, which still shows the item because
        ''' the target is rebuilt last.
        ''' </summary>
        Public Overrides Sub MoveSelectedTargetToSourceAndRefresh(itemToMove As BaseTreeViewItem)
            If Not (TypeOf itemToMove Is GroupFolderTreeViewItem Or TypeOf itemToMove Is GroupTreeViewItem) Then Return
            MoveSelectedTargetToSource(itemToMove)
            DataChanged = True

            Dim ptvi As TreeViewItemViewModel
            ptvi = itemToMove.Parent

            RefreshSourceData(itemToMove)

            If ptvi IsNot Nothing Then

                RefreshTargetData(GetElementBefore(ptvi, "Target"))
            Else

                RefreshTargetData(GetElementBefore(itemToMove, "Target"))
            End If

        End Sub

        ''' <summary>
        ''' A single group gets one link. For a folder, the stored folder is loaded by its id, and
        ''' every group beneath it, through nested folders, gets a link. Each link is saved
        ''' separately, so an exception partway through leaves the earlier links stored.
        ''' </summary>
        Protected Overrides Sub MoveSelectedSourceToTarget(
            itemtoMove As BaseTreeViewItem)

            Dim itemForFolderTarget As BaseTreeViewItem
            itemForFolderTarget = Nothing
            Dim sfolder As GroupFolderTreeViewItem

            ' Source element ist a groupfolder and a group
            If TypeOf itemtoMove Is GroupFolderTreeViewItem Then
                itemForFolderTarget = TryCast(itemtoMove, GroupFolderTreeViewItem)
            ElseIf TypeOf itemtoMove Is GroupTreeViewItem Then
                itemForFolderTarget = TryCast(itemtoMove, GroupTreeViewItem)
            End If

            If itemForFolderTarget.IsNotNull() And TypeOf itemForFolderTarget Is GroupTreeViewItem Then
                GroupInsert(TryCast(itemForFolderTarget, GroupTreeViewItem), User, UserGroup)
            End If

            If TypeOf itemForFolderTarget Is GroupFolderTreeViewItem Then

                sfolder = TryCast(itemForFolderTarget, GroupFolderTreeViewItem)
                Using gth = New GroupTreeHelper(ApplicationInfo.GetInfo().ProjektManagementDataStore)
                    Dim grp = gth.GroupAndFolderBL.GetGroupFolder(sfolder.GroupFolder.GroupFolderID)
                    ' Group children are linked directly. Every other child is cast to a folder
                    ' and handled recursively.
                    For Each grpch In gth.GetChildrenOf(grp, True)
                        If TypeOf grpch Is GroupTreeViewItem Then
                            GroupInsert(TryCast(grpch, GroupTreeViewItem), User, UserGroup)
                        Else
                            GroupfolderInsert(TryCast(grpch, GroupFolderTreeViewItem), User, UserGroup)

                        End If
                    Next
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Creates a link only when none exists for this group and target, so moving a partly
        ''' assigned folder adds just the missing links. usr only picks the branch, and the ids come
        ''' from the User and UserGroup properties. The existence check uses the data store, and the
        ''' insert and save go through the business-layer store. Both are opened per call.
        ''' </summary>
        Private Sub GroupInsert(grp As GroupTreeViewItem, usr As User, usrgrp As UserGroup)

            Using pmdsbl = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

                If usr IsNot Nothing Then

                    Using dsace = ApplicationInfo.GetInfo.ProjektManagementDataStore

                        Dim olist = (From gu In dsace.GroupUser
                                 Where gu.User.UserID = User.UserID And gu.Group.GroupID = grp.Group.GroupID).ToList()

                        If olist.Count > 0 Then
                            'Nothing to do
                        Else
                            Dim dsupdate As GroupUser = pmdsbl.CreateGroupUser(grp.Group.GroupID, User.UserID)
                            pmdsbl.AddToGroupUser(dsupdate)

                            pmdsbl.SaveChanges()

                        End If

                    End Using
                Else
                    Using dsace = ApplicationInfo.GetInfo.ProjektManagementDataStore
                        Dim olist = (From gu In dsace.GroupUserGroup
                                 Where gu.UserGroup.UserGroupID = UserGroup.UserGroupID And gu.Group.GroupID = grp.Group.GroupID).ToList()

                        If olist.Count > 0 Then
                            'Nothing to do
                        Else
                            Dim dsupdate As GroupUserGroup = pmdsbl.CreateGroupUserGroup(grp.Group.GroupID, UserGroup.UserGroupID)
                            pmdsbl.AddToGroupUserGroup(dsupdate)

                            pmdsbl.SaveChanges()

                        End If

                    End Using
                End If
            End Using

        End Sub

        ''' <summary>
        ''' Walks the folder depth-first and loads its children first when the tree item has not
        ''' loaded them yet. CType throws for a non-folder child that is not a GroupTreeViewItem.
        ''' </summary>
        Private Sub GroupfolderInsert(gf As GroupFolderTreeViewItem, usr As User, usrgrp As UserGroup)

            gf.LoadChildrenIfNotLoaded()

            For Each trv In gf.Children
                If TypeOf trv Is GroupFolderTreeViewItem Then
                    GroupfolderInsert(CType(trv, GroupFolderTreeViewItem), usr, usrgrp)
                Else
                    GroupInsert(CType(trv, GroupTreeViewItem), usr, usrgrp)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Removes the first matching link, if any, and saves at once. When no link exists it does
        ''' nothing, so unassigning a partly assigned folder does not fail on the missing links.
        ''' </summary>
        Private Sub GroupDelete(grp As GroupTreeViewItem, usr As User, usrgrp As UserGroup)

            Using dsace = ApplicationInfo.GetInfo.ProjektManagementDataStore

                If usr IsNot Nothing Then

                    Dim guser = (From gu In dsace.GroupUser
                                 Where gu.Group.GroupID = grp.Group.GroupID AndAlso gu.User.UserID = User.UserID
                                 Select gu).FirstOrDefault()
                    If guser IsNot Nothing Then
                        dsace.DeleteObject(guser)
                        dsace.SaveChanges()
                    End If

                Else
                    If usrgrp IsNot Nothing Then

                        Dim guser = (From gu In dsace.GroupUserGroup
                                     Where gu.Group.GroupID = grp.Group.GroupID AndAlso gu.UserGroup.UserGroupID = UserGroup.UserGroupID
                                     Select gu).FirstOrDefault()
                        If guser IsNot Nothing Then
                            dsace.DeleteObject(guser)
                            dsace.SaveChanges()
                        End If

                    End If

                End If

            End Using

        End Sub

        ''' <summary>
        ''' Depth-first counterpart of GroupfolderInsert that deletes links instead of creating
        ''' them.
        ''' </summary>
        Private Sub GroupfolderDelete(gf As GroupFolderTreeViewItem, usr As User, usrgrp As UserGroup)
            gf.LoadChildrenIfNotLoaded()

            For Each trv In gf.Children
                If TypeOf trv Is GroupFolderTreeViewItem Then
                    GroupfolderDelete(CType(trv, GroupFolderTreeViewItem), usr, usrgrp)
                Else
                    GroupDelete(CType(trv, GroupTreeViewItem), usr, usrgrp)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Counterpart of MoveSelectedSourceToTarget: a group loses its link, and a folder loses
        ''' the links of every group beneath it, each deletion saved on its own.
        ''' </summary>
        Protected Overrides Sub MoveSelectedTargetToSource(itemToMove As BaseTreeViewItem)

            Dim itemForFolderTarget As BaseTreeViewItem
            itemForFolderTarget = Nothing
            Dim sfolder As GroupFolderTreeViewItem

            ' Source element ist a groupfolder and a group
            If TypeOf itemToMove Is GroupFolderTreeViewItem Then
                itemForFolderTarget = TryCast(itemToMove, GroupFolderTreeViewItem)
            ElseIf TypeOf itemToMove Is GroupTreeViewItem Then
                itemForFolderTarget = TryCast(itemToMove, GroupTreeViewItem)
            End If

            If itemForFolderTarget.IsNotNull() And TypeOf itemForFolderTarget Is GroupTreeViewItem Then

                GroupDelete(TryCast(itemForFolderTarget, GroupTreeViewItem), User, UserGroup)
            End If

            If TypeOf itemForFolderTarget Is GroupFolderTreeViewItem Then

                sfolder = TryCast(itemForFolderTarget, GroupFolderTreeViewItem)
                Using gth = New GroupTreeHelper(ApplicationInfo.GetInfo().ProjektManagementDataStore)
                    Dim grp = gth.GroupAndFolderBL.GetGroupFolder(sfolder.GroupFolder.GroupFolderID)
                    For Each grpch In gth.GetChildrenOf(grp, True)
                        If TypeOf grpch Is GroupTreeViewItem Then
                            GroupDelete(TryCast(grpch, GroupTreeViewItem), User, UserGroup)
                        Else
                            GroupfolderDelete(TryCast(grpch, GroupFolderTreeViewItem), User, UserGroup)
                        End If
                    Next
                End Using
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
