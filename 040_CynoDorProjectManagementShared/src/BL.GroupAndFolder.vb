' Business logic for a tree of group folders that contain groups, and for the links between
' groups, users and user groups, all read and written through the shared project-management data
' store. Direct children of a folder, or of the root when the folder is Nothing, share one Order
' sequence across groups and subfolders. AddGroup and AddGroupFolder get a default slot from
' GetMaxOrder and make room with ReorderChildrenBelow. DeleteObject sends Table entities to a
' recycle bin created on first use, then removes them from the store. Most methods only stage
' changes for the caller to save; AddGroup2GroupCollections, DeleteGroupFolderAndMoveChildren and
' SaveGroupFolderChanges call SaveChanges themselves.
Imports CynoDor.[Shared]
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity

Public Class GroupAndFolderBL
    Inherits BaseBL

    ''' <summary>
    ''' Filled only by the RecycleBin property, and it uses this instance's data store.
    ''' </summary>
    Private _recycleBin As RecycleBinBL

    Public Sub New(ByVal pm As CynoDor_ProjektManagementDataStore)
        MyBase.New(pm)
    End Sub

    ''' <summary>
    ''' Creates the recycle bin on first access, so one is built only when a table is recycled or
    ''' looked up.
    ''' </summary>
    Private ReadOnly Property RecycleBin As RecycleBinBL
        Get
            If _recycleBin Is Nothing Then
                _recycleBin = New RecycleBinBL(Me.DataStore)
            End If
            Return _recycleBin
        End Get
    End Property

    Public Sub AddTableToRecycleBin(ByVal tbl As Table)
        Me.RecycleBin.RecycleTable(tbl)
    End Sub

    Public Function GetRestoreTable(ByVal tableName As String) As RecycleBinTable
        Return Me.RecycleBin.GetRecycleTable(tableName)
    End Function

    Public Function GetRootGroups() As IEnumerable(Of Group)
        ' Root groups are the ones with no folder. The query is deferred, so it runs against the
        ' store again each time it is enumerated.
        Return From g In Me.DataStore.Group.Include(Function(f) f.GroupFolder)
               Where g.GroupFolder Is Nothing
               Select g
    End Function

    Public Function GetGroup(ByVal groupID As Guid) As Group
        Return (From grp In DataStore.Group.Include(Function(f) f.GroupFolder)
                Where grp.GroupID = groupID
                Select grp).FirstOrDefault
    End Function

    Public Function GetGroup(ByVal name As String) As Group
        Return (From g In Me.DataStore.Group
                Where g.Name = name
                Select g).FirstOrDefault()
    End Function

    Public Function GetGroups(ByVal user As User) As IEnumerable(Of Group)

        ' With no user, Nothing is passed to the store's GetGroup; what that returns depends on
        ' the store function.
        If Not user Is Nothing Then
            Return Me.DataStore.GetGroup(user.UserID)
        Else
            Return Me.DataStore.GetGroup(Nothing)
        End If

    End Function

    Public Function GetGroupsByParent(parent As GroupFolder) As IEnumerable(Of Group)
        ' A parent that IsNull means the root, so the root groups are returned instead of a folder
        ' match.
        If parent.IsNull() Then
            Return Me.GetRootGroups
        Else
            Return (From f In DataStore.Group.Include(Function(groupfolder) groupfolder.GroupFolder)
                    Where f.GroupFolder.GroupFolderID = parent.GroupFolderID
                    Select g = f).Distinct
        End If
    End Function

    ''' <summary>
    ''' Unlike GetGroupsByParent, there is no root case, GroupFolder is not eager-loaded and the
    ''' result is materialized at once.
    ''' </summary>
    Public Function GetGroupsByParentId(ByVal groupFolderId As Guid) As List(Of Group)
        Return (From gf In DataStore.Group
                Where gf.GroupFolder.GroupFolderID = groupFolderId
                Select gf).Distinct.ToList
    End Function

    Public Function GetGroupsBy(ByVal ids As List(Of Guid)) As IEnumerable(Of Group)

        ' Join semantics apply: ids with no matching group yield nothing, and an id listed twice
        ' yields its group twice.
        Dim groups = From g In DataStore.Group.Include(Function(f) f.GroupFolder)
                     Join id In ids On g.GroupID Equals id
                     Select g

        Return groups
    End Function

    Public Function CreateGroup(ByVal name As String, ByVal addToDataStore As Boolean, ByVal order As Integer) As Group
        Dim grp As Group = Group.CreateGroup(Guid.NewGuid, name, order)

        ' When addToDataStore is False, the group exists only in memory until the caller adds it.
        If addToDataStore Then
            Me.DataStore.AddToGroup(grp)
        End If

        Return grp
    End Function

    ''' <summary>
    ''' For each collection this group belongs to, makes sure the collection's XML MetaData holds an
    ''' entry with GroupID set to the group's Name (not its Guid) and Action="DeletedGroup". Each
    ''' collection is saved as soon as it is updated.
    ''' </summary>
    Public Sub AddGroup2GroupCollections(grp As Group)

        For Each i As GroupCollectionGroup In (From gcg In DataStore.GroupCollectionGroup Where gcg.Group.GroupID = grp.GroupID).ToList
            ' Loads the collection reference so that GroupCollection can be read below.
            i.GroupCollectionReference.LazyLoad()
            Dim xnew As XElement

            If (Not i.GroupCollection.MetaData Is Nothing) Then
                xnew = XElement.Parse(i.GroupCollection.MetaData)
                ' An empty Group container is appended when the stored metadata has none, so
                ' that the First call below always finds one.
                Dim rootnew As XElement = <MetaData><Group></Group></MetaData>
                If Not xnew.Elements(XName.Get("Group", "")).Any Then xnew.Add(rootnew.Elements)

            Else
                xnew = <MetaData><Group></Group></MetaData>

            End If
            ' Searches all descendant Group elements. The container itself has no GroupID, so only
            ' entries match. If an entry exists already, the metadata is written back without
            ' change.
            Dim xeNew As Integer = xnew...<Group>.Where(Function(e As XElement) e.@GroupID = grp.Name.ToString).Count
            If xeNew = 0 Then
                ' New entries go into the first direct Group container. For example, a collection
                ' with no metadata ends up as <MetaData><Group><Group GroupID="name"
                ' Action="DeletedGroup"/></Group></MetaData>.
                Dim xenew1 As XElement = xnew.Elements(XName.Get("Group", "")).First
                Dim xeGroup As XElement = <Group GroupID=<%= grp.Name %> Action="DeletedGroup"></Group>
                xenew1.Add(xeGroup)
            End If

            i.GroupCollection.MetaData = xnew.ToString
            Me.SaveChanges()
        Next
    End Sub

    ''' <summary>
    ''' Defaults: the name comes from GetNextFreeName, checked through GetGroup. The order is one
    ''' past the highest sibling order. Siblings at or above that order move down one place so the
    ''' new group takes the slot. Example: sibling orders 1,2,3 with newOrder 2 become 1,3,4, and
    ''' the new group gets 2. With the default order of 4, no sibling moves.
    ''' </summary>
    Public Function AddGroup(ByVal parentFolder As GroupFolder, Optional ByVal id As Guid? = Nothing,
                           Optional ByVal name As String = "", Optional ByVal newOrder As Integer? = Nothing, Optional ByVal reorderSisters As Boolean = True) As Group
        If name.IsEmpty Then name = ProjektManagementDataStoreBL.GetNextFreeName("Gruppe", AddressOf Me.GetGroup)
        If Not newOrder.HasValue Then newOrder = Me.GetMaxOrder(parentFolder)
        If reorderSisters Then
            Me.ReorderChildrenBelow(parentFolder, CInt(newOrder), 1)
        End If

        If Not id.HasValue Then id = Guid.NewGuid()
        Dim grp = Group.CreateGroup(CType(id, Guid), name, CInt(newOrder))
        ' The parent is read again by id through this context, so the association uses the
        ' instance the context returns.
        grp.GroupFolder = If(parentFolder.IsNull, Nothing, GetGroupFolder(parentFolder.GroupFolderID))
        ' Only stages the insert; nothing is saved here.
        Me.DataStore.AddToGroup(grp)

        Return grp
    End Function

    Public Sub DeleteGroup(ByVal group As Group)
        Dim pmBl As New ProjektManagementDataStoreBL(DataStore)

        ' Loads the group's tables. ToList then copies them, so the loop does not enumerate a
        ' collection that the deletions may change.
        group.Table.LazyLoad()

        For Each t As Table In group.Table.ToList
            ' Every table is deleted through ProjektManagementDataStoreBL before the group itself
            ' is deleted.
            pmBl.DeleteTable(t.TableID, True)
        Next

        Me.DeleteObject(group)
    End Sub

    Public Function GetGroupFolders() As IEnumerable(Of GroupFolder)
        Return From gf In Me.DataStore.GroupFolder.Include(Function(f) f.Parent)
               Select gf
    End Function

    Public Function GetRootGroupFolders() As IEnumerable(Of GroupFolder)
        ' Eager-loads parent, child folders and groups, so a tree level can be shown without
        ' further loads.
        Return (From gf In Me.DataStore.GroupFolder.Include(Function(f) f.Parent).Include(Function(f) f.GroupFolders).Include(Function(f) f.Groups)
                Where gf.Parent Is Nothing
                Select gf)
    End Function

    Public Function GetGroupFolder(ByVal id As Guid) As GroupFolder
        ' Child groups are not included here, unlike in GetRootGroupFolders.
        Return (From gf In Me.DataStore.GroupFolder.Include(Function(f) f.Parent).Include(Function(f) f.GroupFolders)
                Where gf.GroupFolderID = id
                Select gf).FirstOrDefault()
    End Function

    Public Function GetGroupFolder(ByVal name As String) As GroupFolder
        ' Returns the first folder with that name. Nothing here stops two folders from sharing a
        ' name.
        Return (From gf In Me.DataStore.GroupFolder
                Where gf.Name = name
                Select gf).FirstOrDefault()
    End Function

    Public Function GetGroupFoldersByParent(ByVal parent As GroupFolder) As IEnumerable(Of GroupFolder)
        If parent.IsNull Then
            Return Me.GetRootGroupFolders()
        Else
            Return From f In Me.DataStore.GroupFolder.Include(Function(ff) ff.Parent).Include(Function(ff) ff.GroupFolders).Include(Function(ff) ff.Groups)
                   Where f.Parent.GroupFolderID = parent.GroupFolderID
                   Select f
        End If
    End Function

    ''' <summary>
    ''' Same flow as AddGroup, but for folders, and the id is always a new Guid.
    ''' </summary>
    Public Function AddGroupFolder(ByVal parentFolder As GroupFolder, Optional ByVal name As String = "",
                              Optional ByVal newOrder As Integer? = Nothing, Optional ByVal reorderSisters As Boolean = True) As GroupFolder
        If name.IsEmpty Then name = ProjektManagementDataStoreBL.GetNextFreeName("Ordner", AddressOf Me.GetGroupFolder)
        If Not newOrder.HasValue Then newOrder = GetMaxOrder(parentFolder)
        If reorderSisters Then ReorderChildrenBelow(parentFolder, CInt(newOrder), 1)
        Dim gf = GroupFolder.CreateGroupFolder(Guid.NewGuid, name, CInt(newOrder))
        gf.Parent = If(parentFolder.IsNull, Nothing, GetGroupFolder(parentFolder.GroupFolderID))

        Me.DataStore.AddToGroupFolder(gf)

        Return gf
    End Function

    ''' <summary>
    ''' Adds diff to the Order of every direct child group and folder whose Order is at least
    ''' startIndex. A negative diff closes a gap. Example: startIndex 3, diff 1, orders 1,3,5 become
    ''' 1,4,6. The changes are only staged.
    ''' </summary>
    Public Sub ReorderChildrenBelow(ByVal parentFolder As GroupFolder, ByVal startIndex As Integer, ByVal diff As Integer)
        Dim groupsBelowStartIndex = Me.GetGroupsByParent(parentFolder).Where(Function(gf) gf.Order >= startIndex)
        For Each gf In groupsBelowStartIndex
            gf.Order += diff
        Next

        Dim groupFoldersBelowStartIndex = Me.GetGroupFoldersByParent(parentFolder).Where(Function(gf) gf.Order >= startIndex)
        For Each gf In groupFoldersBelowStartIndex
            gf.Order += diff
        Next
    End Sub

    ''' <summary>
    ''' Moves the folder's child groups and subfolders up to its parent, then deletes the folder.
    ''' Each child's order is raised by the parent's current child count, so the children sort after
    ''' the existing siblings. Example: the parent holds 2 groups and 1 folder, so diff is 3 and a
    ''' child with order 1 becomes 4.
    ''' </summary>
    Public Sub DeleteGroupFolderAndMoveChildren(ByVal id As Guid)
        Dim gf = GetGroupFolder(id)
        Dim p = If(gf IsNot Nothing, gf.Parent, Nothing)
        Dim newOrderDiff As Integer


        ' At the root, the offset counts all root groups plus all root folders. That count
        ' includes the folder being deleted, and it is taken even when the id matched no folder.
        If p.IsNull Then
            newOrderDiff = (From g In Me.DataStore.Group
                            Where g.GroupFolder Is Nothing
                            Select g).Count() +
                           (From gf0 In Me.DataStore.GroupFolder
                            Where gf0.Parent Is Nothing
                            Select gf0).Count()
        Else
            p.Groups.LazyLoad()
            p.GroupFolders.LazyLoad()
            ' The count includes the folder being deleted, since it is one of the parent's
            ' GroupFolders.
            newOrderDiff = p.Groups.Count + p.GroupFolders.Count
        End If

        If Not gf Is Nothing Then
            gf.Groups.LazyLoad()
            For Each subGf In gf.Groups.ToList
                subGf.GroupFolder = p
                subGf.Order += newOrderDiff
            Next
            For Each subGf In gf.GroupFolders.ToList
                subGf.Parent = p
                subGf.Order += newOrderDiff
            Next
            ' Delete and save happen only when the id matched a folder; otherwise nothing is
            ' changed.
            Me.DeleteObject(gf)
            Me.SaveChanges()
        End If

    End Sub

    ''' <summary>
    ''' Runs only when the given folder's EntityState is not Unchanged. It copies Name and Order
    ''' onto the store's folder with the same id. If that folder's parent has an Order of 0 or less,
    ''' the parent takes this folder's Order, is saved, and is passed back through this method.
    ''' </summary>
    Public Sub SaveGroupFolderChanges(ByVal groupFolder As GroupFolder)
        If Not groupFolder.EntityState = EntityState.Unchanged Then

            Dim lstGfs = (From gf In Me.DataStore.GroupFolder
                          Where gf.GroupFolderID = groupFolder.GroupFolderID)

            ' The copy happens only when exactly one row matches the id; otherwise just the final
            ' save runs.
            If lstGfs.Count = 1 Then
                Dim gf = lstGfs.First
                gf.Name.SetIfNotEqual(groupFolder.Name)
                gf.Order.SetIfNotEqual(groupFolder.Order)

                If gf.Parent.IsNotNull Then
                    Dim parentGf = Me.GetGroupFolder(gf.Parent.GroupFolderID)
                    If parentGf.Order <= 0 Then
                        parentGf.Order = groupFolder.Order
                        Me.SaveChanges()
                        Me.SaveGroupFolderChanges(parentGf)
                    End If
                End If

            End If

            Me.SaveChanges()
        End If
    End Sub

    Public Function GroupFolderExists(ByVal name As String) As Boolean
        Return (From g In Me.DataStore.GroupFolder
                Where g.Name = name).Any
    End Function

    Public Function GroupFolderExists(ByVal id As Guid) As Boolean
        Return (From g In Me.DataStore.GroupFolder
                Where g.GroupFolderID = id).Any
    End Function

    Private Function GetUserGroups(ByVal user As User) As IEnumerable(Of UserGroup)
        ' Distinct user groups the user belongs to through membership rows. The query stays
        ' deferred.
        Return (From uug In Me.DataStore.UserUserGroup
                Where uug.User.UserID = user.UserID
                Select uug.UserGroup).Distinct
    End Function

    Public Function GetGroups(ByVal grpFolderid As Guid, ByVal usr As User) As List(Of GroupUser)
        ' Only groups placed directly in that folder qualify, so root groups never match a folder
        ' id.
        Return (From g In DataStore.GroupUser
                Where g.User.UserID = usr.UserID AndAlso g.Group.GroupFolder.GroupFolderID = grpFolderid
                Select g).ToList
    End Function

    Private Function GetallUserGroups(ByVal user As User) As List(Of UserGroup)
        ' Same query as GetUserGroups, but materialized.
        Return (From ug In DataStore.UserUserGroup
                Where ug.User.UserID = user.UserID
                Select ug.UserGroup).Distinct.ToList

    End Function

    Public Function GetGroupUsers(ByVal user As User) As IEnumerable(Of GroupUser)
        ' Eager-loads each group and its folder, so callers can place the user's groups in the
        ' tree.
        Return (From gu In Me.DataStore.GroupUser.Include(Function(u) u.Group).Include(Function(u) u.Group.GroupFolder)
                Where gu.User.UserID = user.UserID
                Select gu).Distinct()
    End Function

    Public Function GetGroupswithfolders(ByVal groupFolderId As Guid) As List(Of GroupUserGroup)


        ' Group-to-user-group links for groups placed directly in the given folder.
        Return (From gf In DataStore.Group
                Join gu In DataStore.GroupUserGroup On gf.GroupID Equals gu.Group.GroupID
                Where gf.GroupFolder.GroupFolderID = groupFolderId
                Select gu).Distinct.ToList


    End Function

    ''' <summary>
    ''' Keeps only the folder's links whose user group the user is a member of. The join runs in
    ''' memory, so UserGroupReference is loaded first to make UserGroup readable as the join key.
    ''' </summary>
    Public Function GetGroupUserUserGroups(ByVal groupFolderId As Guid, ByVal user As User) As List(Of GroupUserGroup)

        Dim groupUserGroups = Me.GetGroupswithfolders(groupFolderId).ToList().Select(Function(gu) gu)
        For Each ug In groupUserGroups
            ug.UserGroupReference.LazyLoad()
        Next

        Dim lst = groupUserGroups.Join(Me.GetallUserGroups(user).Select(Function(s) s),
                                       Function(gu) gu.UserGroup.UserGroupID,
                                       Function(s) s.UserGroupID,
                                       Function(gu, s) gu
                                       ).Distinct.ToList
        Return lst
    End Function

    Public Function GetGroupUserUserGroups(ByVal groupFolderId As Guid, ByVal usergrp As UserGroup) As List(Of GroupUserGroup)
        Dim lstGroups = GetGroupsByParentId(groupFolderId).ToList.Select(Function(gu) gu)

        ' Loads every GroupUserGroup row and both of its references into memory, so the cost grows
        ' with the whole table, not with the folder.
        Dim lstGroupuserGroups = DataStore.GroupUserGroup.ToList.Select(Function(gu) gu)
        For Each item In lstGroupuserGroups
            item.GroupReference.LazyLoad()
            item.UserGroupReference.LazyLoad()
        Next

        Dim lst = (From g In lstGroups
                   Join gug In lstGroupuserGroups On g.GroupID Equals gug.Group.GroupID
                   Where gug.UserGroup.UserGroupID = usergrp.UserGroupID
                   Select gug).Distinct.ToList
        Return lst
    End Function

    ''' <summary>
    ''' Both inputs are typed IEnumerable, so this join and the Distinct run in memory over all
    ''' loaded links. They keep links whose user group the user belongs to.
    ''' </summary>
    Public Function GetGroupUsergroups(ByVal user As User) As IEnumerable(Of GroupUserGroup)

        Dim groupUg = Me.GetGroupUsergroups()
        Dim ugs = Me.GetUserGroups(user).Select(Function(ug) ug)
        Return groupUg.Join(ugs,
                            Function(gug) gug.UserGroup.UserGroupID,
                            Function(ug) ug.UserGroupID,
                            Function(gug, ug) gug).Distinct
    End Function

    Public Function GetGroupUsergroups(ByVal usergrp As UserGroup) As IEnumerable(Of GroupUserGroup)
        ' The filter runs in memory on the eager-loaded links.
        Dim groupUserUsergroup = Me.GetGroupUsergroups.Where(Function(gug) gug.UserGroup.UserGroupID = usergrp.UserGroupID).Select(Function(gug) gug)
        Return groupUserUsergroup.Distinct
    End Function

    Private Function GetGroupUsergroups() As IEnumerable(Of GroupUserGroup)
        ' Group, its folder and UserGroup are included so that callers can filter and read them
        ' after the query has run.
        Return Me.DataStore.GroupUserGroup.Include(Function(gug) gug.Group).Include(Function(gug) gug.UserGroup).Include(Function(gug) gug.Group.GroupFolder).Select(Function(gug) gug).Distinct
    End Function

    Public Sub DeleteObject(ByVal entity As Object)
        ' Tables are handed to the recycle bin before deletion; all other entity types are deleted
        ' directly. The deletion is only staged.
        Dim tbl = TryCast(entity, Table)
        If tbl IsNot Nothing Then
            Me.RecycleBin.RecycleTable(tbl)
        End If

        Me.DataStore.DeleteObject(entity)
    End Sub


    ''' <summary>
    ''' Returns one past the highest Order among direct child folders and groups, or 1 when there
    ''' are none. Example: folder orders 2,5 and group order 3 give 6.
    ''' </summary>
    Private Function GetMaxOrder(ByVal parentFolder As GroupFolder) As Integer
        Dim maxOrderFolder = If(parentFolder.IsNull,
                                (From gf In Me.DataStore.GroupFolder
                                 Where gf.Parent Is Nothing
                                 Select gf.Order),
                                (From gf In Me.DataStore.GroupFolder
                                 Where Not gf.Parent Is Nothing AndAlso gf.Parent.GroupFolderID = parentFolder.GroupFolderID
                                 Select gf.Order))
        Dim maxOrderGroups = If(parentFolder.IsNull,
                                (From g In Me.DataStore.Group
                                 Where g.GroupFolder Is Nothing
                                 Select g.Order),
                                (From g In Me.DataStore.Group
                                 Where Not g.GroupFolder Is Nothing AndAlso g.GroupFolder.GroupFolderID = parentFolder.GroupFolderID
                                 Select g.Order))

        Dim maxOrderFolderValue As Integer = 0
        ' Max on an empty sequence of non-nullable Integer fails, so an empty side counts as 0.
        If (maxOrderFolder.Any) Then
            maxOrderFolderValue = maxOrderFolder.Max
        End If

        Dim maxOrderGroupsValue As Integer = 0
        If (maxOrderGroups.Any) Then
            maxOrderGroupsValue = maxOrderGroups.Max
        End If
        Return Math.Max(maxOrderGroupsValue, maxOrderFolderValue) + 1
    End Function

End Class
