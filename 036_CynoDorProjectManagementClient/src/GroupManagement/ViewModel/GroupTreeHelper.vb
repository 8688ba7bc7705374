' Builds tree-view item hierarchies of group folders, groups and their tables from the entities
' that a GroupAndFolderBL returns, and writes reordering and moves back through it. Most tree
' builders follow one path. GetAllFolderItems materializes one item per folder. GetNeededFolders
' walks from each requested group or folder up to its root through GetParentItemAndAddAsChild,
' linking each child into its parent's Children. The callers then keep only items without a Parent
' as roots. Every call shares the business-logic object, which Dispose disposes, so calls made
' after Dispose go to a disposed object.
Imports System.Collections.ObjectModel
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData

Namespace GroupManagement.ViewModel

    Public Class GroupTreeHelper
        Implements IDisposable
        ''' <summary>
        ''' Created once in the constructor and used by every method. Entities fetched through it
        ''' are the ones UpdateChildren edits and SaveChanges persists, and Dispose disposes it.
        ''' </summary>
        Public ReadOnly GroupAndFolderBL As GroupAndFolderBL = Nothing
        Private _disposedValue As Boolean = False       ' To detect redundant calls

        ''' <summary>
        ''' The helper owns the business-logic object built over context and disposes it in Dispose;
        ''' the context itself is only passed on.
        ''' </summary>
        Sub New(context As CynoDor_ProjektManagementDataStore)
            Me.GroupAndFolderBL = New GroupAndFolderBL(context)

        End Sub

        ''' <summary>
        ''' Re-fetches the folder entity through GroupAndFolderBL by the item's folder id instead of
        ''' returning the item's own instance. A null item gives Nothing, which UpdateChildren uses
        ''' as the parent for moving items to the root.
        ''' </summary>
        Public Function GetGroupFolder(groupFolderItem As GroupFolderTreeViewItem) As GroupFolder
            If (groupFolderItem.IsNull) Then
                Return Nothing
            Else
                Return GroupAndFolderBL.GetGroupFolder(groupFolderItem.GroupFolder.GroupFolderID)
            End If
        End Function


        ''' <summary>
        ''' Returns every folder as a flat collection while also hanging each one under its parent
        ''' item's Children and adding parentless folders to rootItems. The loop runs in name order,
        ''' so siblings are appended alphabetically. A folder whose parent id matches no loaded item
        ''' stays in the flat result but is attached nowhere.
        ''' </summary>
        Public Function GetGroupfolderItems(ByRef rootItems As ObservableCollection(Of BaseGroupTreeViewItem)) As ObservableCollection(Of GroupFolderTreeViewItem)
            ' Materializing here matters: the parent lookup below searches these same instances,
            ' so a child is attached to an item that is returned, not to a new copy.
            Dim items = New ObservableCollection(Of GroupFolderTreeViewItem)(GroupAndFolderBL.GetGroupFolders().Select(Function(gf) New GroupFolderTreeViewItem With {.GroupFolder = gf}))

            For Each gfItem In items.OrderBy(Function(gf) gf.Name).Select(Function(gf) gf)


                If (gfItem.GroupFolder.Parent.IsNotNull) Then
                    Dim parent = items.Where(Function(gf) gf.GroupFolder.GroupFolderID = gfItem.GroupFolder.Parent.GroupFolderID).FirstOrDefault()
                    If (parent.IsNotNull) Then
                        parent.Children.Add(gfItem)
                    End If

                Else
                    rootItems.Add(gfItem)
                End If
            Next


            Return items
        End Function


        ''' <summary>
        ''' Discards the roots and returns only the flat folder list, with children already linked.
        ''' </summary>
        Public Function GetGroupfolderItems() As ObservableCollection(Of GroupFolderTreeViewItem)
            Return GetGroupfolderItems(New ObservableCollection(Of BaseGroupTreeViewItem))
        End Function

        ''' <summary>
        ''' Each call goes back to GroupAndFolderBL and creates new item instances. ToList fixes one
        ''' set, so GetNeededFolders finds and links the same parent objects every time.
        ''' </summary>
        Private Function GetAllFolderItems(loadHiddenTables As Boolean, userNameToReplace As String) As List(Of GroupFolderTreeViewItem)
            Return GetAllFolderQuery(loadHiddenTables, True, userNameToReplace).ToList()
        End Function

        ''' <summary>
        ''' Keeps only folders whose entity has no parent; these instances are separate from any
        ''' list built by GetAllFolderItems.
        ''' </summary>
        Private Function GetRootFolderItems(loadHiddenTables As Boolean, userNameToReplace As String) As List(Of GroupFolderTreeViewItem)
            Return GetAllFolderQuery(loadHiddenTables, True, userNameToReplace).Where(Function(gf) gf.GroupFolder.Parent Is Nothing).ToList()
        End Function

        ''' <summary>
        ''' Deferred query: nothing is read or constructed until it is enumerated, and every
        ''' enumeration creates fresh items. lazyLoad and userNameToReplace go to the item
        ''' constructor, and LoadHiddenTables is copied onto each item.
        ''' </summary>
        Private Function GetAllFolderQuery(loadHiddenTables As Boolean, lazyLoad As Boolean, userNameToReplace As String) As IEnumerable(Of GroupFolderTreeViewItem)

            Return GroupAndFolderBL.GetGroupFolders().Select(Function(gf) New GroupFolderTreeViewItem(lazyLoad, userNameToReplace) With {.GroupFolder = gf, .LoadHiddenTables = loadHiddenTables})

        End Function

        ''' <summary>
        ''' GetItemInStructure returns the topmost ancestor of folder with the chain down to folder
        ''' linked, and it sets parentFolder to folder's direct parent item. That ancestor replaces
        ''' the plain root with the same Id at the same position, or is appended if none matches.
        ''' For example, roots [A, C] with folder under A give [A with its chain, C], then sorted by
        ''' Order.
        ''' </summary>
        Public Function GetGroupFolderItemsWith(folder As GroupFolderTreeViewItem, ByRef parentFolder As GroupFolderTreeViewItem, loadHiddenTables As Boolean) As ObservableCollection(Of GroupFolderTreeViewItem)
            Dim root = GetRootFolderItems(loadHiddenTables, String.Empty)
            Dim topItem = GetItemInStructure(folder, parentFolder, loadHiddenTables, False)

            If (topItem.IsNotNull) Then
                Dim ro = root.Where(Function(i) i.Id = topItem.Id).FirstOrDefault()
                If (ro.IsNotNull()) Then
                    Dim index = root.IndexOf(ro)
                    root.Insert(index, topItem)
                    root.Remove(ro)

                Else
                    root.Add(topItem)
                End If

            End If
            Return New ObservableCollection(Of GroupFolderTreeViewItem)(root.OrderBy(Function(i) i.Order))
        End Function

        ''' <summary>
        ''' Re-fetches the group entity by id through GroupAndFolderBL.
        ''' </summary>
        Public Function GetGroup(groupItem As GroupTreeViewItem) As Group
            Return GroupAndFolderBL.GetGroup(groupItem.Group.GroupID)
        End Function

        ''' <summary>
        ''' Calls LazyLoad on the group's folder, metadata and tables, and on each table's file and
        ''' database path. It then does the same for the macros, each macro's macro entity and that
        ''' macro's file path. Each collection is loaded before it is iterated.
        ''' </summary>
        Public Function GetGroupForImExport(id As Guid) As GroupTreeViewItem
            Dim group = GroupAndFolderBL.GetGroup(id)
            group.GroupFolderReference.LazyLoad()
            group.GroupMetaData.LazyLoad()
            group.Table.LazyLoad()
            For Each table In group.Table
                table.FilePathReference.LazyLoad()
                table.DatabasePathReference.LazyLoad()
            Next

            group.GroupMacro.LazyLoad()
            For Each macro In group.GroupMacro
                macro.MacroReference.LazyLoad()
                macro.Macro.FilePathReference.LazyLoad()
            Next
            Dim item = New GroupTreeViewItem With {.Group = group}
            Return item

        End Function

        ''' <summary>
        ''' Links each group into its folder chain through GetRootItemsOf and ignores the roots it
        ''' returns, using only the ByRef list. The group items are then taken from that list and
        ''' sorted by NodeHierarchy, read after the linking.
        ''' </summary>
        Public Function GetSortedGroupsOf(groupsToSort As List(Of Group)) As List(Of Group)

            Dim items = New List(Of BaseGroupTreeViewItem)()
            GetRootItemsOf(groupsToSort, items, False, False)
            Return GetSortedGroupsOf(items.OfType(Of GroupTreeViewItem).ToList())

        End Function
        Public Function GetSortedGroupsOf(groupsItemsToSort As List(Of GroupTreeViewItem)) As List(Of Group)
            ' Groups are read after sorting, so the result follows NodeHierarchy order; equal
            ' values keep their input order because OrderBy is stable.
            Return groupsItemsToSort.OrderBy(Function(g) g.NodeHierarchy).Select(Function(g) g.Group).ToList()
        End Function
        ''' <summary>
        ''' Top level of the full tree: root groups and root folders are merged into one list and
        ''' ordered by Order, so groups and folders interleave by their stored position.
        ''' </summary>
        Public Function GetRootItems(loadHiddenTables As Boolean) As ObservableCollection(Of BaseGroupTreeViewItem)

            Dim rootItems = New List(Of BaseGroupTreeViewItem)
            rootItems.AddRangeUnique(GroupAndFolderBL.GetRootGroups().Select(Function(g) New GroupTreeViewItem With {.Group = g, .LoadHiddenTables = loadHiddenTables}).Cast(Of BaseGroupTreeViewItem))
            rootItems.AddRangeUnique(GetRootFolderItems(loadHiddenTables, String.Empty).OfType(Of BaseGroupTreeViewItem))

            Return New ObservableCollection(Of BaseGroupTreeViewItem)(rootItems.OrderBy(Function(i) i.Order))

        End Function


        ''' <summary>
        ''' Children of one folder: its subfolders and its groups, merged and sorted by Order, so
        ''' the mixed sequence follows the positions UpdateChildren stores.
        ''' </summary>
        Public Function GetChildrenOf(groupFolder As GroupFolder, loadHiddenTables As Boolean) As IEnumerable(Of BaseGroupTreeViewItem)
            Dim children = New List(Of BaseGroupTreeViewItem)
            children.AddRangeUnique(GroupAndFolderBL.GetGroupFoldersByParent(groupFolder).Select(Function(gf) New GroupFolderTreeViewItem(True) With {.GroupFolder = gf, .LoadHiddenTables = loadHiddenTables}).Cast(Of BaseGroupTreeViewItem))
            children.AddRangeUnique(GroupAndFolderBL.GetGroupsByParent(groupFolder).Select(Function(g) New GroupTreeViewItem With {.Group = g, .LoadHiddenTables = loadHiddenTables}).Cast(Of BaseGroupTreeViewItem))
            Return children.OrderBy(Function(g) g.Order).Select(Function(g) g)
        End Function

        ''' <summary>
        ''' Depth-first collection of every group under parent, loading children where needed. A
        ''' folder's direct groups come first in child order, then each subfolder's groups in turn.
        ''' For example, F with children [G1, Sub(G2), G3] yields [G1, G3, G2].
        ''' </summary>
        Public Function GetGroupsRecursivly(parent As GroupFolderTreeViewItem) As List(Of Group)
            parent.LoadChildrenIfNotLoaded()
            Dim groups As List(Of Group) = parent.Children.OfType(Of GroupTreeViewItem).Select(Function(g) g.Group).ToList()
            Dim folders = parent.Children.OfType(Of GroupFolderTreeViewItem).ToList()
            For Each item In folders
                groups.AddRange(GetGroupsRecursivly(item))
            Next
            Return groups
        End Function

        ''' <summary>
        ''' Writes the children's current list positions back to both the view items and the stored
        ''' entities. The child at index i gets Order = i, and its group or folder is moved under
        ''' parentItem's folder (Nothing when parentItem is null). One save follows the loop.
        ''' </summary>
        Public Sub UpdateChildren(children As IList, parentItem As GroupFolderTreeViewItem)
            For i As Integer = 0 To children.Count - 1
                Dim parentFolder As GroupFolder = GetGroupFolder(parentItem)
                Dim model = children(i)


                Dim groupItem = TryCast(model, GroupTreeViewItem)
                If (groupItem.IsNotNull()) Then
                    groupItem.Order = i
                    ' Entities still in the Added state are not looked up again by id; for them
                    ' only the view item's Order is set here.
                    If (groupItem.Group.EntityState <> System.Data.Entity.EntityState.Added) Then
                        Dim group = GroupAndFolderBL.GetGroup(groupItem.Group.GroupID)
                        If (group.IsNotNull()) Then
                            group.Order = i
                            group.GroupFolder = parentFolder
                        End If

                    End If
                End If
                Dim folderItem = TryCast(model, GroupFolderTreeViewItem)
                If (folderItem.IsNotNull()) Then
                    folderItem.Order = i
                    If (folderItem.GroupFolder.EntityState <> System.Data.Entity.EntityState.Added) Then
                        Dim group = GetGroupFolder(folderItem)

                        If (group.IsNotNull()) Then
                            group.Order = i
                            ' For folders the move is done by setting Parent, where groups set
                            ' GroupFolder.
                            group.Parent = parentFolder
                        End If
                    End If

                End If

            Next
            ' This single SaveChanges covers every child updated in the loop.
            GroupAndFolderBL.SaveChanges()

        End Sub

        ''' <summary>
        ''' Case-insensitive substring search over table names and aliases, group names and aliases,
        ''' and folder names. The matches are placed into their folder chains, and the resulting
        ''' tree is walked so that only directly matched items are returned, in tree order.
        ''' </summary>
        Public Function GetSearchItems(filter As String) As List(Of BaseTreeViewItem)
            Dim tables = (From t In GroupAndFolderBL.DataStore.Table.Include(Function(t) t.Group).Include(Function(t) t.Group.GroupFolder)
                          Where (t.NameInternal.ToLower().Contains(filter.ToLower()) OrElse t.AliasInternal.ToLower().Contains(filter.ToLower())))


            Dim groups = (From g In GroupAndFolderBL.DataStore.Group.Include(Function(t) t.GroupFolder)
                          Where (g.Name.ToLower().Contains(filter.ToLower()) OrElse g.Alias.ToLower().Contains(filter.ToLower())))

            Dim folders = (From f In GroupAndFolderBL.DataStore.GroupFolder Where (f.Name.ToLower().Contains(filter.ToLower())))

            Dim tableItems = tables.ToList().Select(Function(t) New TableTreeViewItem With {.Table = t}).ToList()
            Dim groupItems = groups.ToList().Select(Function(g) New GroupTreeViewItem With {.Group = g}).ToList()
            Dim folderItems = folders.ToList().Select(Function(f) New GroupFolderTreeViewItem With {.GroupFolder = f}).ToList()
            Dim allGroupItems = New List(Of GroupTreeViewItem)(groupItems)

            ' A table whose group did not match still needs that group in the tree to be reached,
            ' so one virtual group item is added per missing group id.
            For Each tableItem In tableItems
                If (Not allGroupItems.Where(Function(g) g.Group.GroupID = tableItem.Table.Group.GroupID).Any) Then
                    allGroupItems.Add(New GroupTreeViewItem With {.Group = tableItem.Table.Group, .IsVirtualGroup = True})
                End If


            Next

            ' Fresh folder items, used only to build the ancestor chains of the matched groups and
            ' folders.
            Dim allFolderItems = GetAllFolderItems(False, String.Empty)

            Dim neededFolders = GetNeededFolders(allGroupItems, folderItems, allFolderItems, False)

            Dim allItems = neededFolders.Union(allGroupItems.OfType(Of BaseGroupTreeViewItem)).ToList()
            ' Roots of the built forest: items left without a Parent, that is top folders and
            ' groups that sit in no folder.
            Dim foundItems = allItems.Where(Function(i) i.Parent.IsNull()).OrderBy(Function(i) i.Order).ToList()
            ' Holds only the direct matches. Ancestors and virtual groups added for structure are
            ' walked through but not returned unless they matched themselves.
            Dim found = tableItems.Cast(Of BaseTreeViewItem).Union(groupItems.Cast(Of BaseTreeViewItem)).Union(folderItems.Cast(Of BaseTreeViewItem)).ToList()

            Return GetSortedSearchList(foundItems.Cast(Of BaseTreeViewItem).ToList(), found)
        End Function

        ''' <summary>
        ''' Pre-order walk ordered by Order at each level: an item is kept if its Id is in
        ''' foundItems, then its children are walked. Group items load their children first so that
        ''' matched tables under them are reached.
        ''' </summary>
        Private Function GetSortedSearchList(childItems As IEnumerable(Of BaseTreeViewItem), foundItems As IEnumerable(Of BaseTreeViewItem)) As List(Of BaseTreeViewItem)
            Dim items = New List(Of BaseTreeViewItem)
            For Each child In childItems.OrderBy(Function(i) i.Order)
                If (foundItems.Where(Function(i) i.Id = child.Id).Any()) Then
                    items.Add(child)
                End If
                Dim group = TryCast(child, GroupTreeViewItem)
                If (group.IsNotNull()) Then
                    group.LoadChildrenIfNotLoaded()
                End If

                items.AddRange(GetSortedSearchList(child.Children.OfType(Of BaseTreeViewItem).ToList(), foundItems))
            Next
            Return items
        End Function


        ''' <summary>
        ''' Wraps each group-user row of the user in a rights item.
        ''' </summary>
        Private Function GetGroupUserItems(user As User) As IEnumerable(Of GroupUserRightsTreeViewItems)
            Return GroupAndFolderBL.GetGroupUsers(user).Select(Function(gu) New GroupUserRightsTreeViewItems With {.GroupUser = gu}).Distinct()

        End Function

        ''' <summary>
        ''' Items are created disabled; this overload and the user-group one differ only in the
        ''' lookup passed to GroupAndFolderBL.
        ''' </summary>
        Private Function GetGroupUsergroupItems(user As User) As List(Of GroupUserGroupTreeViewItems)
            Return GroupAndFolderBL.GetGroupUsergroups(user).Select(Function(gu) New GroupUserGroupTreeViewItems With {.GroupUserGroup = gu, .IsEnabled = False}).ToList()

        End Function

        Private Function GetGroupUsergroupItems(usrgrp As UserGroup) As List(Of GroupUserGroupTreeViewItems)
            Return GroupAndFolderBL.GetGroupUsergroups(usrgrp).Select(Function(gu) New GroupUserGroupTreeViewItems With {.GroupUserGroup = gu, .IsEnabled = False}).ToList()

        End Function
        ''' <summary>
        ''' Loads the user's groups in Order into groupItems, replacing the caller's list, and
        ''' returns them placed in their folder structure. Each group's folder reference and tables
        ''' are loaded first, and the user's name is passed to every folder item that is built.
        ''' </summary>
        Public Function GetItemsForUser(user As User, ByRef groupItems As List(Of GroupTreeViewItem)) As IEnumerable(Of BaseGroupTreeViewItem)
            groupItems = GroupAndFolderBL.GetGroups(user).OrderBy(Function(g) g.Order).Select(Function(g) New GroupTreeViewItem With {.Group = g, .User = user, .ImgeSourceVisibility = System.Windows.Visibility.Visible}).ToList()
            For Each groupItem In groupItems
                groupItem.Group.GroupFolderReference.LazyLoad()
                groupItem.Group.Table.LazyLoad()
            Next

            Return GetItemsInStructure(groupItems, True, False, user.Name)
        End Function
        Public Function GetItemsByUserAndUsergroups(usr As User) As IEnumerable(Of BaseGroupTreeViewItem)
            ' OfType keeps only items that are GroupTreeViewItem instances and drops the rest
            ' silently, whereas GetItemsByUsergroups uses Cast, which throws for an item that does
            ' not convert.
            Dim groupUserItems = GetGroupUserItems(usr).OfType(Of GroupTreeViewItem)
            Dim groupUsergroupItems = GetGroupUsergroupItems(usr).OfType(Of GroupTreeViewItem)


            Dim groupItems = groupUserItems.Union(groupUsergroupItems).OrderBy(Function(g) g.Order).ToList()

            Return GetItemsInStructure(groupItems, True, False)
        End Function

        Public Function GetItemsByUsergroups(usrgrp As UserGroup) As IEnumerable(Of BaseGroupTreeViewItem)
            Dim groupItems = GetGroupUsergroupItems(usrgrp).Cast(Of GroupTreeViewItem)().ToList()

            Return GetItemsInStructure(groupItems, True, False)
        End Function
        ''' <summary>
        ''' Same as the overload below with an empty userNameToReplace.
        ''' </summary>
        Private Function GetItemsInStructure(groupItems As List(Of GroupTreeViewItem), loadHiddenTables As Boolean, loadOtherChildren As Boolean) As IEnumerable(Of BaseGroupTreeViewItem)
            Return GetItemsInStructure(groupItems, loadHiddenTables, loadOtherChildren, String.Empty)
        End Function
        ''' <summary>
        ''' Builds the folder chains above groupItems, adds the groups and returns the roots by
        ''' Order. When exactly one root results, its children are returned instead, so the tree
        ''' opens one level down. For example, groups in A/B and A/C return [B, C] rather than [A].
        ''' </summary>
        Private Function GetItemsInStructure(groupItems As List(Of GroupTreeViewItem), loadHiddenTables As Boolean, loadOtherChildren As Boolean, userNameToReplace As String) As IEnumerable(Of BaseGroupTreeViewItem)
            Dim allFolderItems = GetAllFolderItems(loadHiddenTables, userNameToReplace)
            Dim allItems = GetNeededFolders(groupItems, New List(Of GroupFolderTreeViewItem), allFolderItems, loadOtherChildren)

            allItems.AddRange(groupItems.Cast(Of BaseGroupTreeViewItem))

            Dim items = allItems.Where(Function(i) i.Parent.IsNull()).OrderBy(Function(i) i.Order).ToList()
            If (items.Count() = 1) Then
                Return items(0).Children.Cast(Of BaseGroupTreeViewItem)().OrderBy(Function(i) i.Order).ToList
            Else
                Return items
            End If


        End Function

        ''' <summary>
        ''' Builds the ancestor chain of groupFolderItem, returns its topmost folder and sets
        ''' parentItem to the direct parent's item from that chain. With a null groupFolderItem
        ''' nothing is built, Nothing is returned and parentItem is left unchanged.
        ''' </summary>
        Private Function GetItemInStructure(groupFolderItem As GroupFolderTreeViewItem, ByRef parentItem As GroupFolderTreeViewItem, loadHiddenTables As Boolean, loadOtherChildren As Boolean) As GroupFolderTreeViewItem
            Dim allFolderItems = GetAllFolderItems(loadHiddenTables, String.Empty)
            If (groupFolderItem.IsNotNull()) Then
                If (groupFolderItem.Parent.IsNotNull()) Then
                    Dim parent = allFolderItems.Where(Function(f) f.Id = TryCast(groupFolderItem.Parent, GroupFolderTreeViewItem).Id).FirstOrDefault()
                    If (parent.IsNotNull()) Then
                        ' Loading the parent's own children first lets the chain show the folder's
                        ' siblings; GetParentItemAndAddAsChild then swaps groupFolderItem into its
                        ' position by Id.
                        parent.LoadChildrenIfNotLoaded()

                    End If
                End If


            End If

            Dim usem = New List(Of GroupFolderTreeViewItem)
            If (groupFolderItem.IsNotNull()) Then
                usem.Add(groupFolderItem)

            End If


            Dim allItems = GetNeededFolders(New List(Of GroupTreeViewItem), usem, allFolderItems, loadOtherChildren)


            If (groupFolderItem.IsNotNull()) Then
                If (groupFolderItem.GroupFolder.Parent.IsNotNull()) Then
                    parentItem = allItems.OfType(Of GroupFolderTreeViewItem).Where(Function(i) i.Id = groupFolderItem.GroupFolder.Parent.GroupFolderID).FirstOrDefault()
                End If

                ' When groupFolderItem is itself a root, GetNeededFolders has already listed it,
                ' so this adds a duplicate entry and FirstOrDefault still returns it.
                allItems.Add(groupFolderItem)

            End If


            ' Only one chain is built here, so the parentless folders are that chain's top,
            ' possibly listed twice.
            Return allItems.Where(Function(i) i.Parent Is Nothing).ToList().OfType(Of GroupFolderTreeViewItem).FirstOrDefault()

        End Function

        ''' <summary>
        ''' Each group's folder reference is loaded before building, because GetNeededFolders reads
        ''' Group.GroupFolder; Nothing is passed as userNameToReplace.
        ''' </summary>
        Public Function GetGroupsInStructure(ByRef groupItems As List(Of GroupTreeViewItem)) As IEnumerable(Of BaseGroupTreeViewItem)
            For Each group In groupItems
                group.Group.GroupFolderReference.LazyLoad()
            Next
            Return GetItemsInStructure(groupItems, True, False, Nothing)
        End Function

        ''' <summary>
        ''' Builds fresh folder and group items, links them into folder chains and returns the roots
        ''' by Order. Through neededItems it hands back every folder in the chains, followed by
        ''' every group item.
        ''' </summary>
        Public Function GetRootItemsOf(groups As List(Of Group), ByRef neededItems As List(Of BaseGroupTreeViewItem), loadHiddenTables As Boolean, loadOtherChildren As Boolean) As IEnumerable(Of BaseGroupTreeViewItem)

            Dim allFolderItems = GetAllFolderItems(loadHiddenTables, String.Empty)
            Dim groupItems = groups.Select(Function(g) New GroupTreeViewItem With {.Group = g, .LoadHiddenTables = loadHiddenTables}).ToList()
            neededItems = GetNeededFolders(groupItems, New List(Of GroupFolderTreeViewItem), allFolderItems, loadOtherChildren)

            neededItems.AddRange(groupItems.Cast(Of BaseGroupTreeViewItem))
            Return neededItems.Where(Function(i) i.Parent Is Nothing).OrderBy(Function(i) i.Order).ToList()
        End Function

        ''' <summary>
        ''' For each group with a folder, in Order, walks up the ancestors. Each step attaches the
        ''' current child to its parent and lists the parent once. The walk stops at a root, or at
        ''' an ancestor already listed whose chain is already built. Requested folders take the same
        ''' walk, and a root folder lists itself. Only folders are returned, and allFolderItems must
        ''' be one materialized list so that links share instances.
        ''' </summary>
        Private Function GetNeededFolders(neededGroupItems As List(Of GroupTreeViewItem), neededFolderItems As List(Of GroupFolderTreeViewItem), allFolderItems As List(Of GroupFolderTreeViewItem), loadOtherChildren As Boolean) As List(Of BaseGroupTreeViewItem)
            Dim tempNeeded = New List(Of BaseGroupTreeViewItem)
            For Each groupItem In neededGroupItems.OrderBy(Function(g) g.Order)
                If (groupItem.Group.GroupFolder.IsNotNull()) Then
                    Dim childItem As BaseGroupTreeViewItem = groupItem
                    Dim parent = GetParentItemAndAddAsChild(childItem, groupItem.Group.GroupFolder.GroupFolderID, allFolderItems, loadOtherChildren)

                    ' For example, group G in B, with B under root A: B gets G; B has a parent, so
                    ' B is listed and A gets B. A is a root, so the loop ends and A is listed,
                    ' giving [B, A]. A second group in B finds B already listed and exits at once.
                    While (parent.GroupFolder.Parent.IsNotNull())
                        childItem.Parent = parent
                        If (Not tempNeeded.Where(Function(i) i.Id = parent.Id).Any()) Then
                            tempNeeded.Add(parent)
                            childItem = parent
                            parent = GetParentItemAndAddAsChild(childItem, parent.GroupFolder.Parent.GroupFolderID, allFolderItems, loadOtherChildren)
                        Else
                            Exit While
                        End If
                    End While


                    If (Not tempNeeded.Where(Function(i) i.Id = parent.Id).Any()) Then
                        tempNeeded.Add(parent)
                    End If

                    childItem.Parent = parent

                End If

            Next
            For Each folderItem In neededFolderItems.OrderBy(Function(g) g.Order)
                ' A folder already listed as an ancestor keeps its listed instance, so items hung
                ' off it stay attached.
                Dim listedFolder = tempNeeded.OfType(Of GroupFolderTreeViewItem).Where(Function(i) i.Id = folderItem.Id).FirstOrDefault()
                If (listedFolder.IsNotNull()) Then
                    folderItem = listedFolder
                End If
                If (folderItem.GroupFolder.Parent.IsNotNull()) Then
                    Dim fparent = GetParentItemAndAddAsChild(folderItem, folderItem.GroupFolder.Parent.GroupFolderID, allFolderItems, loadOtherChildren)

                    While (fparent.GroupFolder.Parent.IsNotNull())
                        folderItem.Parent = fparent

                        If (Not tempNeeded.Where(Function(i) i.Id = fparent.Id).Any()) Then
                            tempNeeded.Add(fparent)
                            folderItem = fparent
                            fparent = GetParentItemAndAddAsChild(folderItem, fparent.GroupFolder.Parent.GroupFolderID, allFolderItems, loadOtherChildren)
                        Else
                            Exit While
                        End If
                    End While


                    If (Not tempNeeded.Where(Function(i) i.Id = fparent.Id).Any()) Then
                        tempNeeded.Add(fparent)
                    End If

                    folderItem.Parent = fparent

                Else
                    ' A requested root folder has no chain to build and is listed as itself, once.
                    If (Not tempNeeded.Where(Function(i) i.Id = folderItem.Id).Any()) Then

                        tempNeeded.Add(folderItem)
                    End If
                End If


            Next

            Return tempNeeded
        End Function

        ''' <summary>
        ''' Finds the parent's item in allFolderItems and puts childItem into its Children. A child
        ''' with the same Id is replaced at the same index so the caller's instance and its links
        ''' stay in the tree; otherwise the child is appended. With loadOtherChildren the parent's
        ''' children are loaded first; without it, children are cleared when HasDummyChild is set.
        ''' </summary>
        Private Function GetParentItemAndAddAsChild(childItem As BaseGroupTreeViewItem, parentId As Guid, allFolderItems As List(Of GroupFolderTreeViewItem), loadOtherChildren As Boolean) As GroupFolderTreeViewItem

            Dim parent = allFolderItems.Where(Function(f) f.GroupFolder.GroupFolderID = parentId).Cast(Of GroupFolderTreeViewItem)().FirstOrDefault()
            If (loadOtherChildren) Then
                parent.LoadChildrenIfNotLoaded()
            Else
                If (parent.HasDummyChild) Then
                    parent.Children.Clear()
                End If
            End If

            Dim temp = parent.Children.OfType(Of BaseGroupTreeViewItem).Where(Function(c) c.Id = childItem.Id).FirstOrDefault()
            If (temp.IsNotNull()) Then
                Dim index = parent.Children.IndexOf(temp)
                parent.Children.Insert(index, childItem)
                parent.Children.Remove(temp)

            Else
                parent.Children.Add(childItem)

            End If
            childItem.Parent = parent

            Return parent
        End Function

#Region "IDisposable Support"

        ''' <summary>
        ''' Class Dispose method.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag makes repeated Dispose calls dispose GroupAndFolderBL only once, and it is
            ' disposed whether or not disposing is set.
            If Not Me._disposedValue Then
                If disposing Then
                End If

                GroupAndFolderBL.Dispose()
            End If
            Me._disposedValue = True
        End Sub

        ''' <summary>
        ''' Class Dispose base method.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Save changes
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveChanges()
            ' Same save that UpdateChildren makes at its end, exposed for edits made to entities
            ' fetched through this helper.
            GroupAndFolderBL.SaveChanges()
        End Sub

        Public Function GetItemsBy(ids As List(Of Guid)) As IEnumerable(Of BaseGroupTreeViewItem)
            ' The Select is deferred, so each enumeration queries again and builds new items;
            ' callers that need stable instances must materialize it.
            Return GroupAndFolderBL.GetGroupsBy(ids).Select(Function(g) CType(New GroupTreeViewItem With {.Group = g}, BaseGroupTreeViewItem))
        End Function

    End Class


End Namespace
