Imports System.IO
Imports System.Data.Entity
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.[Shared].Types.Search
Imports CynoDor.Project.Management.[Shared].Serializer
Imports System.Text.RegularExpressions
Imports Group = CynoDor.Project.ManagementData.Group
Imports GroupCollection = CynoDor.Project.ManagementData.GroupCollection
Imports CynoDor.Data
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis

Namespace Extensions
    ''' <summary>
    ''' Extension methods over the management entities Group, GroupCollection, User, Table,
    ''' TableRelation and Macro. Many of them lazily load a navigation reference before reading it,
    ''' and open a short-lived ProjektManagementDataStoreBL or data store in a Using block for
    ''' lookups the entity instance cannot answer by itself.
    ''' </summary>
    Public Module ManagementDataExtensions

        ''' <summary>
        ''' Returns a list holding at most one folder: the direct parent of the given folder, or
        ''' nothing when it has none. Further ancestors are not followed. ParentReference is loaded
        ''' first so that Parent is populated before the null check.
        ''' </summary>
        Private Function GetGroupFolders(groupFolder As GroupFolder) As List(Of GroupFolder)
            Dim groupFolders As List(Of GroupFolder) = New List(Of GroupFolder)()

            groupFolder.ParentReference.LazyLoad()
            If groupFolder.Parent.IsNotNull Then
                groupFolders.Add(groupFolder.Parent)
            End If

            Return groupFolders
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetRibbonTabName(group As Group) As String
            ' The tab name is derived only from the caption, so groups with the same Ribbon_Tab
            ' metadata land on the same tab; a group without that metadata gives
            ' "TabDeveloperFachmodule".
            Return $"TabDeveloper{group.GetRibbonTabCaption}"
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetRibbonTabCaption(group As Group) As String
            ' Reading the metadata may re-fetch the group from the store when its metadata
            ' collection is not loaded yet (see GetGroupMetaDataValue).
            Dim ribbonTabCaption = group.GetGroupMetaDataValue(GroupMetaDataKey.Ribbon_Tab)
            ' Both a missing key and a value that is only whitespace end up here, because
            ' GetGroupMetaDataValue returns trimmed text or String.Empty.
            If ribbonTabCaption.IsNullOrEmpty Then
                ribbonTabCaption = "Fachmodule"
            End If

            Return ribbonTabCaption
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetRibbonGroupName(group As Group) As String
            ' Tab name plus the configuration file name without folder and extension, with every
            ' hyphen removed from the whole result. Example: no Ribbon_Tab and ConfigFileName
            ' "C:\gcf\Bau-Akte.gcf" give "TabDeveloperFachmoduleBauAkte".
            Return $"{group.GetRibbonTabName}{Path.GetFileNameWithoutExtension(group.ConfigFileName)}".Replace("-", "")
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetMacroContainerName(group As Group, macroType As MacroTypeEnum) As String
            Dim typeName As String = macroType.ToString()

            ' MultiEditor macros are placed in the same drop-down as SearchData macros, so both
            ' types produce the same container name, e.g.
            ' "TabDeveloperFachmoduleBauAkteSearchDataDropDown"; all other types use their own
            ' enum name.
            Select Case macroType
                Case MacroTypeEnum.MultiEditor
                    typeName = MacroTypeEnum.SearchData.ToString()
            End Select

            Return $"{group.GetRibbonTabName}{Path.GetFileNameWithoutExtension(group.ConfigFileName)}{typeName}DropDown".Replace("-", "")
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGcf(group As Group) As Gcf
            Dim configFile = group.ConfigFileName

            ' The stored name is tried as given first, which covers absolute paths and paths
            ' relative to the current directory; only when that file is missing are candidates
            ' under the application path tried.
            If Not File.Exists(configFile) Then
                configFile = Path.Combine(Globals.AppInfo.AppPath, configFile)
            End If
            If Not File.Exists(configFile) Then
                configFile = Path.Combine(Path.Combine(Globals.AppInfo.AppPath, "gcf"), configFile)
            End If

            ' When no candidate exists on disk the result is Nothing, so callers must check for it
            ' before using the Gcf.
            If File.Exists(configFile) Then
                Return New Gcf(configFile)
            End If

            Return Nothing
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGroupFolders(groups As IEnumerable(Of Group)) As List(Of GroupFolder)
            Dim groupFolders As List(Of GroupFolder) = New List(Of GroupFolder)()

            For Each group As Group In groups
                group.GroupFolderReference.LazyLoad()
                If group.GroupFolder.IsNotNull Then

                    ' A folder that is already in the list is skipped together with its parent,
                    ' since the parent was added when that folder was first seen.
                    If Not groupFolders.Contains(group.GroupFolder) Then

                        ' This call binds to the private overload that takes a single GroupFolder
                        ' and yields only its direct parent.
                        For Each additionalFolder In GetGroupFolders(group.GroupFolder)
                            If Not groupFolders.Contains(additionalFolder) Then
                                groupFolders.Add(additionalFolder)
                            End If
                        Next

                        groupFolders.Add(group.GroupFolder)
                    End If
                End If

            Next

            Return groupFolders
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetTables(groups As IEnumerable(Of Group)) As List(Of Table)
            Dim tables As List(Of Table) = New List(Of Table)()

            For Each group As Group In groups
                group.Table.LazyLoad()
                tables.AddRange(group.Table.ToList())
            Next

            Return tables
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGroupUserState(group As Group, user As User) As GroupUserState
            ' Delegates to the shared store method by group ID; no store instance is opened here.
            Return ProjektManagementDataStoreBL.GetGroupUserState(group.GroupID, user)
        End Function

        ''' <summary>
        ''' Reads one attribute of the user's override settings for a group. userExists is set by
        ''' the store and tells whether an override entry for the user exists, which lets callers
        ''' tell "no override" apart from "override with an empty value".
        ''' </summary>
        Private Function OverridesGroupSetting(groupId As Guid, userId As Guid, attribute As String, ByRef userExists As Boolean) As String
            Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Return mgmtStore.GroupOverridesSettingsUserValue(groupId, userId, attribute, userExists)
            End Using
        End Function

        ''' <summary>
        ''' Fetches the user's whole override element once, so several attributes can be read from
        ''' it without further store round trips.
        ''' </summary>
        Private Function GroupOverridesSettingsUserElement(groupId As Guid, userId As Guid) As XElement
            Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Return mgmtStore.GroupOverridesSettingsUser(groupId, userId)
            End Using
        End Function

        ''' <summary>
        ''' Reads an attribute from an already fetched override element through the shared store
        ''' method; userExists has the same meaning as in the store-based overload.
        ''' </summary>
        Private Function OverridesGroupSetting(overrideSetting As XElement, attribute As String, ByRef userExists As Boolean) As String
            Dim value As String = ProjektManagementDataStoreBL.GroupOverridesSettingsUserValue(overrideSetting, attribute, userExists)
            Return value
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetApplicationName(group As Group, user As User) As String
            ' The configuration name already includes any per-user override, so ALKIS detection
            ' follows what the user actually runs.
            Dim configFileName As String = GetConfigFileName(group, user)

            If configFileName.IsNotEmpty Then
                ' Both checks are case-insensitive and are made before the application file is
                ' consulted, so an ALKIS or ALK_ALB configuration always reports "ALKIS" whatever
                ' application file is set.
                If configFileName.ContainsIC("ALKIS") Then Return "ALKIS"

                If configFileName.ContainsIC("ALK_ALB") Then Return "ALKIS"

                Dim applicationName = GetApplicationFileName(group, user)

                If applicationName.IsNotEmpty Then
                    ' Only the bare file name is returned, e.g. "D:\apps\Kataster.mbx" gives
                    ' "Kataster". An empty configuration name or application file name leads to
                    ' "".
                    Return Path.GetFileNameWithoutExtension(applicationName)
                End If
            End If

            Return ""
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetApplicationFileName(group As Group, user As User) As String
            ' Without a user the group's own application file is used. With a user, an existing
            ' override wins even when its value is empty.
            If user.IsNotNull Then
                Dim userExists As Boolean
                Dim value As String = OverridesGroupSetting(group.GroupID, user.UserID, "Application", userExists)

                If userExists Then Return value
            End If

            Return group.ApplicationFileName
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetConfigFileName(group As Group, user As User) As String
            ' With a user, the override element is fetched once and then evaluated; without a user
            ' the group's stored configuration name is returned unchanged.
            If user.IsNotNull Then
                Dim groupOverrides As XElement = GroupOverridesSettingsUserElement(group.GroupID, user.UserID)
                Return GetConfigFileNameWithOverride(group, groupOverrides)
            End If

            Return group.ConfigFileName
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetConfigFile(group As Group, user As User) As Gcf
            ' Unlike GetGcf, the resolved name is not probed against the application path; it is
            ' handed to Gcf exactly as stored or overridden.
            Dim configFile = GetConfigFileName(group, user)
            If configFile.IsEmpty Then Return Nothing
            Return New Gcf(configFile)
        End Function
        Private Function GetConfigFileNameWithOverride(group As Group, overrideSetting As XElement) As String
            Dim userExists As Boolean
            Dim value As String = OverridesGroupSetting(overrideSetting, "Configuration", userExists)
            ' An existing override entry for the user replaces the group value, even when its
            ' Configuration value is empty.
            If userExists Then Return value

            Return group.ConfigFileName
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGroupMacroList(group As Group, userId As Guid) As IEnumerable(Of Macro)
            Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                ' The macro list comes from the store by group ID and user ID, inside the Using
                ' block that disposes the store on return.
                Return mgmtStore.GetGroupMacro(group.GroupID, userId)
            End Using
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GroupFolderName(group As Group) As String
            ' The folder reference is loaded before reading it; a group without a folder yields
            ' "".
            group.GroupFolderReference.LazyLoad()
            If group.GroupFolder.IsNotNull Then
                Return group.GroupFolder.Name
            Else
                Return ""
            End If
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetLibPath(group As Group, user As User) As String
            ' The library path is the global LibPath combined with the application name from
            ' GetApplicationName.
            Dim appName = group.GetApplicationName(user)
            If appName.IsNotNull Then
                Return Path.Combine(ApplicationInfo.GetInfo.LibPath, appName)
            End If
            Return ApplicationInfo.GetInfo.LibPath
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGroupMetaDataValue(group As Group, key As GroupMetaDataKey) As String
            ' When the metadata collection is not loaded, the group is fetched again by ID and its
            ' metadata is loaded on that copy. Only the local parameter is replaced, so the
            ' caller's instance stays as it was.
            If Not group.GroupMetaData.IsLoaded Then
                Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    group = mgmtStore.GetGroup(group.GroupID)
                    group.GroupMetaData.Load()
                End Using
            End If

            ' The key is turned into a plain string before the query; matching on it is exact and
            ' case-sensitive, unlike the user and table variants, which lower-case both sides.
            Dim kString = key.ToString()
            Dim result = group.GroupMetaData.Where(Function(m) m.Key = kString).Select(Function(m) m.Value)

            ' Only the first matching entry is used and it is trimmed; a missing key gives
            ' String.Empty.
            If result.Count > 0 Then
                Return result.First.Trim()
            End If

            Return String.Empty
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetGroupMetaDataValue(group As Group, key As GroupMetaDataKey, value As Object, Optional category As String = Nothing)
            ' The write goes through the store by group ID and is saved at once, so the change
            ' does not wait for any other save. value must not be Nothing, because ToString is
            ' called on it.
            Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                store.SetGroupMetaData(key.ToString, value.ToString, group.GroupID)
                store.SaveChanges()
            End Using
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsDatabase(group As Group) As Boolean
            ' Nothing is reported as not a database group. Otherwise the store is asked whether
            ' this group has at least one table with a DatabasePath set, and that test runs in the
            ' query rather than on loaded entities.
            If group.IsNull Then Return False

            Using mgmtStore As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                Return mgmtStore.Group.Any(Function(g) g.GroupID = group.GroupID AndAlso g.Table.Any(Function(t) t.DatabasePath IsNot Nothing))
            End Using
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsAlkis(group As Group, user As User) As Boolean
            If group.IsNull Then Return False
            ' Only the substring "ALKIS" counts here, while GetApplicationName also maps "ALK_ALB"
            ' to ALKIS.
            Return group.GetConfigFileName(user).ContainsIC("ALKIS")
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function AutoCommit(group As Group) As String
            ' "Table" is both the answer for a missing group and the fallback handed to ConvertTo
            ' when the Autocommit metadata is empty.
            If group.IsNull Then Return "Table"

            Dim savingPoint = group.GetGroupMetaDataValue(GroupMetaDataKey.Autocommit)

            Return savingPoint.ConvertTo(Of String)("Table")
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetGroups(groupCollection As GroupCollection) As List(Of Group)
            ' Returns only those members of the collection that the collection's user is entitled
            ' to, sorted by name. A member is kept only when the store's group list for that user
            ' contains its ID exactly once.
            groupCollection.GroupCollectionGroup.LazyLoad()

            Dim groups As List(Of Group) = New List(Of Group)()
            If groupCollection.GroupCollectionGroup.Count > 0 Then

                For Each groupCollectionGroup As GroupCollectionGroup In groupCollection.GroupCollectionGroup
                    groupCollectionGroup.GroupReference.LazyLoad()
                    Dim group = groupCollectionGroup.Group
                    ' A new store is opened for every member, and the user reference is loaded in
                    ' each pass, so the cost grows with the number of groups in the collection.
                    Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                        groupCollection.UserReference.LazyLoad()
                        Dim count = store.GetGroups(groupCollection.User).Where(Function(g) g.GroupID = group.GroupID).Count

                        If count = 1 Then
                            groups.Add(group)
                        End If
                    End Using
                Next
            End If

            Return groups.OrderBy(Function(gl) gl.Name).ToList()
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetAllGroups(groupCollection As GroupCollection) As IEnumerable(Of Group)
            groupCollection.GroupCollectionGroup.LazyLoad()

            Dim groups As List(Of Group) = New List(Of Group)()
            If groupCollection.GroupCollectionGroup.Count > 0 Then
                For Each groupCollectionGroup As GroupCollectionGroup In groupCollection.GroupCollectionGroup
                    groupCollectionGroup.GroupReference.LazyLoad()
                    groups.Add(groupCollectionGroup.Group)
                Next
            End If

            Return groups.OrderBy(Function(gl) gl.Order).ToList()
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetallDeletedGroups(groupCollection As GroupCollection) As IEnumerable(Of String)
            ' Reads GroupID attributes from the collection's MetaData XML. Every Group element at
            ' any depth counts, and elements without the attribute are skipped because the
            ' attribute axis yields Nothing for them. Example: <M><Group GroupID="a"/><Group/></M>
            ' gives ["a"]. Empty MetaData gives an empty list, while malformed XML makes
            ' XElement.Parse throw.
            Dim metaXml = groupCollection.MetaData
            Dim groups As List(Of String) = New List(Of String)()

            If Not String.IsNullOrEmpty(metaXml) Then
                Dim xmlElem = XElement.Parse(metaXml)
                Dim groupList = xmlElem.Descendants(XName.[Get]("Group")).Select(Function(t) t).ToList()

                groups.AddRange(groupList.Select(Function(meta) meta.@GroupID).Where(Function(id) id.IsNotNull))
            End If

            Return groups.Select(Function(gl) gl).ToList()
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetUserState(user As User) As UserState
            ' Uses the application type of the running application.
            Return GetUserState(user, ApplicationInfo.GetInfo.ApplicationType)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetUserState(usr As User, applicationType As ApplicationTypeEnum) As UserState
            Dim appInfo = ApplicationInfo.GetInfo

            ' Management settings and transfer applications always work as Admin, whatever is
            ' stored for the user.
            Select Case applicationType
                Case ApplicationTypeEnum.ManagementSetting, ApplicationTypeEnum.Transfer
                    Return UserState.Admin
            End Select

            ' For the logged-in user, matched by Name, a cached Admin or Developer state is reused
            ' without reading the stored setting.
            If appInfo.User.IsNotNull AndAlso usr.Name = appInfo.User.Name AndAlso appInfo.UserState.IsNotEmpty Then
                If appInfo.UserState = UserState.Admin OrElse appInfo.UserState = UserState.Developer Then
                    Return appInfo.UserState
                End If
            End If

            Try
                ' The stored application type is used only when exactly one entry exists and it
                ' parses as an integer: "1" gives Developer and "0" gives Admin. Other values,
                ' several entries or any exception while reading all fall through to Admin.
                Dim propertyList As List(Of String) = UserAppDataBL.GetUserAppDataProject(usr, UserAppDataKey.User_ApplicationType)

                If propertyList.Count = 1 Then
                    Dim appType As Integer = 0
                    If Integer.TryParse(propertyList.First(), appType) Then
                        If (appType = 1) Then
                            Return UserState.Developer
                        ElseIf (appType = 0) Then
                            Return UserState.Admin
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try

            Return UserState.Admin
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetStartGroupCollection(user As User, Optional reload As Boolean = False) As String
            ' With reload the value is looked up by the user's name, otherwise through the User
            ' instance; both read the standard start collection under the Standard application
            ' key.
            If reload Then
                Return UserAppDataBL.GetUserAppDataValue(user.Name, UserAppDataKey.User_Standard_GroupCollection, ApplicationNameKey.Standard)
            End If
            Return UserAppDataBL.GetUserAppDataValue(user, UserAppDataKey.User_Standard_GroupCollection, ApplicationNameKey.Standard)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetStartGroupCollection(user As User, collectionName As String)
            ' The start collection is stored by name under the Standard application key, the same
            ' place GetStartGroupCollection reads from.
            UserAppDataBL.AddUpdateUserAppData(user, ApplicationNameKey.Standard, UserAppDataKey.User_Standard_GroupCollection, collectionName)
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetSaveOnClose(user As User) As Boolean
            ' The setting is kept under the MultiSQLEditor application key; ConvertTo receives
            ' True as the fallback for a missing value.
            Dim saveOnClose = UserAppDataBL.GetUserAppDataValue(user, UserAppDataKey.User_SaveOnClose, ApplicationNameKey.MultiSQLEditor)
            Return ConvertTo(Of Boolean)(saveOnClose, True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Sub ValidateName(user As User, value As String, checkAlias As Boolean)
            If value.IsEmpty Then Throw New KeyException("Der Benutzername darf nicht leer sein!", ExceptionKeyEnums.UserName, ExceptionTypeEnums.[Error])
            If value.Trim.IsEmpty Then Throw New KeyException("Der Benutzername darf nicht leer sein!", ExceptionKeyEnums.UserName, ExceptionTypeEnums.[Error])
            If value.Length > 50 Then Throw New KeyException("Der Benutzername darf aus maximal 50 Zeichen bestehen.", ExceptionKeyEnums.UserName, ExceptionTypeEnums.[Error])

            Using mgmtStore As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                ' Compares the trimmed name case-insensitively against all other users; the user's
                ' own ID is excluded, so keeping one's current name passes.
                Dim usrCount = (From u In mgmtStore.User Where u.Name.ToLower = value.Trim.ToLower AndAlso u.UserID <> user.UserID).Count

                If usrCount > 0 Then Throw New KeyException("Dieser Benutzername existiert schon!", ExceptionKeyEnums.UserName, ExceptionTypeEnums.[Error])

                Dim aliasKey = UserAppDataKey.UserAliasName.ToString()
                ' The alias lookup only runs when checkAlias is set; otherwise AndAlso
                ' short-circuits and aliasCount stays False.
                Dim aliasCount = checkAlias AndAlso (From u In mgmtStore.UserAppData Where u.Value.Trim.ToLower = value.ToLower AndAlso u.Key.ToLower = aliasKey.ToLower).Any

                If aliasCount Then Throw New KeyException("Dieser Benutzername wird bereits als Alias verwendet!", ExceptionKeyEnums.UserNameAlias, ExceptionTypeEnums.[Error])

                ' The negated character class matches any character outside ASCII letters, digits,
                ' the German umlauts with ß and the listed punctuation. A space is not in the set,
                ' so "Max Muster" fails here, and so does " bob", whose leading space passed the
                ' earlier trimmed checks.
                Dim r As Regex = New Regex("[^a-zA-Z0-9äöüÄÖÜß`~!@#\$%\^&\*\(\)_\-\+=\{\}\[\]\\\|:;""'<>,\.\?/]")
                Dim m As Match = r.Match(value)

                If m.Success Then Throw New KeyException("Der Benutzername enthält ungültige Zeichen.", ExceptionKeyEnums.UserName, ExceptionTypeEnums.[Error])
            End Using
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Sub ValidatePassword(user As User, value As String)
            If value.IsEmpty OrElse value.Trim.IsEmpty OrElse value.Length < 4 Then
                Throw New ArgumentException("Das Passwort muss aus mindestens 4 Zeichen bestehen!")
            End If

            If value.Length > 50 Then Throw New ArgumentException("Das Passwort darf aus maximal 50 Zeichen bestehen.")

            Dim r As Regex = New Regex("[^a-zA-Z0-9äöüÄÖÜß`~!@#\$%\^&\*\(\)_\-\+=\{\}\[\]\\\|:;""'<>,\.\?/]")
            Dim m As Match = r.Match(value)

            If m.Success Then Throw New ArgumentException("Das Passwort enthält ungültige Zeichen.")
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Sub ValidateAliasName(user As User, value As String, checkName As Boolean)
            Using mgmtStore As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                Dim aliasCount = (From u In mgmtStore.UserAppData Where u.Value = value AndAlso u.Key.ToLower = "useraliasname" AndAlso u.User.UserID <> user.UserID).Count

                If aliasCount > 0 Then Throw New KeyException("Dieser Aliasname existiert schon!", ExceptionKeyEnums.UserAlias, ExceptionTypeEnums.[Error])

                ' Only with checkName is the alias also compared case-insensitively with existing
                ' user names; otherwise the count is 0.
                Dim nameCount As Integer = If(checkName, (From u In mgmtStore.User Where u.Name.ToLower = value.ToLower).Count, 0)

                If nameCount > 0 Then Throw New KeyException("Dieser Aliasname existiert bereits als CynoDor-Benutzer!", ExceptionKeyEnums.UserNameAlias, ExceptionTypeEnums.[Error])
            End Using
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetUserMetaDataValue(user As User, key As UserMetaDataKey) As String
            ' Same reload pattern as for group metadata: a fresh copy of the user is fetched and
            ' its metadata loaded, leaving the caller's instance unchanged.
            If Not user.UserMetaData.IsLoaded Then
                Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    user = mgmtStore.GetUser(user.UserID)
                    user.UserMetaData.Load()
                End Using
            End If

            ' Unlike the group variant, the key is matched case-insensitively; the first match is
            ' returned trimmed, and a missing key gives String.Empty.
            Dim result = user.UserMetaData.FirstOrDefault(Function(m) m.Key.ToLower = key.ToString.ToLower)

            If result.IsNotNull Then
                Return result.Value.Trim
            End If

            Return String.Empty
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetTableMetaDataValue(table As Table, key As TableMetaDataKey, Optional doReload As Boolean = False) As String
            ' doReload forces a fresh copy from the store even when the metadata is already
            ' loaded, so values changed elsewhere become visible. The reloaded copy is only used
            ' locally.
            If Not table.TableMetaData.IsLoaded Or doReload Then
                Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    table = mgmtStore.GetTable(table.TableID)
                    table.TableMetaData.Load()
                End Using
            End If

            Dim metaData = table.TableMetaData.FirstOrDefault(Function(m) m.Key.ToLower = key.ToString.ToLower)

            If metaData.IsNotNull Then
                Return metaData.Value.Trim
            End If

            Return String.Empty
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function SetTableMetaDataValue(table As Table, key As TableMetaDataKey, value As Object, Optional category As String = Nothing) As Boolean
            ' Entities in the Added state are not in the store yet, so they are not re-fetched;
            ' their in-memory metadata collection is used as it is.
            If Not table.TableMetaData.IsLoaded AndAlso Not table.EntityState = EntityState.Added Then
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    table = store.GetTable(table.TableID)
                    table.TableMetaData.Load()
                End Using
            End If

            Dim metaData As TableMetaData
            ' The key is compared through IsEqual with True passed, and an existing entry is
            ' updated in place, so a key is never added twice by this method.
            metaData = table.TableMetaData.FirstOrDefault(Function(m) m.Key.IsEqual(key.ToString, True))

            If metaData.IsNotNull Then
                metaData.Value = value.ToString
                metaData.Category.SetIfNotEqualAndNotNull(category)
            Else
                ' A new entry gets a fresh GUID and the enum name as its key. Nothing is saved
                ' here, and the method returns True on every path that completes.
                metaData = TableMetaData.CreateTableMetaData(
                                  Guid.NewGuid(),
                                  key.ToString(),
                                  value.ToString())
                metaData.Category.SetIfNotEqualAndNotNull(category)
                table.TableMetaData.Add(metaData)
            End If

            Return True

        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetFileName(table As Table) As String

            ' The file path reference is loaded only when it is not populated yet.
            If table.FilePath.IsNull Then
                table.FilePathReference.LazyLoad()
            End If

            If table.FilePath.IsNotNull Then
                ' The network location is tried first and the local path second; the first
                ' candidate that exists on disk is returned, e.g. NetworkPath "\\srv\data" with
                ' FileName "a.tab" gives "\\srv\data\a.tab". When neither exists the result is
                ' String.Empty.
                Dim filename = Path.Combine(table.FilePath.NetworkPath, table.FileName)
                If File.Exists(filename) Then Return filename

                If table.FilePath.LocalPath.IsNotNull Then
                    filename = Path.Combine(table.FilePath.LocalPath, table.FileName)
                    If File.Exists(filename) Then Return filename
                End If
            End If

            Return String.Empty
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function TableExists(table As Table) As Boolean
            If table.IsNull Then Return False

            If table.FilePath.IsNull Then
                table.FilePathReference.LazyLoad()
            End If

            ' A file table counts as existing only when GetFileName finds the file on disk;
            ' otherwise the database path is tried next.
            If table.FilePath.IsNotNull AndAlso table.GetFileName.IsNotEmpty Then Return True

            If table.DatabasePath.IsNull Then
                table.DatabasePathReference.LazyLoad()
            End If

            If table.DatabasePath.IsNotNull Then
                Try
                    ' Any exception from the database check is reported as "does not exist" rather
                    ' than passed on.
                    If DatabaseInfo.TableExists(table) Then Return True
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return False
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetDefaultOrder(table As Table, user As User, useUserDefinedOrder As Boolean) As Integer
            ' The user's TableStyle order replaces the table's own order only when requested and
            ' when such a style exists.
            If useUserDefinedOrder Then
                Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    Dim tableStyle As TableStyle = mgmtStore.GetTableStyle(table, user)

                    If tableStyle.IsNotNull Then Return tableStyle.Order
                End Using
            End If

            Return table.Order
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetDefaultStyle(table As Table, user As User) As String
            Using mgmtStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Dim tableStyle = mgmtStore.GetTableStyle(table, user)

                ' A user-specific style wins over the table style, and either one gets the prefix
                ' "Alpha 255 ", e.g. style S gives "Alpha 255 S". Nothing is returned when neither
                ' is set.
                If tableStyle IsNot Nothing Then Return "Alpha 255 " & tableStyle.Style
                If (Not String.IsNullOrEmpty(table.Style)) Then Return "Alpha 255 " & table.Style
            End Using

            Return Nothing
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function Columns(table As Table) As IEnumerable(Of ColumnInfo)
            ' A missing table yields an empty list rather than Nothing; the columns are returned
            ' in SequenceNumber order.
            If table.IsNull Then Return New List(Of ColumnInfo)()

            table.ColumnInfo.LazyLoad()
            Return table.ColumnInfo.OrderBy(Function(c) c.SequenceNumber).Select(Function(c) c)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function PrimaryKey(table As Table) As String
            ' Both a missing table and a table without a flagged key column give an empty string.
            If table.IsNull Then Return ""
            Dim primKeyCol = table.PrimaryKeyColumnInfo()
            If primKeyCol.IsNotNull Then Return primKeyCol.Name
            Return String.Empty
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function PrimaryKeyColumnInfo(table As Table) As ColumnInfo
            If table.IsNull Then Return Nothing
            table.ColumnInfo.LazyLoad()
            ' Only columns whose IsPrimaryKey is explicitly True qualify. With several flagged
            ' columns the first one in collection order wins, not the lowest SequenceNumber.
            Dim primaryKeyColumn = table.ColumnInfo.FirstOrDefault(Function(c) c.IsPrimaryKey.HasValue AndAlso c.IsPrimaryKey.Value)
            Return primaryKeyColumn
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetSchemaFromDbPath(table As Table) As String
            ' File tables and missing tables yield "". The Table overload of IsDatabase treats
            ' every non-file type as a database, so Undefined tables also reach the Select.
            If table.IsNull OrElse Not table.IsDatabase Then Return ""

            Select Case table.Type
                Case IGis.TableType.Oracle
                    Dim username = table.DatabasePath.Schema
                    ' Oracle uses the configured schema, or else the connection user name, and
                    ' upper-cases the result.
                    Return If(username.IsNotEmpty, username, table.DatabasePath.UserName).ToUpper
                Case IGis.TableType.Postgres
                    Dim schema = table.DatabasePath.Schema
                    ' PostgreSQL falls back to the library's default schema name when no schema is
                    ' configured; all other types ask DatabaseInfo.
                    Return If(schema.IsNotEmpty, schema, PgDatabase.DefaultSchemaName)
                Case Else
                    Return CynoDor.Project.ManagementData.DatabaseInfo.GetSchemaName(table)
            End Select
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetNameAndQueryFromView(table As Table) As Tuple(Of String, String, Boolean)
            ' Line breaks are removed first so that the keyword-based slicing works on a single
            ' line of SQL.
            Dim viewDefinition As String = DatabaseInfo.GetViewDefinition(table).Replace(vbLf, "").Replace(vbCr, "")

            ' The pattern \"+ removes runs of double quotes, then semicolons, quotes and spaces
            ' are trimmed and the "schema." prefix is dropped.
            Dim statmTableName As String = viewDefinition.GetBetween("From", "Where", True).ReplaceWith("\""+", "").Trim(";"c, """"c, " "c).Replace($"{table.Schema}.", "")

            Dim isColumnDefinedByCalculation As Boolean = False
            Dim statmFields = viewDefinition.GetBetween("Select", "From", True).Trim(";"c, """"c, " "c).Split(","c)
            For Each item In statmFields
                item = item.ToLower.Trim
                ' A field counts as computed when, after lower-casing, it contains " as ", a
                ' parenthesis or one of + - * /; e.g. "a * 2 as c" sets the flag, and the loop
                ' stops at the first such field.
                If item.ContainsIC(" as ") Or item.Contains("(") Or item.Contains("+") Or item.Contains("-") Or item.Contains("*") Or item.Contains("/") Then
                    isColumnDefinedByCalculation = True
                    Exit For
                End If
            Next

            Dim statmWhere As String = viewDefinition.GetAfter("Where", True).ReplaceWith("\""+", "").Trim(";"c, """"c, " "c)

            ' Without a WHERE clause the slice between From and Where is empty, so the table name
            ' is taken from everything after From.
            If statmTableName.IsEmpty Then
                statmTableName = viewDefinition.GetAfter("From", True).ReplaceWith("\""+", "").Trim(";"c, """"c, " "c).Replace($"{table.Schema}.", "")
            End If

            Return New Tuple(Of String, String, Boolean)(statmTableName, statmWhere, isColumnDefinedByCalculation)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ColumnsForQuery(table As Table) As IEnumerable(Of ColumnInfo)
            If table.IsNull Then Return New List(Of ColumnInfo)()

            table.ColumnInfo.LazyLoad()
            ' Only columns with IsIncludedInQuery set to True are kept (Nothing counts as False),
            ' sorted by SequenceNumber.
            Dim queryColumns = table.ColumnInfo.Where(Function(c) c.IsIncludedInQuery.GetValueOrDefault).OrderBy(Function(c) c.SequenceNumber).OrderBy(Function(c) c.SequenceNumber).Select(Function(c) c)
            Return queryColumns
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ColumnsForSearchDialog(table As Table) As IEnumerable(Of ColumnInfo)
            If table.IsNull Then Return New List(Of ColumnInfo)()

            table.ColumnInfo.LazyLoad()
            ' Same pattern for the search dialog: columns with IsForSearchDialog set, in
            ' SequenceNumber order.
            Dim searchColumns = table.ColumnInfo.Where(Function(c) c.IsForSearchDialog.GetValueOrDefault).OrderBy(Function(c) c.SequenceNumber).Select(Function(c) c)
            Return searchColumns
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function ColumnsForFileCardDialog(table As Table) As IEnumerable(Of ColumnInfo)
            If table.IsNull Then Return New List(Of ColumnInfo)()

            table.ColumnInfo.LazyLoad()
            ' The primary key column is always included on the file card, even when it is not
            ' flagged for it.
            Dim fileCardColumns = table.ColumnInfo.Where(Function(c) (c.IsForFileCard.GetValueOrDefault OrElse c.IsPrimaryKey.GetValueOrDefault)).OrderBy(Function(c) c.SequenceNumber).Select(Function(c) c)
            Return fileCardColumns
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function TableTypeOld(ByVal tbl As Table) As TableTypeEnum
            If tbl Is Nothing Then Return TableTypeEnum.Undefined
            If tbl.FilePath Is Nothing Then tbl.FilePathReference.LazyLoad()
            If tbl.FilePath IsNot Nothing Then Return TableTypeEnum.File
            If tbl.DatabasePath Is Nothing Then tbl.DatabasePathReference.LazyLoad()
            If tbl.DatabasePath IsNot Nothing Then Return TableTypeEnum.DB
            Return TableTypeEnum.Undefined
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function [Type](ByVal tbl As Table) As IGis.TableType
            ' Maps DatabasePath.Type to the GIS table type. The textual and numeric forms are both
            ' accepted, e.g. "Oracle" or "2". An empty or missing type means SQL Server, and an
            ' unknown value gives Undefined.
            If tbl Is Nothing Then Return IGis.TableType.Undefined
            If tbl.FilePath Is Nothing Then tbl.FilePathReference.LazyLoad()

            If tbl.FilePath IsNot Nothing Then
                Return IGis.TableType.File
            Else
                If tbl.DatabasePath Is Nothing Then tbl.DatabasePathReference.LazyLoad()
                If tbl.DatabasePath IsNot Nothing Then
                    Select Case tbl.DatabasePath.Type
                        ' In VB string comparison Nothing equals "", so both land in this branch
                        ' together with "SQLServer" and "1".
                        Case "SQLServer", "1", "", Nothing
                            Return IGis.TableType.MsSQL
                        Case "Oracle", "2"
                            Return IGis.TableType.Oracle
                        Case "Postgres", "3"
                            Return IGis.TableType.Postgres
                    End Select
                End If
            End If
            Return IGis.TableType.Undefined
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsTab(ByVal tbl As Table) As Boolean
            ' IsTab and IsDatabase are exact complements, so a table with no path at all
            ' (Undefined) counts as a database, not as a file table.
            Return (tbl.Type = IGis.TableType.File)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsDatabase(ByVal tbl As Table) As Boolean
            Return (tbl.Type <> IGis.TableType.File)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function OpenInMi(ByVal tbl As Table) As Boolean
            ' Metadata flags are read without forcing a reload; a missing DisplayInMapInfo value
            ' is treated as True.
            Return GetTableMetaDataValue(tbl, TableMetaDataKey.DisplayInMapInfo, False).ConvertTo(Of Boolean)(True)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function AutoKey(ByVal tbl As Table) As Boolean
            Return GetTableMetaDataValue(tbl, TableMetaDataKey.AutoKey, False).ConvertTo(Of Boolean)(True)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function UserEditOff(ByVal tbl As Table) As Boolean
            ' The "Off" helpers invert settings whose fallback is True. Example: no AllowEdit
            ' entry gives True, so UserEditOff returns False, and only an explicit false value
            ' switches editing off.
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.AllowEdit, False).ConvertTo(Of Boolean)(True)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function FastEditOn(ByVal tbl As Table) As Boolean
            ' FastEdit is the reverse case: without metadata it stays off.
            Return GetTableMetaDataValue(tbl, TableMetaDataKey.FastEdit, False).ConvertTo(Of Boolean)(False)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function UndoOff(ByVal tbl As Table) As Boolean
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.Undo, False).ConvertTo(Of Boolean)(True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function UserMapOff(ByVal tbl As Table) As Boolean
            ' Same inversion for UserMap, and likewise for UserBrowse, UserClose, UserRemoveWindow
            ' and UserDisplayWindow below.
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.UserMap, False).ConvertTo(Of Boolean)(True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function UserBrowseOff(ByVal tbl As Table) As Boolean
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.UserBrowse, False).ConvertTo(Of Boolean)(True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function UserCloseOff(ByVal tbl As Table) As Boolean
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.UserClose, False).ConvertTo(Of Boolean)(True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function UserRemoveMapOff(ByVal tbl As Table) As Boolean
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.UserRemoveWindow, False).ConvertTo(Of Boolean)(True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function UserDisplayMapOff(ByVal tbl As Table) As Boolean
            Return Not GetTableMetaDataValue(tbl, TableMetaDataKey.UserDisplayWindow, False).ConvertTo(Of Boolean)(True)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsControlTable(ByVal tbl As Table, doReload As Boolean) As Boolean
            ' With doReload the metadata is fetched fresh before reading; without a stored value
            ' the table is not a control table.
            Return GetTableMetaDataValue(tbl, TableMetaDataKey.IsControlTable, doReload).ConvertTo(Of Boolean)(False)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsControlTable(ByVal tbl As Table) As Boolean
            Return GetTableMetaDataValue(tbl, TableMetaDataKey.IsControlTable, False).ConvertTo(Of Boolean)(False)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function RefreshOnSave(ByVal tbl As Table) As Boolean
            ' Without metadata, tables are not refreshed on save.
            Return GetTableMetaDataValue(tbl, TableMetaDataKey.RefreshOnSave, False).ConvertTo(Of Boolean)(False)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function AddMap(ByVal tbl As Table) As Boolean
            ' A table is added to the map only when it is mappable, not hidden (Nothing counts as
            ' not hidden), marked for display and not a control table.
            Return tbl.IsMappable AndAlso tbl.Hide.GetValueOrDefault = False AndAlso OpenInMi(tbl) AndAlso Not IsControlTable(tbl)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetColumnInfo(ByVal tbl As Table, ByVal colName As String) As ColumnInfo
            tbl.ColumnInfo.LazyLoad()

            ' Column names are matched case-insensitively through ToUpper; Nothing is returned
            ' when no column matches.
            Return (From colInfo_ In tbl.ColumnInfo Where colInfo_.Name.ToUpper = colName.ToUpper).FirstOrDefault
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Iterator Function GetColumnsFromTabOrDb(table As Table) As IEnumerable(Of Column)
            If table.IsNull Then Exit Function

            ' FilePath is loaded only while neither path reference is populated, so a table whose
            ' DatabasePath is already loaded takes the database branch.
            If table.DatabasePath.IsNull AndAlso table.FilePath.IsNull Then table.FilePathReference.LazyLoad()
            If table.FilePath.IsNull Then
                If table.DatabasePath.IsNull Then table.DatabasePathReference.LazyLoad()
                If table.DatabasePath.IsNotNull Then
                    For Each column As IColumn In DatabaseInfo.GetColumns(table)
                        Yield New Column(column)
                    Next
                End If
            Else
                ' File tables read their columns from the file at the full name built from
                ' FilePath and FileName.
                Dim filename As String = table.FilePath.GetFullName(table.FileName)
                For Each column As IColumn In MITabFileInfo.GetColumns(filename)
                    Yield New Column(column)
                Next
            End If
        End Function

        ''' <summary>
        ''' Combines the user's rights on the groups of both tables of a relation, and the weaker
        ''' right wins: NoRight before ReadOnly before Write. Example: Write on the source and
        ''' ReadOnly on the destination give ReadOnly. A missing relation gives NoRight.
        ''' </summary>
        Private Function GetGroupUserState(ByVal tableRelation As TableRelation, user As User) As GroupUserState
            If tableRelation.IsNull Then Return GroupUserState.NoRight

            ' Both tables and their groups must be loaded before their group IDs can be read.
            tableRelation.SourceTableReference.LazyLoad()
            tableRelation.SourceTable.GroupReference.LazyLoad()
            tableRelation.DestinationTableReference.LazyLoad()
            tableRelation.DestinationTable.GroupReference.LazyLoad()

            Dim sourceRight As GroupUserState = ProjektManagementDataStoreBL.GetGroupUserState(tableRelation.SourceTable.Group.GroupID, user)
            Dim targetRight As GroupUserState = ProjektManagementDataStoreBL.GetGroupUserState(tableRelation.DestinationTable.Group.GroupID, user)

            If sourceRight.Equals(GroupUserState.NoRight) OrElse targetRight.Equals(GroupUserState.NoRight) Then
                Return GroupUserState.NoRight
            ElseIf sourceRight.Equals(GroupUserState.ReadOnly) OrElse targetRight.Equals(GroupUserState.ReadOnly) Then
                Return GroupUserState.ReadOnly
            Else
                Return GroupUserState.Write
            End If
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsReadOnly(ByVal tableRelation As TableRelation, trUser As User) As Boolean
            ' Everything other than Write, including NoRight, counts as read-only.
            Return Not GetGroupUserState(tableRelation, trUser).Equals(GroupUserState.Write)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsEqual(ByVal tableRelation As TableRelation, ByVal compareTableRelation As TableRelation) As Boolean
            ' Both relations must be non-null (two Nothing values compare unequal), have the same
            ' ID, the same source and destination table IDs and columns, and the same relation
            ' type. A missing table compares as Guid.Empty on either side.
            If tableRelation.IsNotNull AndAlso compareTableRelation.IsNotNull AndAlso
               tableRelation.TableRelationID = compareTableRelation.TableRelationID AndAlso
               (If(tableRelation.SourceTable.IsNotNull, tableRelation.SourceTable.TableID, Guid.Empty) = If(compareTableRelation.SourceTable.IsNotNull, compareTableRelation.SourceTable.TableID, Guid.Empty) AndAlso tableRelation.SourceColumn = compareTableRelation.SourceColumn) AndAlso
               (If(tableRelation.DestinationTable.IsNotNull, tableRelation.DestinationTable.TableID, Guid.Empty) = If(compareTableRelation.DestinationTable.IsNotNull, compareTableRelation.DestinationTable.TableID, Guid.Empty) AndAlso tableRelation.DestinationColumn = compareTableRelation.DestinationColumn) AndAlso
               tableRelation.RelationType = compareTableRelation.RelationType Then
                Return True
            End If
            Return False
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetTableRelationType(ByVal tr As TableRelation) As LinkType
            ' tmp only serves as the receiver of the GetEnum extension call, which turns the
            ' stored RelationType into a LinkType.
            Dim tmp As LinkType
            Return tmp.GetEnum(Of LinkType)(tr.RelationType)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsReadOnly(ByVal macro As Macro, ByVal user As User) As Boolean
            ' A missing macro or user is never treated as read-only; the explanation text is
            ' discarded.
            If macro Is Nothing OrElse user Is Nothing Then Return False

            Dim message = ""
            Return IsReadOnly(macro, user, message)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsReadOnly(ByVal macro As Macro, ByVal user As User, ByRef message As String) As Boolean
            If macro Is Nothing OrElse user Is Nothing Then Return False

            Dim macroDb As Macro
            Using bl = New MacroBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
                macroDb = bl.GetMacro(macro.MacroID)

                macroDb.MacroUser.LazyLoad()

                For Each item In macroDb.MacroUser
                    item.UserReference.LazyLoad()
                Next

                Dim isPrivate = macroDb.MacroUser.FirstOrDefault(Function(mu) mu.User.UserID = user.UserID).IsNotNull
                macroDb.MacroUserGroup.LazyLoad()

                For Each item In macroDb.MacroUserGroup
                    item.UserGroupReference.LazyLoad()
                Next

                ' A private macro assigned only to this user and to no user group may always be
                ' deleted.
                If isPrivate AndAlso macroDb.MacroUser.Count = 1 AndAlso macroDb.MacroUserGroup.Count = 0 Then
                    message = $"Wollen Sie {macro.Name.Highlight} wirklich löschen?"
                    Return False
                End If

                ' A macro counts as shared when one of its user groups is named "Jeder".
                Dim isShared = macroDb.MacroUserGroup.FirstOrDefault(Function(mug) mug.UserGroup.Name = "Jeder").IsNotNull

                ' For shared or unassigned macros, result starts at 1 and keeps the highest
                ' integer value of GetGroupUserState over the groups that use the macro. Only when
                ' it stays 1 is deletion allowed, so a macro attached to no group may be deleted.
                If isShared OrElse (macroDb.MacroUserGroup.Count = 0 AndAlso macroDb.MacroUser.Count = 0) Then
                    Dim result As Integer = 1
                    macroDb.GroupMacro.LazyLoad()
                    For Each item In macroDb.GroupMacro
                        item.GroupReference.LazyLoad()
                        Dim state As Integer = GetGroupUserState(item.Group, user)
                        If result < state Then
                            result = state
                        End If
                    Next

                    Select Case result
                        Case 1
                            message = $"Wollen Sie {macro.Name.Highlight} wirklich löschen?"
                            Return False
                        Case Else
                            message = $"Sie haben keine Berechtigung, {macro.Name.Highlight} zu löschen!"
                            Return True
                    End Select
                End If

                ' Macros assigned to specific users or groups may be deleted, but the message
                ' lists them so the user sees who else loses the macro.
                If Not isShared Then
                    Dim users As List(Of String) = New List(Of String)()

                    users.AddRange(macroDb.MacroUser.Select(Function(u) u.User.Name))
                    users.AddRange(macroDb.MacroUserGroup.Select(Function(g) g.UserGroup.Name))
                    message = $"Es sind folgende Benutzer/Gruppen zugeordnet:{Environment.NewLine}{users.Join(", ")}{Environment.NewLine}Wollen Sie {macro.Name.Highlight} wirklich löschen?"
                    Return False
                End If

                message = "Sonstiger Zustand"

                Return True
            End Using
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function MultiSQL(macro As Macro) As MultiSqlData
            ' Returns Nothing unless the macro is of type MultiSql, has a TableRelation and has
            ' non-empty Text; only then is the text deserialized. The two methods below follow the
            ' same rules for their types.
            If macro.IsNull OrElse macro.Type <> CInt(MacroTypeEnum.MultiSql) OrElse macro.TableRelation Is Nothing OrElse macro.Text.IsEmpty Then Return Nothing
            Return MultiSqlData.Deserialize(macro.Text)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function MultiEditor(macro As Macro) As MultiEditorData
            If macro.IsNull OrElse macro.Type <> CInt(MacroTypeEnum.MultiEditor) OrElse macro.TableRelation Is Nothing OrElse macro.Text.IsEmpty Then Return Nothing
            Return MultiEditorData.Deserialize(macro.Text)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function [Search](macro As Macro) As SearchData
            If macro.IsNull OrElse macro.Type <> CInt(MacroTypeEnum.SearchData) OrElse macro.TableRelation Is Nothing OrElse macro.Text.IsEmpty Then Return Nothing
            Return SearchData.Deserialize(macro.Text)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function MacroType(macro As Macro) As MacroTypeEnum
            ' A missing Type is parsed as 0. Enum.Parse also accepts a number that no enum member
            ' defines and returns it as an enum value.
            Return CType([Enum].Parse(GetType(MacroTypeEnum), macro.Type.GetValueOrDefault().ToString(), True), MacroTypeEnum)
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function TableRelations(macro As Macro) As List(Of TableRelation)
            If macro.IsNull Then Return Nothing

            macro.TableRelationReference.LazyLoad()
            Dim tr = macro.TableRelation
            ' Any relation type other than MULTIJOIN yields a list holding just the macro's own
            ' relation.
            If tr.GetTableRelationType <> LinkType.MULTIJOIN Then Return New List(Of TableRelation) From {tr}

            tr.TableRelationLink.LazyLoad()
            ' For MULTIJOIN the child relations are read from the store's TableRelationLink set,
            ' in the links' Order.
            Return (From tr1 In ApplicationInfo.GetInfo.ProjektManagementDataStore.TableRelationLink
                   Where tr1.TableRelationParent.TableRelationID = tr.TableRelationID
                   Order By tr1.Order
                   Select tr1.TableRelationChild).ToList
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetNewString([type] As MacroTypeEnum) As String
            ' Each known macro type has its own default name for a new item.
            Select Case [type]
                Case MacroTypeEnum.Macro : Return "Neues Makro"
                Case MacroTypeEnum.MultiSql : Return "Neue MultiSQL"
                Case MacroTypeEnum.View : Return "Neue Ansicht"
                Case MacroTypeEnum.Theme : Return "Neues Thema"
                Case MacroTypeEnum.Display : Return "Neue Darstellung"
                Case MacroTypeEnum.MultiEditor : Return "Neuer MultiEditor"
                Case MacroTypeEnum.SearchData : Return "Neue Suche"
                Case MacroTypeEnum.WindowSet : Return "Neues Fenster-Set"
                Case Else
                    ' Unhandled types are written to the protocol and still get the generic "Neues
                    ' Makro", so callers always receive a name.
                    ApplicationInfo.GetInfo.Protocol.Write(New NotImplementedException($"Für den MacroType {[type].ToString} wurde kein GetNewString implementiert."))
                    Return "Neues Makro"
            End Select
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function ToVisibility(value As Boolean) As Windows.Visibility
            ' False maps to Collapsed rather than Hidden, so the element also gives up its layout
            ' space.
            Return If(value, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
        End Function

    End Module
End Namespace
