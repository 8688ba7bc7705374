' Gives the business layer access to user-group-to-group links, key/value metadata on groups and
' on Internet City projects, and macros with their user and group links, all through the shared
' DataStore context. Lookups query DataStore and return the first match or Nothing. Setters change
' or add tracked entities without saving, so callers must call SaveChanges later, while
' DeleteGroupUserGroup saves only when asked. Both metadata setters update the first entry with
' the key for that owner, or else create one with a new Guid if the owner exists.
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "GroupUserGroup"

    ''' <summary>
    ''' Returns Nothing when the user group is not linked to the group; both IDs must match on the
    ''' same link row.
    ''' </summary>
    Private Function GetGroupUserGroup(ByVal usergroupid As Guid, ByVal groupid As Guid) As GroupUserGroup
        Return (From gug As GroupUserGroup In DataStore.GroupUserGroup
                Where gug.UserGroup.UserGroupID = usergroupid AndAlso gug.Group.GroupID = groupid).FirstOrDefault
    End Function

    ''' <summary>
    ''' With savechanges False the deletion is only marked in DataStore, so callers can batch
    ''' several deletions into one later SaveChanges; a missing link is ignored without error.
    ''' </summary>
    Public Sub DeleteGroupUserGroup(ByVal usergroupid As Guid, ByVal groupid As Guid, ByVal savechanges As Boolean)
        Dim usergroupgroup As GroupUserGroup = GetGroupUserGroup(usergroupid, groupid)
        If usergroupgroup IsNot Nothing Then
            DataStore.DeleteObject(usergroupgroup)
            If savechanges = True Then
                Me.SaveChanges()
            End If
        End If
    End Sub

#End Region
#Region "Group Meta"
    Private Function GetGroupMetaData(key As String, groupId As Guid) As GroupMetaData
        ' The results are materialized with ToList first, so LoadGroupMetaDataGroup runs in memory
        ' rather than being translated into the store query.
        Dim entries = (From met In DataStore.GroupMetaData Where (met.Key = key AndAlso met.Group.GroupID = groupId)).ToList
        If entries.Count > 0 Then
            ' Only the first match is returned, with its Group reference loaded; any further
            ' entries with the same key for this group are ignored.
            Return (From met In entries Select LoadGroupMetaDataGroup(met)).First
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Callers get a string instead of Nothing when no entry exists for the key.
    ''' </summary>
    Private Function GetGroupMetaDataValue(key As String, groupId As Guid) As String
        Dim metaData = GetGroupMetaData(key, groupId)
        If metaData Is Nothing Then
            Return ""
        Else
            Return metaData.Value
        End If
    End Function


    'Loading of Group on Metadata entry, if not already loaded
    Private Function LoadGroupMetaDataGroup(ByVal value As GroupMetaData) As GroupMetaData
        value.GroupReference.LazyLoad()
        Return value
    End Function

    Public Sub SetGroupMetaData(key As String, value As String, currGroupId As Guid)
        ' Example: a key "Theme" already stored for the group is overwritten in place, while a key
        ' not yet present gets a new entry with a fresh Guid, linked to the group fetched from
        ' this context.
        Dim entries = (From m In DataStore.GroupMetaData Where (m.Key = key AndAlso m.Group.GroupID = currGroupId)).ToList
        If entries.Count > 0 Then
            Dim entry = entries(0)
            ' The value is assigned only when the text differs.
            If entry.Value <> value Then
                entry.Value = value
            End If
        Else
            Dim grp = GetGroup(currGroupId)
            ' An unknown group ID adds nothing and raises no error.
            If grp IsNot Nothing Then
                Dim newGrpMetadata = GroupMetaData.CreateGroupMetaData(Guid.NewGuid, key, value)
                newGrpMetadata.Group = grp
                DataStore.AddToGroupMetaData(newGrpMetadata)
            End If
        End If
    End Sub
#End Region

#Region "Internet City"
#Region "WMS Portal Settings"
    ''' <summary>
    ''' Fixed key under which the WMS portal settings text is kept in the project's metadata.
    ''' </summary>
    Private ReadOnly Property KeyWmsPortalSettings As String
        Get
            Return "ICOpenWmsPortalSettings"
        End Get
    End Property

    ''' <summary>
    ''' Behaves like SetICMetaData for this key: the project ID selects the owner, and wert is the
    ''' text that is stored.
    ''' </summary>
    Public Sub SaveWmsPortalSettings(icprjId As Guid, wert As String)
        SetICMetaData(KeyWmsPortalSettings, wert, icprjId)
    End Sub
#End Region

#Region "Meta-Daten"
    Public Sub SetICMetaData(key As String, value As String, currICprjId As Guid)

        ' Only the first matching entry is changed, or one is added to the project if none matches;
        ' nothing is saved here.
        Dim entries = (From m In DataStore.InternetCityProjektMetaData Where (m.Key = key AndAlso m.InternetCityProjekt.InternetCityProjektID = currICprjId)).ToList
        If entries.Count > 0 Then
            Dim entry = entries(0)
            If entry.Value <> value Then
                entry.Value = value
            End If
        Else
            ' If no project has this ID, nothing is added.
            Dim icPrj = (From p In DataStore.InternetCityProjekt Where p.InternetCityProjektID = currICprjId).FirstOrDefault
            If icPrj IsNot Nothing Then
                Dim newIcMetadata = InternetCityProjektMetaData.CreateInternetCityProjektMetaData(Guid.NewGuid, key, value)
                newIcMetadata.InternetCityProjekt = icPrj
                DataStore.AddToInternetCityProjektMetaData(newIcMetadata)
            End If
        End If
    End Sub
#End Region
#End Region

#Region "Macro"
    ''' <summary>
    ''' Shared base for the public overloads; it builds a new macro with a fresh Guid and the given
    ''' text, not yet linked to any user or group.
    ''' </summary>
    Private Function CreateMacro(name As String, text As String) As Macro
        Dim newMacro = Macro.CreateMacro(Guid.NewGuid, name)
        newMacro.Text = text

        Return newMacro
    End Function

    Public Function CreateMacro(name As String, text As String, user As User) As Macro
        Dim newMacro = CreateMacro(name, text)

        If user IsNot Nothing Then
            Dim newMacroUser As MacroUser = MacroUser.CreateMacroUser(Guid.NewGuid)
            ' The user is reloaded by ID through GetUser, so the link points at the instance from
            ' this context rather than the caller's object.
            newMacroUser.User = GetUser(user.UserID)

            newMacro.MacroUser.Add(newMacroUser)
        End If

        Return newMacro
    End Function

    Public Function CreateMacro(name As String, text As String, group As Group) As Macro
        Dim newMacro = CreateMacro(name, text)

        If group IsNot Nothing Then
            Dim newGroupMacro As GroupMacro = GroupMacro.CreateGroupMacro(Guid.NewGuid)
            ' The link is tied to the macro through its Macro reference and to the group that is
            ' reloaded by ID from this context.
            newGroupMacro.Macro = newMacro
            newGroupMacro.Group = GetGroup(group.GroupID)
        End If

        Return newMacro
    End Function

    Public Function CreateMacro(name As String, text As String, user As User, group As Group) As Macro
        ' Reuses the user overload, then adds the same group link as the group-only overload, so
        ' either user or group may be Nothing.
        Dim newIM As Macro = CreateMacro(name, text, user)

        If group IsNot Nothing Then
            Dim newGroupMacro As GroupMacro = GroupMacro.CreateGroupMacro(Guid.NewGuid)
            newGroupMacro.Macro = newIM
            newGroupMacro.Group = GetGroup(group.GroupID)
        End If

        Return newIM
    End Function

    ''' <summary>
    ''' Registers each MacroUser, MacroUserGroup and GroupMacro link whose ID the store query does
    ''' not find, then registers the macro itself; nothing is saved here.
    ''' </summary>
    Public Sub AddToMacro(macro As Macro)
        For Each curMacroUser In macro.MacroUser
            Dim usrId = curMacroUser.MacroUserID
            If (From mu In DataStore.MacroUser Where mu.MacroUserID = usrId).Count = 0 Then
                DataStore.AddToMacroUser(curMacroUser)
            End If
        Next
        For Each curMacroUserGroup In macro.MacroUserGroup
            Dim usrGrpId = curMacroUserGroup.MacroUserGroupID
            If (From mug In DataStore.MacroUserGroup Where mug.MacroUserGroupID = usrGrpId).Count = 0 Then
                DataStore.AddToMacroUserGroup(curMacroUserGroup)
            End If
        Next
        For Each curGroupMacro In macro.GroupMacro
            Dim grpMacroId = curGroupMacro.GroupMacroID
            If (From gm In DataStore.GroupMacro Where gm.GroupMacroID = grpMacroId).Count = 0 Then
                DataStore.AddToGroupMacro(curGroupMacro)
            End If
        Next
        DataStore.AddToMacro(macro)
    End Sub

    Public Function GetMacro(macroId As Guid) As Macro
        ' Returns Nothing when no macro has this ID.
        Return (From m In DataStore.Macro Where m.MacroID = macroId).FirstOrDefault
    End Function
#End Region

End Class
