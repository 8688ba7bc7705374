' Looks up group collections in the data store by owning user, by user group, or by id.
' GetAllGroupCollections merges a user's own collections with those of every user group the user
' belongs to. The name list, the recently opened list and the user-scoped id lookup are all built
' from that merged list. GetOrCreateGroupCollection adds a new collection only when the user has
' none with the requested name.
Imports System.ServiceModel
Imports CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "GroupCollection"

    Public Function GetOrCreateGroupCollection(name As String, user As User) As GroupCollection
        ' The name must match and the owner must be this user, so other users' collections with
        ' the same name are ignored.
        Dim gc = DataStore.GroupCollection.FirstOrDefault(Function(g) g.Name = name AndAlso g.User.UserID = user.UserID)
        If gc.IsNull Then
            gc = AddToGroupCollection(name, "", "", "", user, Nothing)
        End If
        Return gc
    End Function

    Public Function GetGroupCollection(id As Guid) As GroupCollection
        Return DataStore.GroupCollection.Where(Function(gc) gc.GroupCollectionID = id).Select(Function(gc) gc).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Because this searches the merged list, it finds a collection only if the user owns it or
    ''' belongs to its user group.
    ''' </summary>
    Public Function GetGroupCollection(id As Guid, user As User) As GroupCollection
        Return GetAllGroupCollections(user, Nothing).Where(Function(gc) gc.GroupCollectionID = id).Select(Function(gc) gc).FirstOrDefault()
    End Function

    ''' <summary>
    ''' When both arguments are given, the two results are appended without removing overlaps, and
    ''' when both are Nothing the list is empty.
    ''' </summary>
    Public Function GetGroupCollections(usr As User, usergrp As UserGroup) As List(Of GroupCollection)
        Dim resultList As New List(Of GroupCollection)

        If usr.IsNotNull Then
            resultList.AddRange(DataStore.GroupCollection.Include("User").Where(Function(gc) gc.User.UserID = usr.UserID).Select(Function(gc) gc))
        End If

        If usergrp.IsNotNull Then
            resultList.AddRange(DataStore.GroupCollection.Include("UserGroup").Where(Function(gc) gc.UserGroup.UserGroupID = usergrp.UserGroupID).Select(Function(gc) gc))
        End If

        Return resultList
    End Function

    Public Function GetAllGroupCollections(usr As User, usergrp As UserGroup) As List(Of GroupCollection)
        Dim gcColl = GetGroupCollections(usr, usergrp)

        ' Only the directly matched collections are sorted by name; the collections added below
        ' from the user's groups stay in group order after them.
        Dim resultList = gcColl.OrderBy(Function(gc) gc.Name).ToList()

        If usr.IsNotNull Then
            Dim userGroups As IEnumerable(Of UserGroup) = GetUserInUserGroup(usr.UserID)

            For Each ug In userGroups
                resultList.AddRange(GetGroupCollections(Nothing, ug).Select(Function(gc) gc))
            Next
        End If

        Return resultList
    End Function

    Public Function GetGroupCollectionNameList(usr As User, usergrp As UserGroup) As List(Of GroupCollection)
        Dim gcColl = GetAllGroupCollections(usr, usergrp)
        ' The merged list is sorted by name again because only its first part was sorted.
        Return gcColl.OrderBy(Function(gc) gc.Name).Select(Function(gc) gc).ToList()
    End Function

    Public Function GetLatestTenGroupCollections(usr As User) As IEnumerable(Of GroupCollection)
        Dim gcList = GetAllGroupCollections(usr, Nothing)
        Dim groups = gcList.OrderBy(Function(gc) gc.Name).ToList()
        ' Collections never opened are left out; since the sort is stable, equal LastOpened values
        ' keep their name order.
        Return groups.Where(Function(gc) gc.LastOpened.HasValue).Select(Function(gc) gc).OrderByDescending(Function(gc) gc.LastOpened).Take(10)
    End Function

    Public Function GetGroupCollections(usergrp As UserGroup, id As Guid) As GroupCollection
        Return DataStore.GroupCollection.Where(Function(gc) gc.UserGroup.UserGroupID = usergrp.UserGroupID AndAlso gc.GroupCollectionID = id).Select(Function(gc) gc).FirstOrDefault()
    End Function

#End Region


End Class
