' Answers user-group membership questions through the UserUserGroup link records: who is in a
' group, who is not, which groups a user belongs to, and whether a group collection is reached
' through any of the user's groups.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Contracts

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "Methods"

#Region "User Methods"

    Public Function GetUserFromUserGroup(usergroupId As Guid) As IEnumerable(Of User)
        ' No Distinct is applied here, so a user linked to the group by two link rows would appear
        ' twice.
        Return From u In DataStore.User Join uug In DataStore.UserUserGroup.Where(Function(uug) uug.UserGroup.UserGroupID = usergroupId) On u Equals uug.User Order By u.Name Select u
    End Function

    Public Function GetUserExcludeUserGroup(userGroupId As Guid) As IEnumerable(Of User)
        Dim usrInGrp As IQueryable(Of User) = (From usrgrp In DataStore.UserUserGroup Where usrgrp.UserGroup.UserGroupID = userGroupId Select usrgrp.User)
        ' Except removes group members from all users, and it also drops any duplicates from the
        ' result.
        Return (From u In DataStore.User Select u).Except(usrInGrp)
    End Function

    Public Function GetUserInUserGroup(userId As Guid) As IEnumerable(Of UserGroup)
        ' Distinct collapses repeated link rows for the same group into one entry.
        Return (From usrgrp In DataStore.UserUserGroup Where usrgrp.User.UserID = userId Select usrgrp.UserGroup).Distinct()
    End Function

#End Region
    Public Function CheckGrpCollectionUserGroup(userId As Guid, grpCollectionId As Guid) As GroupCollection
        Dim userGroups = (From usrgrp In DataStore.UserUserGroup Where usrgrp.User.UserID = userId Select usrgrp.UserGroup).ToList()
        Dim grpColl As GroupCollection = Nothing
        For Each itm In userGroups
            ' This runs one query for each of the user's groups.
            Dim temp = (From gc In DataStore.GroupCollection Where gc.UserGroup.UserGroupID = itm.UserGroupID And gc.GroupCollectionID = grpCollectionId Select gc).FirstOrDefault()
            ' A later match overwrites an earlier one, so the last matching group wins; the method
            ' returns Nothing if no group matches.
            If temp.IsNotNull() Then grpColl = temp
        Next
        Return grpColl
    End Function
#End Region
End Class
