' Links macros to users and user groups, removes group–macro links, and reads the tables that
' belong to groups. Each Create method builds a link entity with a new Guid and attaches the macro
' and the user or group looked up by id, but does not add it to the store; callers pass the result
' to the matching AddTo method. The Delete methods save at once through SaveChanges. A group list
' is sent to the store as an XML string of the form Groups/Group/GroupID.
Imports CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL
  Implements IDisposable

#Region "Public-Functions"

#Region "GroupFunctions"

  ''' <summary>
  ''' A null list gives Nothing, and an empty list gives an empty Groups element.
  ''' GetTables(grouplist) builds the same shape inline.
  ''' </summary>
  Private Function GetGroupsXml(ByVal groups As List(Of Group)) As XElement
    If groups Is Nothing Then Return Nothing
    Dim grpIds = From grpId In groups
                 Select <Group>
                            <GroupID><%= grpId.GroupID %></GroupID>
                          </Group>
    Dim grpEl = <Groups></Groups>
    grpEl.Add(grpIds)
    Return grpEl
  End Function

#End Region

#Region "MacroUser-Functions"
  Private Function CreateMacroUser() As MacroUser
    Return ManagementData.MacroUser.CreateMacroUser(Guid.NewGuid)
  End Function

  Public Function CreateMacroUser(ByVal macroId As Guid, ByVal userId As Guid) As MacroUser
    ' The entity is only built here and is not part of the store until AddToMacroUser is called.
    Dim newMacroUser = CreateMacroUser()
    newMacroUser.Macro = GetMacro(macroId)
    newMacroUser.User = GetUser(userId)
    Return newMacroUser
  End Function

  Public Sub AddToMacroUser(ByVal macroUser As MacroUser)
    DataStore.AddToMacroUser(macroUser)
  End Sub

#End Region

#Region "MacroUserGroup-Functions"
  Private Function CreateMacroUserGroup() As MacroUserGroup
    Return ManagementData.MacroUserGroup.CreateMacroUserGroup(Guid.NewGuid)
  End Function

  Public Function CreateMacroUserGroup(ByVal macroId As Guid, ByVal userGroupId As Guid) As MacroUserGroup
    ' As with CreateMacroUser, AddToMacroUserGroup must still be called to add the result to the
    ' store.
    Dim newMacroUserGroup = CreateMacroUserGroup()
    newMacroUserGroup.Macro = GetMacro(macroId)
    newMacroUserGroup.UserGroup = GetUserGroup(userGroupId)
    Return newMacroUserGroup
  End Function

  Public Sub AddToMacroUserGroup(ByVal macroUserGroup As MacroUserGroup)
    DataStore.AddToMacroUserGroup(macroUserGroup)
  End Sub

  Public Sub DeleteGroupMacro(groupid As Guid, macroid As Guid)
    Dim dbGroupMacro = (From gm In DataStore.GroupMacro
                        Where gm.Group.GroupID = groupid AndAlso gm.Macro.MacroID = macroid)

    ' Only the first matching link is deleted. When nothing matches, nothing is deleted and no
    ' save happens.
    If dbGroupMacro.Count > 0 Then
      DataStore.DeleteObject(dbGroupMacro.First)
      SaveChanges()
    End If
  End Sub

  Public Sub DeleteGroupMacrosOfMacro(macroid As Guid)
    Dim dbGroupMacros = (From gm In DataStore.GroupMacro
                        Where gm.Macro.MacroID = macroid)

    ' Every match is marked for deletion, then a single SaveChanges commits them all.
    If dbGroupMacros.Count > 0 Then
      For Each item In dbGroupMacros
        DataStore.DeleteObject(item)
      Next
      SaveChanges()
    End If
  End Sub
#End Region

#Region "Table-Functions"

  Public Function GetTables() As List(Of ManagementData.Table)
    ' Include loads each table's Group in the same query, so callers can read it without another
    ' round trip.
    Return (From tb In DataStore.Table.Include("Group")
            Order By tb.AliasInternal).ToList
  End Function

  Public Function GetTables(ByVal grouplist As List(Of Group)) As List(Of Table)
    Dim grpids = From grp In grouplist
                          Select <Group>
                                     <GroupID><%= grp.GroupID %></GroupID>
                                   </Group>
    Dim grpEl = <Groups></Groups>
    grpEl.Add(grpids)
    Dim dbTables = DataStore.GetTablesOfGroups(grpEl.ToString).ToList
    ' The Group and GroupFolder references are loaded explicitly because the stored call returns
    ' the tables without them.
    For Each tb In dbTables
      tb.GroupReference.Load()
      tb.Group.GroupFolderReference.Load()
    Next
    Return dbTables
  End Function

  Public Function GetTables(ByVal group As Group) As IQueryable(Of Table)
    If group.IsNull Then Return Nothing
    ' The tables are counted first so that a group with no tables gives Nothing rather than an
    ' empty query. The query that is returned is deferred.
    Dim tbcount = (From g In DataStore.Table
                  Where g.Group.GroupID = group.GroupID).Count

    If tbcount >= 1 Then
      Return (From tb In (From g In DataStore.Table Where g.Group.GroupID = group.GroupID)
              Order By tb.AliasInternal)
    Else
      Return Nothing
    End If
  End Function

  Public Function GroupContainsTables(ByVal grplist As List(Of Group)) As Boolean
    Dim res = True
    ' res stays True until some group has tables. For example, with groups A (no tables) and B
    ' (two tables), B stops the loop and the result is True. An empty list gives False.
    If grplist.Count > 0 Then
      For Each group As Group In grplist
        Dim tbls = GetTables(group)
        If tbls IsNot Nothing Then
          res = False
          Exit For
        End If
      Next
      If res = False Then
        Return True
      End If
    End If
    Return False
  End Function

  <Obsolete>
  Public Function GetTable(ByVal name As String, ByVal group As Group) As Table
    ' Matches on DbName, whereas GetTableByDisplayName matches on AliasInternal. Both return
    ' Nothing when no table matches.
    Return (From g In DataStore.Table
            Where g.DbName = name AndAlso g.Group.GroupID = group.GroupID).FirstOrDefault
  End Function

  Public Function GetTableByDisplayName(ByVal displayName As String, ByVal group As Group) As Table
    Return (From g In DataStore.Table
            Where g.AliasInternal = displayName AndAlso g.Group.GroupID = group.GroupID).FirstOrDefault
  End Function

#End Region

#Region "Filepath-Functions"

  Public Sub ChangeFilePath(ByVal tbl As Table, ByVal group As Group, ByVal fPath As FilePath, ByVal fullName As String)
    ' fullName is stored as its path relative to fPath, joined with its file name. The other
    ' overload takes the group as its last argument.
    Dim relativPath = fPath.GetRelativPathTo(fullName)
    Dim fName = IO.Path.Combine(relativPath, IO.Path.GetFileName(fullName))
    ChangeFilePath(tbl, fPath, fName, group)
  End Sub

#End Region

#End Region

End Class
