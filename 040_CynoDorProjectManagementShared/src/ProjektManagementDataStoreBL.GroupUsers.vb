' Collects a group's users from two sources: direct GroupUser links, and the users of user groups
' linked through GroupUserGroup. It can also filter that result against a per-group override XML
' stored as group metadata. Navigation references are loaded on demand, so each collection walk
' depends on the LazyLoad or Load call before it. Override settings come back as an XElement whose
' child elements are matched to users by their first attribute. The shared overloads work on an
' already parsed element, and status queries combine the user's application state with membership
' status.
Imports CynoDor.Project.ManagementData
Imports System.Text.RegularExpressions
Imports Group = CynoDor.Project.ManagementData.Group
Imports GroupCollection = CynoDor.Project.ManagementData.GroupCollection
Imports CynoDor.Project.Management.Shared.Extensions.ManagementDataExtensions
Imports CynoDor.Project.Management.Shared.Extensions.ManagementDataSortExtensions

Partial Public Class ProjektManagementDataStoreBL

    ''' <summary>
    ''' liefert alle User die der Gruppe (group) zugeordnet sind
    ''' </summary>
    ''' <param name="groupId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GroupAllUsers(ByVal groupId As Guid) As IEnumerable(Of User)
        Dim currentGroup = GetGroup(groupId)
        ' The membership collection has to be loaded before the query below can enumerate it.
        currentGroup.GroupUser.LazyLoad()
        '- alle ObjektReferences in Access GroupUser lesen
        Dim retUsers As New List(Of User)

        ' The helper loads each GroupUser's User reference and returns the same GroupUser, so the
        ' projection can read .User; Distinct drops repeated users.
        For Each gug In (From g In currentGroup.GroupUser
                         Select LoadReferenceGroupUserUser(g).User).Distinct.ToList
            ' Uses identity comparison with Is, so the same user instance is added once.
            If Not retUsers.Where(Function(u) u Is gug).Any Then
                retUsers.Add(gug)
            End If
        Next

        '- alle ObjektReferences in Gruppen die mit dieser Gruppe verknuepft sind
        Dim ugl = LoadReferenceGroupUserGroup(currentGroup).GroupUserGroup
        ' Materializes the linked GroupUserGroup entries so the loop runs over a fixed list.
        Dim ugList As List(Of GroupUserGroup) = (From ug In ugl Select ug).ToList

        ' Untergeordnete Gruppen lesen
        For Each ugloop In ugList
            ' The UserGroup reference is loaded first because its UserUserGroup collection is
            ' reached through it on the next line.
            If ugloop.UserGroupReference.IsLoaded = False Then ugloop.UserGroupReference.Load()
            If ugloop.UserGroup.UserUserGroup.IsLoaded = False Then
                ugloop.UserGroup.UserUserGroup.Load()
            End If
            'hier Verbidnung mit Userobejektreferenzen
            For Each uug In ugloop.UserGroup.UserUserGroup
                uug.UserReference.LazyLoad()
                ' Uses the same identity check, so a user found directly and through a linked
                ' group appears once: direct A,B plus a linked group with B,C gives A,B,C.
                If Not retUsers.Where(Function(u) u Is uug.User).Any Then
                    retUsers.Add(uug.User)
                End If
            Next
        Next
        ' Direct members come first, then users added from linked groups.
        Return retUsers
    End Function


    ''' <summary>
    ''' liefert alle User die der Gruppe (group) zugeordnet sind,
    ''' ausgenommen die difiniert in Group Overide setting
    ''' </summary>
    ''' <param name="groupId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUserExcludeGroupusers(ByVal groupId As Guid) As IEnumerable(Of User)
        ' Nothing means no override list, so every group user is returned unfiltered.
        If GetGroupOverridesSettingsUserIDs(groupId) Is Nothing Then
            Return GroupAllUsers(groupId)
        End If

        ' Each override user id is resolved to a User entity so it can be compared with the
        ' members.
        Dim users As List(Of User) = (From g In GetGroupOverridesSettingsUserIDs(groupId) Select GetUser(g)).ToList

        '- alle ObjektReferences in Gruppen die mit dieser Gruppe verknüpft sind
        Dim u1 As IEnumerable(Of User) = GroupAllUsers(groupId)
        ' Except removes the override users and already yields distinct elements: members A,B,C
        ' with override B give A,C.
        Dim resultList As List(Of User) = (From u In u1 Select u).Except(users).Distinct.ToList
        Return resultList
    End Function
#Region "Load Navigation Objectreferen"
    ''' <summary>
    ''' Only loads the User reference and hands back the same instance so it can be chained inside a
    ''' LINQ projection.
    ''' </summary>
    Private Function LoadReferenceGroupUserUser(ByRef gug As GroupUser) As GroupUser

        gug.UserReference.LazyLoad()

        Return gug
    End Function
    Private Function LoadReferenceGroupUserGroup(ByRef gug As Group) As Group

        gug.GroupUserGroup.LazyLoad()

        Return gug
    End Function
    ''' <summary>
    ''' Loads the table's Group reference before returning it.
    ''' </summary>
    Public Function GetTableGroup(ByRef tbl As Table) As Group

        tbl.GroupReference.LazyLoad()

        Return tbl.Group
    End Function

#End Region
#Region " Overrides Group Settings Handling && zugriffsfunktionen"
    'Global
    Private ReadOnly Property KeyOverridesGroupApplicationSettings As String
        Get
            ' Metadata key shared by the read and save methods; both must use the same key to see
            ' each other's data.
            Return "OverridesGroupSetting"
        End Get
    End Property
    Public Function GetGroupOverridesSettings(ByVal groupId As Guid) As XElement
        ' An empty or whitespace-only value skips parsing and falls through to the empty root
        ' element.
        Dim value As String = GetGroupMetaDataValue(KeyOverridesGroupApplicationSettings, groupId).Trim
        If Not String.IsNullOrEmpty(value) Then
            Try
                ' A parse failure is logged and also falls through, so callers get a non-null
                ' element either way.
                Return XElement.Parse(value)
            Catch ex As Exception
                ApplicationInfo.GetInfo.Protocol.Write(ex)
            End Try
        End If
        Return New XElement("OverridesGroupSetting")
    End Function
    ''' <summary>
    ''' Speichern der Daten für Override Group Settings . 
    ''' Sync mit Methode LoadOverridesGroupSettings 
    ''' in der Reihenfolge des Delete Inserts .
    ''' </summary>
    ''' <param name="groupId"></param>
    ''' <param name="wert"></param>
    ''' <remarks></remarks>
    Public Sub SaveGroupOverridesSettings(ByVal groupId As Guid, ByVal wert As String)
        ' Stores the string without parsing it; malformed XML only shows up when read, where it is
        ' logged and replaced by an empty element.
        SetGroupMetaData(KeyOverridesGroupApplicationSettings, wert, groupId)
    End Sub

    Public Function GroupOverridesSettingsUser(ByVal groupId As Guid, ByVal userId As Guid) As XElement
        Dim groupOverrides As XElement = GetGroupOverridesSettings(groupId)
        Return GroupOverridesSettingsUser(groupOverrides, userId)
    End Function
    ''' <summary>
    ''' Picks the first child element whose first attribute equals userId.ToString() (lowercase,
    ''' hyphenated) and returns Nothing when no element matches.
    ''' </summary>
    Public Shared Function GroupOverridesSettingsUser(ByVal overrideSettings As XElement, ByVal userId As Guid) As XElement
        'XElement Bought side effect free "no module state " alle datenn kommen transpiren aus einder XElement Instanz
        Dim userElemList As List(Of XElement) = (From e In overrideSettings.Elements Where e.FirstAttribute.Value = userId.ToString).ToList
        If userElemList.Count > 0 Then
            Return userElemList(0)
        End If
        Return Nothing


    End Function

    ''' <summary>
    ''' userExists tells a missing user element apart from a missing attribute, since both return an
    ''' empty string.
    ''' </summary>
    Public Function GroupOverridesSettingsUserValue(ByVal groupId As Guid, ByVal userId As Guid, ByVal attribute As String, ByRef userExists As Boolean) As String
        'XElement Bought side effect free "no module state " alle datenn kommen transpiren aus einder XElement Instanz
        Dim groupOverrides As XElement = Me.GroupOverridesSettingsUser(groupId, userId)
        Return GroupOverridesSettingsUserValue(groupOverrides, attribute, userExists)
    End Function
    Public Shared Function GroupOverridesSettingsUserValue(ByVal overrideSettings As XElement, ByVal attribute As String, ByRef userExists As Boolean) As String
        'XElement Bought side effect free "no module state " alle datenn kommen transpiren aus einder XElement Instanz. 
        Dim userElem As XElement = overrideSettings
        If userElem Is Nothing Then
            userExists = False
            Return ""
        End If
        userExists = True
        Dim value As String = ""
        ' A missing attribute leaves the value empty while userExists stays True.
        If userElem.Attribute(attribute).IsNotNull Then

            value = userElem.Attribute(attribute).Value.ToString
        End If
        Return value
    End Function


#End Region

#Region "GroupUser"
    Private Function CreateGroupUser(ByVal groupUserStatus As GroupUserState) As GroupUser
        ' Each record gets a fresh Guid as its key.
        Return GroupUser.CreateGroupUser(Guid.NewGuid, groupUserStatus)
    End Function
    ''' <summary>
    ''' Erzeugen Objekt GroupUser und initialisieert und returniert es.
    ''' </summary>
    ''' <param name="groupId">GroupID</param>
    ''' <param name="userId">UserId</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateGroupUser(ByVal groupId As Guid, ByVal userId As Guid) As GroupUser
        ' The public overload always starts a membership with the status UserApplied.
        Return CreateGroupUser(groupId, userId, ManagementData.GroupUserState.UserApplied)

    End Function
    Private Function CreateGroupUser(ByVal groupId As Guid, ByVal userId As Guid, ByVal groupUserStatus As GroupUserState) As GroupUser
        Dim gu As GroupUser = CreateGroupUser(groupUserStatus)
        ' Resolves the group and user entities by id and sets them as the record's navigation
        ' properties.
        gu.Group = Me.GetGroup(groupId)
        gu.User = Me.GetUser(userId)
        Return gu
    End Function
    Public Sub AddToGroupUser(ByVal groupId As Guid, ByVal userId As Guid, ByVal groupUserStatus As GroupUserState)
        Dim gu As GroupUser = CreateGroupUser(groupId, userId, groupUserStatus)
        AddToGroupUser(gu)

    End Sub
    Public Sub AddToGroupUser(ByVal groupUser As GroupUser)
        ' Hands the record to the data store.
        Me.DataStore.AddToGroupUser(groupUser)
    End Sub
    ''' <summary>
    ''' Returns the first matching record, or Nothing when the user is not directly in the group.
    ''' </summary>
    Public Function GetGroupUser(ByVal userid As Guid, ByVal groupid As Guid) As GroupUser
        Return (From gu As GroupUser In
               Me.DataStore.GroupUser
           Where gu.User.UserID = userid AndAlso gu.Group.GroupID = groupid
           Select gu).FirstOrDefault
    End Function
#End Region

    ''' <summary>
    ''' A deactivated user short-circuits. Otherwise a non-zero direct status wins and the
    ''' group-derived status is used only when the direct status is 0; both 0 means deactivated.
    ''' Examples: direct 0 and group 3 gives 3, direct 2 and group 3 gives 2.
    ''' </summary>
    Public Function GetGroupUserState(ByVal userid As Guid, ByVal groupid As Guid) As Integer
        Dim state As UserState = GetUser(userid).GetUserState(ApplicationInfo.GetInfo.ApplicationType)
        If state = ManagementData.UserState.UserDeactivated Then
            Return ManagementData.UserState.UserDeactivated
        End If
        Dim groupUserStatus As Integer = GetGroupUserStatus(userid, groupid)
        Dim groupUserGroupStatus As Integer = GetGroupUserGroupStatus(userid, groupid)
        If groupUserStatus = 0 AndAlso groupUserGroupStatus = 0 Then
            Return ManagementData.UserState.UserDeactivated
        ElseIf groupUserStatus = 0 AndAlso groupUserGroupStatus <> 0 Then
            Return groupUserGroupStatus
        ElseIf groupUserStatus <> 0 AndAlso groupUserGroupStatus = 0 Then
            Return groupUserStatus
        Else
            Return groupUserStatus
        End If
    End Function
    ''' <summary>
    ''' Takes the lowest UserStatus among matching records; FirstOrDefault yields 0 when there is
    ''' none, which GetGroupUserState reads as no direct membership.
    ''' </summary>
    Public Function GetGroupUserStatus(ByVal userid As Guid, ByVal groupid As Guid) As Integer
        Return (From gu As GroupUser In
               Me.DataStore.GroupUser
           Where gu.User.UserID = userid AndAlso gu.Group.GroupID = groupid
           Order By gu.UserStatus Ascending
           Select gu.UserStatus).FirstOrDefault
    End Function

End Class
