' Manages user-group membership and file-path records on the Entity Framework context exposed as
' DataStore. Group lookups trigger lazy loading of chosen related groups, users and macros so
' callers receive populated navigation properties. Adding a membership creates a UserUserGroup
' link entity and can mark administrators. File-path creation assigns the next sequential numeric
' ID and can rename via GetNextFreeName with FilePathExists as the test. Some methods save at
' once, others leave saving to the caller.
Imports System.Data.Entity
Imports CynoDor.Project.ManagementData
Imports CynoDor.[Shared]

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

    Public Function GetUserGroups(ByVal uGroupIds As List(Of Guid), ByVal loadGroupReferences As Boolean, ByVal loadUserReferences As Boolean, ByVal loadMacroReferences As Boolean) As List(Of UserGroup)
        ' The whole UserGroup table is read with ToList before the join, so filtering by uGroupIds
        ' happens in memory. Unknown ids are dropped, and an id listed twice returns its group
        ' twice.
        Dim result = (From uGrp In (DataStore.UserGroup.ToList) Join id In uGroupIds On uGrp.UserGroupID Equals id Select uGrp).ToList
        For Each uGrp In result
            ' Each flag loads one branch of references independently. The macro branch also
            ' descends into each macro's groups and their folders.
            If loadGroupReferences Then
                uGrp.GroupUserGroup.LazyLoad()
                For Each grpUsrGrp In uGrp.GroupUserGroup
                    grpUsrGrp.GroupReference.LazyLoad()
                    grpUsrGrp.Group.GroupFolderReference.LazyLoad()
                Next
            End If

            If loadUserReferences Then
                uGrp.UserUserGroup.LazyLoad()
                For Each usrUsrGrp In uGrp.UserUserGroup
                    usrUsrGrp.UserReference.LazyLoad()
                Next
            End If

            If loadMacroReferences Then
                uGrp.MacroUserGroup.LazyLoad()
                For Each usrMacroGrp In uGrp.MacroUserGroup
                    usrMacroGrp.MacroReference.LazyLoad()
                    usrMacroGrp.Macro.GroupMacro.LazyLoad()
                    For Each grpMacro In usrMacroGrp.Macro.GroupMacro.ToList
                        grpMacro.GroupReference.LazyLoad()
                        grpMacro.Group.GroupFolderReference.LazyLoad()
                    Next
                Next
            End If
        Next
        Return result
    End Function

    Public Function GetUserGroupsExcludeUser(ByVal userId As Guid) As IEnumerable(Of UserGroup)
        ' The groups the user already belongs to. Except removes them from all groups, leaving
        ' only the groups the user is not in.
        Dim usedGroupsQuery = From usrgrp In DataStore.UserUserGroup Where usrgrp.User.UserID = userId Select usrgrp.UserGroup
        Return (From ug In DataStore.UserGroup Select ug).Except(usedGroupsQuery).ToList()
    End Function

    Public Function AddUserToUserGroup(ByVal [user] As User, ByVal userGroup As UserGroup, ByVal saveChanges As Boolean) As Boolean
        ' Wenn der Benutzer schon in der Gruppe ist, dann wird er kein zweites Mal in den Datenstore aufgenommen
        ' stattdessen geben wir false zurück
        Dim userId As Guid = [user].UserID
        Dim groupId As Guid = [userGroup].UserGroupID

        Dim storedUser As User = (From u In Me.DataStore.User Where u.UserID = userId).FirstOrDefault
        ' The group must exist in the store, since First throws InvalidOperationException
        ' otherwise.
        Dim uge As UserGroup = (From ug In Me.DataStore.UserGroup Where ug.UserGroupID = groupId).First
        ' Existiert er schon ?
        Dim userGroupCount As Integer = (From uug In Me.DataStore.UserUserGroup Where uug.UserGroup.UserGroupID = uge.UserGroupID AndAlso
                                         uug.User.UserID = storedUser.UserID).Count

        ' A count of zero means no link exists yet. The method returns True after adding one and
        ' False when the user is already a member, so no duplicate link is created.
        If userGroupCount = 0 Then
            ' ... existiert nicht, dann mache alles
            Dim group As UserUserGroup = UserUserGroup.CreateUserUserGroup(Guid.NewGuid())
            group.User = storedUser
            group.UserGroup = uge
            DataStore.AddToUserUserGroup(group)

            ' The case-sensitive name match sets Admin on both the passed object and the tracked
            ' entity.
            If userGroup.Name = "Administratoren" Then
                [user].Admin = True
                storedUser.Admin = True
            End If

            ' Passing False lets batch callers such as AddUserToUserGroups commit once at the end.
            If saveChanges Then
                Me.SaveChanges()
            End If

            Return True
        Else
            Return False
        End If
    End Function

    Public Sub AddUserToUserGroups(ByVal [user] As User, ByVal userGroups As IEnumerable(Of UserGroup))
        For Each userGroup In userGroups
            AddUserToUserGroup([user], userGroup, False)
        Next

        ' A single SaveChanges commits every link added in the loop.
        SaveChanges()
    End Sub

    Public Function GetUserinterfacesOrderByName() As IEnumerable(Of String)
        ' The key is matched case-insensitively, and values are deduplicated and sorted.
        Return (From md In DataStore.CynoDorMetaData
                Where md.Key.ToLower = "userinterface"
                Select md.Value).Distinct().OrderBy(Function(v) v).ToList()
    End Function

#Region "FilePath"
    Private Function FilePathExists(ByVal name As String) As Boolean
        ' Case-insensitive name match, used as the existence test for GetNextFreeName.
        Dim count As Integer = (From fp In Me.DataStore.FilePath Where fp.Name.ToLower = name.ToLower).Count
        Return count > 0
    End Function

    Public Function CreateAndAddFilePath(ByVal name As String, ByVal path As String) As FilePath
        ' Uses a new Guid and an empty description, and keeps the name unchanged.
        Return CreateAndAddFilePath(Guid.NewGuid(), name, path, String.Empty, False)
    End Function

    Public Function CreateAndAddFilePath(ByVal id As Guid, ByVal name As String, ByVal path As String, ByVal description As String, ByVal uniqueName As Boolean) As FilePath
        ' The count guards the Max call, which would return no value on an empty table. With
        ' existing IDs 1–5 the new path gets 6; with an empty table it gets 1.
        Dim fpCount As Integer = (From f In DataStore.FilePath Select f.CynoDorPathID).Count
        Dim nextGASPathID As Integer = 0
        If fpCount > 0 Then
            nextGASPathID = (From f In DataStore.FilePath Select f.CynoDorPathID).Max.Value
        End If

        If uniqueName Then
            name = GetNextFreeName(name, AddressOf FilePathExists)
        End If

        Dim fp As FilePath = FilePath.CreateFilePath(id, name, path)
        fp.CynoDorPathID = nextGASPathID + 1
        fp.Description = description
        DataStore.AddToFilePath(fp)
        ' Saves immediately, unlike AddToFilePath, which only adds the entity and leaves saving to
        ' the caller.
        DataStore.SaveChanges()

        Return fp
    End Function

    Public Sub AddToFilePath(ByVal filePath As FilePath)
        DataStore.AddToFilePath(filePath)
    End Sub

    Public Function GetFilePath() As IQueryable(Of FilePath)
        ' Returns an unexecuted query ordered by name.
        Return (From fp In DataStore.FilePath Order By fp.Name Select fp)
    End Function
#End Region

End Class
