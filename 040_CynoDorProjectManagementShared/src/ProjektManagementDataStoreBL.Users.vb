' Manages user data through the shared DataStore context: removing a user's user-group membership,
' reading the status that links a user to a group through shared user groups, updating stored user
' metadata, building group-to-user-group links, reading user IDs from a group's override settings,
' and creating users. Some methods call SaveChanges at once. Others only stage changes in
' DataStore, so they persist only when a later SaveChanges runs.
#Region " Imports "
Imports System.Xml.Serialization
Imports MapInfo
Imports mi = MapInfo
Imports Extensions
Imports CynoDor.Project.ManagementData
#End Region

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "User"
    ''' <summary>
    ''' If GetGroupUser finds no link, nothing happens. With savechanges False, the deletion is only
    ''' marked in DataStore until a later SaveChanges.
    ''' </summary>
    Public Sub DeleteGroupUser(userid As Guid, groupid As Guid, savechanges As Boolean)
        Dim userUserGroup = GetGroupUser(userid, groupid)
        If (userUserGroup IsNot Nothing) Then
            DataStore.DeleteObject(userUserGroup)
            If savechanges Then Me.SaveChanges()
        End If
    End Sub
    Public Function GetGroupUserGroupStatus(userid As Guid, groupid As Guid) As Integer
        ' The user reaches the group through any user group that both belong to. Sorting ascending
        ' picks the smallest UserStatus when several such paths exist, and FirstOrDefault yields
        ' the type's default when there is none.
        Dim result = (From gug In DataStore.GroupUserGroup
                      Join uug In DataStore.UserUserGroup On gug.UserGroup.UserGroupID Equals uug.UserGroup.UserGroupID
                      Where gug.Group.GroupID = groupid AndAlso uug.User.UserID = userid
                      Order By gug.UserStatus
                      Select gug.UserStatus).FirstOrDefault()
        Return result
    End Function

#End Region

#Region "Save MetaData Changes"
    Public Sub SaveUserMetaChanges(meta As UserMetaData)
        If meta Is Nothing Then Exit Sub
        ' An unchanged entity has nothing to write, so no query runs.
        If meta.EntityState = System.Data.Entity.EntityState.Unchanged Then Return
        ' Only Key, Value and Description are copied onto the stored record. If no record has that
        ' ID, nothing is saved.
        Dim metacheck = (From m In DataStore.UserMetaData
                        Where m.UserMetaDataID = meta.UserMetaDataID)

        If metacheck.Count > 0 Then
            metacheck.First.Key = meta.Key
            metacheck.First.Value = meta.Value
            metacheck.First.Description = meta.Description
            SaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the overload above, this one has no EntityState check. It writes the given values,
    ''' including Nothing. Only the key falls back to meta.Key, when metakeyname is Nothing.
    ''' </summary>
    Public Sub SaveUserMetaChanges(meta As UserMetaData, metakeyname As String, defaultvalue As String, categoryValue As String, description As String)
        If meta Is Nothing Then Exit Sub

        Dim metacheck = (From m In DataStore.UserMetaData
                        Where m.UserMetaDataID = meta.UserMetaDataID)
        Dim key As String

        key = If(metakeyname Is Nothing, meta.Key, metakeyname)


        If metacheck.Count > 0 Then
            metacheck.First.Key = key
            metacheck.First.Value = defaultvalue
            metacheck.First.Category = categoryValue
            metacheck.First.Description = description
            SaveChanges()
        End If

    End Sub
#End Region

#Region " Group user group "
    Private Function CreateGroupUserGroup() As GroupUserGroup
        ' Each link gets a fresh ID and the fixed second argument 3.
        Return GroupUserGroup.CreateGroupUserGroup(Guid.NewGuid, 3)
    End Function

    ''' <summary>
    ''' The link is neither added to DataStore nor saved here; AddToGroupUserGroup adds it, and a
    ''' SaveChanges call persists it.
    ''' </summary>
    Public Function CreateGroupUserGroup(groupId As Guid, userGroupId As Guid) As GroupUserGroup
        Dim obj = CreateGroupUserGroup()
        obj.Group = GetGroup(groupId)
        obj.UserGroup = GetUserGroup(userGroupId)
        Return obj
    End Function

    Public Sub AddToGroupUserGroup(ByVal groupUserGroup As GroupUserGroup)
        DataStore.AddToGroupUserGroup(groupUserGroup)
    End Sub
#End Region

#Region "Group applikation overides settings"
    Public Function GetGroupOverridesSettingsUserIDs(groupId As Guid) As IEnumerable(Of Guid)
        Dim metaValue = GetGroupMetaDataValue(KeyOverridesGroupApplicationSettings, groupId).Trim
        If String.IsNullOrEmpty(metaValue) Then
            Return Nothing
        Else
            Try
                Dim overrideSettings = GetGroupOverridesSettings(groupId)
                ' This counts the child elements, since the selected attribute may be Nothing.
                If (From ll In overrideSettings.Elements Select ll.Attribute(XName.Get("UserID"))).ToList.Count > 0 Then
                    ' Duplicate IDs are removed. An element without a UserID attribute throws
                    ' here, which is logged below and ends in Nothing.
                    Dim t As IEnumerable(Of Guid) = (From ll In overrideSettings.Elements Select ToGuid(ll.Attribute(XName.Get("UserID")).Value)).Distinct.ToList
                    If (t.Count > 0) Then
                        Return t
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If


            Catch ex As Exception
                ApplicationInfo.GetInfo.Protocol.Write(ex)
            End Try
        End If

        Return Nothing
    End Function
#End Region


#Region " Create user "
    Public Function CreateUser(ByVal name As String, password As String, ByVal admin As Boolean, project As Boolean, city As Boolean) As User
        Return CreateUser(name, password, admin, project, city, Nothing)
    End Function

    Public Function CreateUser(ByVal name As String, ByVal password As String, ByVal admin As Boolean, project As Boolean, city As Boolean, ByVal group As UserGroup) As User
        ' The password is lowercased before encryption, so later checks that lowercase the same
        ' way ignore case.
        Dim newUser As User = User.CreateUser(Guid.NewGuid(), name, Helper.EncryptPasswordCaseInsensitive(password.ToLower), admin, project, city, True)
        DataStore.AddToUser(newUser)
        Dim userAppData As UserAppData = UserAppData.CreateUserAppData(Guid.NewGuid, "InterfaceName", "default")
        ' Every new user gets one UserAppData tied to the application named "Project". First
        ' throws if that application is missing.
        Dim app = (From ga In DataStore.CynoDorApplication Where ga.Name = "Project").First
        userAppData.User = newUser
        userAppData.CynoDorApplication = app
        DataStore.AddToUserAppData(userAppData)
        newUser.UserAppData.Add(userAppData)
        ' This first save stores the user and app data before any group membership is added.
        DataStore.SaveChanges()
        ' Either the Admin flag or passing the "Administratoren" group adds the user to the stored
        ' admin group. If that group does not exist, this step is skipped.
        If (newUser.Admin OrElse (group.IsNotNull AndAlso group.Name = "Administratoren")) Then
            Dim adminUserGroup As UserGroup = (From ug In DataStore.UserGroup Where ug.Name = "Administratoren").FirstOrDefault()
            If adminUserGroup.IsNotNull Then
                AddUserToUserGroup(newUser, adminUserGroup, False)
            End If
        End If
        If (group.IsNotNull AndAlso group.Name <> "Administratoren") Then
            Dim storedGroup As UserGroup = (From ug In DataStore.UserGroup Where ug.UserGroupID = group.UserGroupID).First()
            If storedGroup.IsNotNull Then
                AddUserToUserGroup(newUser, storedGroup, False)
            End If
        End If
        ' This persists the memberships that AddUserToUserGroup staged without saving.
        DataStore.SaveChanges()
        Return newUser
    End Function

#End Region


End Class
