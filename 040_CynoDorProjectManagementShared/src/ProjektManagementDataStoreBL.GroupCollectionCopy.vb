' Looks up, deletes and copies group collections, each owned either by a user or by a user group.
' Lookups filter DataStore.GroupCollection by name and owner. Copying creates a new collection
' through AddToGroupCollection, taking over map size, command and settings, and then links groups
' to it through AddToGroupCollectionGroup. Copy names become unique by repeatedly checking
' CollectionNameExistsForUser, which relies on GetUserGroupCollection, where a non-empty user id
' takes precedence over the user group id. Deletion collects the link ids first, removes each link
' and then the collection, and saves only on request.
Imports CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable


#Region "GroupCollection"

    ''' <summary>
    ''' Gibt eine GroupCollection anhand von Name und BenutzerId zurück
    ''' </summary>
    ''' <param name="name">Name der Gruppe</param>
    ''' <param name="userId">Benutzer ID</param>
    ''' <returns></returns>
    Public Function GetGroupCollection(name As String, userId As Guid) As GroupCollection

        ' Returns Nothing when the user has no collection with this name. When several match, no
        ' ordering decides which one is returned.
        Return (From gc In DataStore.GroupCollection
                Where gc.Name = name AndAlso gc.User.UserID = userId
                Select gc).FirstOrDefault()

    End Function

    Public Function GetGroupCollectionusergroup(name As String, usergrpId As Guid) As GroupCollection

        ' Include loads the UserGroup navigation together with the collection, so the result
        ' already carries its user group.
        Return (From gc In DataStore.GroupCollection.Include(Function(gc2) gc2.UserGroup)
                Where gc.Name = name AndAlso gc.UserGroup.UserGroupID = usergrpId
                Select gc).FirstOrDefault()

    End Function

    ''' <summary>
    ''' Gibt eine GroupCollection anhand von Name, Usergruppe, Benutzer zurück
    ''' </summary>
    ''' <param name="name">Name der Gruppe</param>
    ''' <param name="usr">Benutzer</param>
    ''' <param name="usergrp">Usergruppe</param>
    ''' <returns></returns>
    Function GetGroupCollection(name As String, usr As User, usergrp As UserGroup) As GroupCollection
        ' When usergrp.IsNull holds, the user's id decides and usr must be set; otherwise only the
        ' user group decides and usr is ignored.
        If usergrp.IsNull Then

            Return (From gc In DataStore.GroupCollection
                    Where gc.Name = name AndAlso gc.User.UserID = usr.UserID
                    Select gc).FirstOrDefault()
        Else
            Return (From gc In DataStore.GroupCollection
                    Where gc.Name = name AndAlso gc.UserGroup.UserGroupID = usergrp.UserGroupID
                    Select gc).FirstOrDefault()


        End If
        End Function
    Public Sub DeleteGroupCollection(id As Guid)

        ' Marks the collection for deletion without saving, so the caller has to call SaveChanges
        ' later.
        DeleteGroupCollection(id, False)

    End Sub

    ''' <summary>
    ''' Löscht die Gruppensammlung einschließlich der zugehörigen Gruppen mit der angebenen Id.
    ''' </summary>
    ''' <param name="id">Id der Gruppensammlung.</param>
    Public Sub DeleteGroupCollection(id As Guid, saveChanges As Boolean)

        Dim groupCollection As GroupCollection = GetGroupCollection(id)
        ' An unknown id ends the call silently without deleting anything.
        If groupCollection Is Nothing Then Exit Sub

        groupCollection.GroupCollectionGroup.LazyLoad()
        ' The ids are copied into a separate list before deleting, so removing entries never
        ' changes GroupCollectionGroup while it is being enumerated.
        Dim idGroupsInGroupCollection As New List(Of Guid)

        For Each item In groupCollection.GroupCollectionGroup

            idGroupsInGroupCollection.Add(item.GroupCollectionGroupID)

        Next

        For Each id In idGroupsInGroupCollection

            ' Each link entry is fetched again by its id and deleted before the collection itself
            ' is deleted.
            DeleteObject(GetGroupCollectionGroup(id))

        Next

        DeleteObject(groupCollection)

        If saveChanges Then Me.SaveChanges()

    End Sub

#End Region


    Public Function GetUserGroupCollection(userId As Guid, usergrpId As Guid) As IEnumerable(Of GroupCollection)
        ' Guid.Empty as userId switches to the user group filter. For example, (Empty, X) yields
        ' all collections of user group X. The result is a query that runs only when it is
        ' enumerated.
        If userId <> Guid.Empty Then

            Return From gc In DataStore.GroupCollection
                   Where gc.User.UserID = userId

        Else

            Return From gc In DataStore.GroupCollection
                   Where gc.UserGroup.UserGroupID = usergrpId

        End If

    End Function


    Private Function CheckUserName(name As String) As Boolean


        ' True as soon as any user has exactly this name.
        Return (From ug In DataStore.User
                Where ug.Name = name).Any

    End Function

    Public Sub CopyGroupCollection(sourceGroupCollection As GroupCollection, usr As User, usergrp As UserGroup)

        ' Reloads the source by its id, so its navigations are loaded from this store's DataStore.
        Dim groupCollection As GroupCollection = GetGroupCollection(sourceGroupCollection.GroupCollectionID)

        If groupCollection Is Nothing Then Exit Sub

        groupCollection.GroupCollectionGroup.LazyLoad()

        Dim targetGroupCollection As GroupCollection
        ' Uniqueness is checked against the target owner, not the source owner, so a copy given to
        ' another user can keep the original name.
        Dim newName As String = GetGroupCollectionCopyName(groupCollection.Name, usr, usergrp)

        ' A given user takes precedence. Otherwise usergrp must be set. The owner is fetched again
        ' through GetUser or GetUserGroup.
        If usr.IsNotNull Then
            targetGroupCollection = AddToGroupCollection(newName,
                                                                  groupCollection.MapSize,
                                                                  groupCollection.MapCommand,
                                                                  groupCollection.MapSettings,
                                                                  GetUser(usr.UserID), Nothing)
        Else

            targetGroupCollection = AddToGroupCollection(newName,
                                                         groupCollection.MapSize,
                                                         groupCollection.MapCommand,
                                                         groupCollection.MapSettings,
                                                         Nothing, GetUserGroup(usergrp.UserGroupID))

        End If


        For Each groupCollectionGroup In groupCollection.GroupCollectionGroup
            ' GroupReference is loaded so .Group is filled. The new links point to the same Group
            ' entities, so groups are not duplicated.
            groupCollectionGroup.GroupReference.LazyLoad()

            AddToGroupCollectionGroup(targetGroupCollection, groupCollectionGroup.Group)

        Next

    End Sub

    Public Function GetGroupCollectionCopyName(sourceName As String, user As User, userGroup As UserGroup) As String

        Dim newName = sourceName

        ' The first candidate is the source name itself. The loop ends only once a name is found
        ' that the owner does not use yet.
        Do While CollectionNameExistsForUser(user, userGroup, newName)
            newName = GetNextFreeCopyName(newName)

        Loop

        Return newName

    End Function
    ''' <summary>
    ''' Unlike the other overload, this one keeps the source owner, takes newName without a
    ''' uniqueness check, also copies MetaData and links only the passed groups.
    ''' </summary>
    Public Sub CopyGroupCollection(sourceGroupCollection As GroupCollection, groups As List(Of Group), newName As String)

        Dim groupCollection As GroupCollection = GetGroupCollection(sourceGroupCollection.GroupCollectionID)

        If groupCollection Is Nothing Then Exit Sub


        groupCollection.GroupCollectionGroup.LazyLoad()
        groupCollection.UserReference.LazyLoad()
        groupCollection.UserGroupReference.LazyLoad()

        ' If the source has neither owner, both usr and usergrp stay Nothing.
        Dim usr = If(groupCollection.User.IsNotNull,
                     GetUser(groupCollection.User.UserID),
                     Nothing)
        Dim usergrp = If(groupCollection.UserGroup.IsNotNull,
                         GetUserGroup(groupCollection.UserGroup.UserGroupID),
                     Nothing)

        Dim targetGroupCollection As GroupCollection = AddToGroupCollection(newName,
                                                                            groupCollection.MapSize,
                                                                            groupCollection.MapCommand,
                                                                            groupCollection.MapSettings,
                                                                            usr, usergrp)

        targetGroupCollection.MetaData = groupCollection.MetaData


        For Each group As Group In groups

            ' Each group is fetched again by its id, so the link uses the store's entity rather
            ' than the passed instance.
            Dim targetGroup = GetGroup(group.GroupID)

            AddToGroupCollectionGroup(targetGroupCollection, targetGroup)

        Next

    End Sub
    Public Function CollectionNameExistsForUser(user As User, usergroup As UserGroup, name As String) As Boolean
        ' A null owner becomes Guid.Empty, so when a user is given, GetUserGroupCollection ignores
        ' the user group.
        Dim userID As Guid = If(user.IsNull, Guid.Empty, user.UserID)
        Dim usergroupID As Guid = If(usergroup.IsNull, Guid.Empty, usergroup.UserGroupID)

        Return GetUserGroupCollection(userID, usergroupID).Where(Function(c) c.Name = name).Any
    End Function

    Private Shared Function GetNextCopyName(name As String, nameExists As Func(Of String, Boolean), Optional noWhitespace As Boolean = False) As String

        Dim result = name

        Dim newName As String = ""
        ' Example: "Plan - Kopie (2)" is cut back to "Plan", and the candidates "Plan", "Plan -
        ' Kopie", "Plan - Kopie (2)" and so on are tried in order.
        Dim copySuffix As String = " - Kopie"
        Dim numberedCopyFormat As String = "{0} ({1})"
        Dim maxLength As Integer = 50



        ' With noWhitespace the candidates become "Plan-Kopie", "Plan-Kopie(2)" and so on.
        If noWhitespace Then
            copySuffix = copySuffix.Replace(" ", "")
            numberedCopyFormat = numberedCopyFormat.Replace(" ", "")

        End If


        ' InStr is 1-based and returns 0 when the suffix is absent. Everything from the first
        ' occurrence of the suffix on is dropped and the rest is trimmed.
        Dim i = InStr(result, copySuffix)

        If i > 0 Then

            result = Left(result, i - 1).Trim

        End If


        For counter = 0 To 1000

            Dim suffix As String

            Select Case counter

                Case 0 : suffix = ""
                Case 1 : suffix = copySuffix
                Case Else : suffix = String.Format(numberedCopyFormat, copySuffix, counter)

            End Select

            newName = result & suffix

            ' Keeps the suffix and shortens the base instead. A 48-character base plus " - Kopie"
            ' (8) gives 56, so the base is cut to 42 characters, for a result of exactly 50.
            If newName.Length > maxLength Then
                newName = result.Substring(0, maxLength - suffix.Length) & suffix

            End If


            ' If all 1001 candidates exist, the last one tried is returned even though it is
            ' taken.
            If Not nameExists(newName) Then Exit For

        Next

        Return newName

    End Function


End Class
