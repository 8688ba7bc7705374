' Looks up and maintains user groups in the data store. It finds the group-to-user-group link for
' a user or a user group, resolves the Windows user name, and creates or fetches user groups by
' name or ID. The parameterless CreateUserGroup picks a free default name through GetNextFreeName,
' using the by-name GetUserGroup as its existence check. It then delegates to the named overload,
' which saves a new group at once through AddToUserGroup.
Imports CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "Methods"

    Public Function GetGroupUserGroups(ByVal user As User, ByVal groupid As Guid) As GroupUserGroup

        ' The join goes through UserUserGroup, so a link counts if any of the user's groups is
        ' linked to groupid; the first such link is returned, or Nothing if there is none.
        Dim guggl = From gug In DataStore.GroupUserGroup
                    Join uug In DataStore.UserUserGroup
                        On gug.UserGroup.UserGroupID Equals uug.UserGroup.UserGroupID
                    Where gug.Group.GroupID = groupid AndAlso uug.User.UserID = user.UserID
                    Select gug

        Return guggl.FirstOrDefault

    End Function

    Public Function GetGroupUserGroups(ByVal usergrp As UserGroup, ByVal groupid As Guid) As GroupUserGroup

        Dim guggl = From gug In DataStore.GroupUserGroup
                    Where gug.Group.GroupID = groupid AndAlso gug.UserGroup.UserGroupID = usergrp.UserGroupID
                    Select gug

        Return guggl.FirstOrDefault

    End Function

    ''' <summary>
    ''' Gibt den Win-User zurück wenn .ApplicationInfo.UseExternalUserInt = False
    ''' </summary>
    ''' <returns>Win-Username inkl Domain ohne Anführungszeichen</returns>
    Public Function GetWindowUserName() As String

        Dim strUserName = String.Empty

        Dim blnAnonymousLogon = UserAppDataBL.GetUserAppDataValue(Environment.UserName, UserAppDataKey.AnonymousLogon).ConvertTo(Of Boolean)(False)
        ' This is True only when anonymous logon is set and the stored master password is blank
        ' after trimming; missing values default to False and "".
        Dim blnEmptyPassword As Boolean = blnAnonymousLogon AndAlso UserAppDataBL.GetUserAppDataValue(Environment.UserName, UserAppDataKey.MasterPassword).ConvertTo(Of String)("").Trim.IsEmpty

        'AnonymousLogon kein Passwerd => nicht weiter kontrollieren auch wenn User nicht existiert
        If Not blnEmptyPassword Then
            ' Maps the Windows account name through its alias to the application's user name.
            strUserName = UserAppDataBL.GetUserNameFromAlias(Environment.UserName)

            Dim User = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetUser(strUserName)
            If User.IsNotNull Then Return strUserName
        End If

        ' Either way the resolved name is returned; it stays empty only in the anonymous,
        ' empty-password case.
        Return strUserName

    End Function

    Public Function CreateUserGroup() As UserGroup

        Const strName = "Neue Benutzergruppe"
        Dim strNewname = GetNextFreeName(strName, AddressOf GetUserGroup)

        Return CreateUserGroup(strNewname, True)

    End Function

    Public Function CreateUserGroup(ByVal name As String, ByVal addToDataStore As Boolean) As UserGroup

        ' An existing group with this name is returned instead of a duplicate, and addToDataStore
        ' is then ignored.
        If (From ug In DataStore.UserGroup Where ug.Name = name).Count = 0 Then

            Dim NewUserGroup = UserGroup.CreateUserGroup(Guid.NewGuid(), name)

            ' With addToDataStore False, the new group is neither added nor saved, so the caller
            ' must handle that.
            If addToDataStore Then AddToUserGroup(NewUserGroup)

            Return NewUserGroup

        Else

            Return (From ug In DataStore.UserGroup Where ug.Name = name Select ug).First

        End If

    End Function

    Private Sub AddToUserGroup(ByVal userGroup As UserGroup)

        DataStore.AddToUserGroup(userGroup)
        ' Saves immediately, so each created group is persisted on its own.
        DataStore.SaveChanges()

    End Sub

    Public Function GetUserGroup(ByVal name As String) As UserGroup

        ' Duplicate names return Nothing, just as no match does.
        If (From ug In DataStore.UserGroup Where ug.Name = name).Count = 1 Then
            Return (From ug In DataStore.UserGroup Where ug.Name = name Select ug).First
        Else
            Return Nothing
        End If

    End Function

    Private Function GetUserGroup(ByVal userGroupId As Guid) As UserGroup

        If (From ug In DataStore.UserGroup Where ug.UserGroupID = userGroupId).Count = 1 Then
            Return (From ug In DataStore.UserGroup Where ug.UserGroupID = userGroupId Select ug).First
        Else
            Return Nothing
        End If

    End Function

    Public Function GetUserGroups() As List(Of UserGroup)

        Dim result As New List(Of UserGroup)
        Dim userGroupList = (From ug In DataStore.UserGroup).ToList

        For Each uGrp As UserGroup In userGroupList
            result.Add(uGrp)
        Next

        Return result

    End Function

#End Region

End Class
