Imports CynoDor.Project.ManagementData
Imports System.Data.Entity.Core.Objects
Imports System.Linq.Expressions
Imports CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.Management.Shared.Extensions

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

    ''' <summary>
    ''' Decides the access level in three steps: the licence check first, then direct membership,
    ''' then membership through user groups. Any case not matched ends as Unlicensed, so a
    ''' non-member never gets Read.
    ''' </summary>
    Public Shared Function GetGroupUserStateWithoutUserStateCheck(ByVal group As Group, ByVal ignoreLicense As Boolean, ByVal user As User) As GroupUserState
        Dim appName As String
        'Ist der Groupuser lizenziert?
        If Not ignoreLicense Then
            appName = group.GetApplicationName(user)
            ' An empty application name skips the licence check entirely.
            If Not String.IsNullOrEmpty(appName) Then
                Dim licenseMgr As LicenseBL
                Dim licenseType As LicenseBL.LicenseTypeEnum
                licenseMgr = New LicenseBL(user, ApplicationInfo.GetInfo.ApplicationType)
                licenseType = licenseMgr.GetLicenseType(appName)
                ' Only the Info licence type blocks access. All other licence types go on to the
                ' membership checks.
                If licenseType = LicenseBL.LicenseTypeEnum.Info Then
                    Return GroupUserState.Unlicensed
                End If
            End If
        End If

        'Alle Gruppenbenutzer während überprüfung lazy load
        group.GroupUser.LazyLoad()
        ' The filter below reads gu.User for every entry, so each user reference is loaded before
        ' it runs.
        For Each groupUser As GroupUser In group.GroupUser
            groupUser.UserReference.LazyLoad()
        Next
        'Suche den Status des Benutzers
        Dim usrState As IEnumerable(Of Integer)
        Dim tmpCount As Integer
        usrState = group.GroupUser.Where(Function(gu) gu.User.UserID = user.UserID).Select(Function(gu) gu.UserStatus)
        tmpCount = usrState.Count
        If tmpCount > 0 Then
            ' Direct membership takes priority over user-group membership. If the user appears
            ' twice, only the first row counts. Status 1 is Read, 2 is Write, and any other value
            ' is Unlicensed.
            Select Case usrState.First
                Case 1
                    Return GroupUserState.Read
                Case 2
                    Return GroupUserState.Write
                Case Else
                    Return GroupUserState.Unlicensed
            End Select
        Else 'Überprüfung des Users der Gruppe über gruppenbenutzergruppe
            ' FirstOrDefault runs the query inside the Using block, before the context is
            ' disposed.
            Using pmds As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                ' Ascending order picks the lowest status across all of the user's groups. For
                ' example, statuses 2 and 1 give 1, which is Read. With no row the result is 0, so
                ' the check below fails and the function ends as Unlicensed.
                tmpCount = (From gug In pmds.GroupUserGroup
                           Join uug In pmds.UserUserGroup
                           On gug.UserGroup.UserGroupID Equals uug.UserGroup.UserGroupID
                           Where gug.Group.GroupID = group.GroupID AndAlso uug.User.UserID = user.UserID
                           Order By gug.UserStatus
                           Select gug.UserStatus
                          ).FirstOrDefault
            End Using
            If tmpCount > 0 Then
                Select Case tmpCount
                    Case 1
                        Return GroupUserState.Read
                    Case 2
                        Return GroupUserState.Write
                    Case Else
                        Return GroupUserState.Unlicensed
                End Select
            End If
        End If
        Return GroupUserState.Unlicensed
    End Function

    ''' <summary>
    ''' Prüfung ob ein Gruppen am Server bereits vorhanden ist.
    ''' </summary>
    ''' <param name="name">Gruppenname</param>
    ''' <returns>False = Keine Gruppe mit dem Namen vorhanden
    '''          True = Gruppe bereits vorhanden.</returns>
    Public Function GroupExists(ByVal name As String) As Boolean
        Dim grpCount As Integer
        grpCount = (From g As Group In DataStore.Group
                   Where g.Name = name
                   Select g).Count
        Return grpCount > 0
    End Function

    Private Function GroupExists(ByVal id As Guid) As Boolean
        Dim grpCount As Integer
        grpCount = (From g As Group In DataStore.Group
                   Where g.GroupID = id
                   Select g).Count
        Return grpCount > 0
    End Function

    ''' <summary>
    ''' Erstellt eine neue Gruppe
    ''' </summary>
    ''' <param name="name">Kurzname des Projekts</param>
    Public Function AddGroup(ByVal name As String, ByVal order As Integer) As Group
        Dim grp As Group
        ' An order of 0 means "append at the end". If the highest stored order is 5, the new group
        ' gets 6; with no groups it gets 1.
        If order = 0 Then
            order = GroupMaxOrder() + 1
        End If
        grp = CreateGroup(name, order)
        DataStore.AddToGroup(grp)
        Return grp
    End Function

    ''' <summary>
    ''' Erstellt eine neue Gruppe
    ''' </summary>
    ''' <param name="name">Kurzname des Projekts</param>
    ''' <param name="user">Referenz zur Benutzern</param>
    ''' <param name="groupUserStatus">Zuweisung welche Projekte welcher Benutzer überhaupt updaten bzw. einsehen darf</param>
    Public Function AddGroup(ByVal name As String, ByVal user As User, ByVal groupUserStatus As GroupUserState) As Group
        Dim grp As Group
        Dim order As Integer = GroupMaxOrder() + 1
        grp = CreateGroup(name, user, groupUserStatus, order)
        DataStore.AddToGroup(grp)
        Return grp
    End Function
    ''' <summary>
    ''' Ermittelt alle zur Verfügung stehenden projekte.
    ''' </summary>
    Public Function GetGroups() As IQueryable(Of Group)
        Return DataStore.Group.Include(Function(g) g.GroupFolder)
    End Function

    Public Function GetGroup(ByVal name As String) As Group
        ' The existence check comes first because First throws on an empty result. If several
        ' groups share the name, which one comes back is not defined.
        If GroupExists(name) Then
            Return (From g As Group In DataStore.Group
                   Where g.Name = name).Select(Function(g) g).First
        Else
            Return Nothing
        End If
    End Function

#Region "Group Functions"
    Public Function GetGroups(ByVal user As User) As IEnumerable(Of Group)
        If Not user Is Nothing Then
            Return DataStore.GetGroup(user.UserID)
        Else
            Return DataStore.GetGroup(Nothing)
        End If
    End Function

    ''' <summary>
    ''' Ermittelt alle Gruppen welche mit zugewiesenen gruppen verbinden sind über usergruppe und gruppenusergruppen
    ''' </summary>
    ''' <param name="usergrp">Benutzergruppe</param>
    ''' <returns>Liste von zugewiesenen Gruppen</returns>
    Public Function GetGroups(ByVal usergrp As UserGroup) As IEnumerable(Of Group)
        If Not usergrp Is Nothing Then
            Return (From g As GroupUserGroup In DataStore.GroupUserGroup
                   Where g.UserGroup.UserGroupID = usergrp.UserGroupID
                   Select g.Group).ToList
        Else
            ' A null user group returns Nothing rather than an empty list, so callers must check
            ' for it.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Ermittelt eine Gruppe anhand der UserGroupID
    ''' </summary>
    Public Function GetGroup(ByVal groupId As Guid) As Group
        If GroupExists(groupId) Then
            Dim grp As Group
            grp = (From g As Group In DataStore.Group
             Where g.GroupID = groupId).Select(Function(g) g).First
            ' The folder reference is loaded here so callers can read it. GetGroups() does the
            ' same with Include.
            grp.GroupFolderReference.LazyLoad()
            Return grp
        Else
            Return Nothing
        End If
    End Function

    Public Overloads Function GroupMaxOrder() As Integer
        Dim maxVal As Integer = 0
        ' The count check avoids Max on an empty table, which throws instead of returning 0.
        If DataStore.Group.Count > 0 Then
            maxVal = (From mo As Group In DataStore.Group
                      Select mo.Order).Max
        End If
        Return maxVal
    End Function

#End Region

#Region "Create Functions"
    ''' <summary>Factorymethode erstellt eine Gruppeninstanz.
    ''' Die erstellte Gruppe wird nicht dem DataStore hinzugefügt und muss manuell hinzugefügt werden.</summary> 
    ''' <returns>Gruppeninstanz ohne GroupUser</returns>
    ''' <param name="name">Kurzname des Projekts</param>
    ''' <remarks>Die erstellte Gruppe wird nicht automatisch dem DataStore hinzugefügt und muss manuell hinzugefügt werden.</remarks>
    Private Function CreateGroup(ByVal name As String, ByVal order As Integer) As Group
        Return CreateGroup(name, False, order)
    End Function
    ''' <summary>Factorymethode erstellt eine Gruppeninstanz sowie die mit ihr verbundene Gruppenuser.
    ''' Die erstellte Gruppe samt verbindungsobjekt wird nicht dem DataStore hinzugefügt und muss manuell hinzugefügt werden.</summary> 
    ''' <returns>Verknüpfte Gruppe mit verbindungsobjekt samt Benutzerinstanz</returns>
    ''' <param name="name">Gruppe-Name</param>
    ''' <param name="user">Referenz zur Benutzern</param>
    ''' <param name="groupUserStatus">Zuweisung welche Projekte welcher Benutzer überhaupt updaten bzw. einsehen darf</param> 
    Private Function CreateGroup(ByVal name As String, ByVal user As User, ByVal groupUserStatus As GroupUserState, ByVal order As Integer) As Group
        Return CreateGroup(name, user, groupUserStatus, False, order)
    End Function

    ''' <summary>
    ''' With addToDataStore False, neither the group nor the group user is added here. The caller
    ''' has to add the group.
    ''' </summary>
    Private Function CreateGroup(ByVal name As String, ByVal user As User, ByVal groupUserStatus As GroupUserState, ByVal addToDataStore As Boolean, ByVal order As Integer) As Group
        Dim grp As Group
        Dim grpUsr As GroupUser
        grp = CreateGroup(name, addToDataStore, order)
        grpUsr = CreateGroupUser(groupUserStatus)
        grpUsr.User = user
        If addToDataStore Then
            DataStore.AddToGroupUser(grpUsr)
        End If
        ' The group user is attached through the collection, so it stays linked to this group.
        grp.GroupUser.Add(grpUsr)
        Return grp
    End Function

    ''' <summary>Factorymethode erstellt eine Gruppeninstanz mit einer neuen GroupId.
    ''' Hat dabei die Möglichkeit der soforte Speicherung in den ProjektmanagentDataStore</summary> 
    Public Function CreateGroup(ByVal name As String, ByVal addToDataStore As Boolean, ByVal order As Integer) As Group
        Dim grp As Group
        grp = ManagementData.Group.CreateGroup(Guid.NewGuid, name, order)
        If addToDataStore Then
            Me.DataStore.AddToGroup(grp)
        End If
        Return grp
    End Function

    Public Overloads Shared Function Group(ByRef groupCol As GroupCollectionGroup) As Group
        ' The reference is loaded first, so the group is returned even when groupCol was fetched
        ' without it.
        groupCol.GroupReference.LazyLoad()
        Return groupCol.Group
    End Function

#End Region

End Class
