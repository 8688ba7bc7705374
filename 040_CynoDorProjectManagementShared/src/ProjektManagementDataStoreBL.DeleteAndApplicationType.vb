' Persists edits to group folder metadata and macros, deletes tables, table relations and macros
' from the shared data store, and works out which application type a user runs. Edits and
' deletions go through the DataStore context, and most accept a save flag so callers can batch
' several changes into one SaveChanges. Tables are passed to the recycle bin before they are
' marked deleted, and GetRestoreTable later finds them there by name. The application type is read
' from and written to per-user app data and checked against the user's Project and City flags.
' CanUpdate grants database update rights from metadata entries.
Imports System.Security.Cryptography
Imports CynoDor.Project.Management.Shared.Projektmanagement
Imports CynoDor.Contracts
Imports CynoDor.Project.ManagementData

''' <summary>
''' Projektmanagement Data Store Business Logic
''' </summary>
Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

#Region "Fields"

#End Region

#Region "Properties"
#End Region

    ''' <summary>
    ''' Looks up the stored row by the ID of the given metadata object and overwrites it. A Nothing
    ''' meta does nothing, and an ID with no stored row returns without saving. Value, category and
    ''' description are always overwritten, even with Nothing.
    ''' </summary>
    Public Sub SaveGroupFolderMetaChanges(meta As GroupFolderMetaData, metakeyname As String, metavalue As String, categoryValue As String, description As String)

        If meta IsNot Nothing Then
            Dim matchGroupFolderMeta = (From m As GroupFolderMetaData In DataStore.GroupFolderMetaData Where m.GroupFolderMetaDataID = meta.GroupFolderMetaDataID Select m)
            Dim keyname As String

            ' Only the key has a fallback: a Nothing key name keeps meta.Key, so callers can
            ' change the value without knowing or resending the key.
            If metakeyname Is Nothing Then
                keyname = meta.Key
            Else
                keyname = metakeyname
            End If

            ' The query is deferred, so Count and each First call evaluate it again against the
            ' context.
            If matchGroupFolderMeta.Count > 0 Then
                matchGroupFolderMeta.First().Key = keyname
                matchGroupFolderMeta.First().Value = metavalue
                matchGroupFolderMeta.First().Category = categoryValue
                matchGroupFolderMeta.First().Description = description
                SaveChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Save Changes of Macro Datas 
    ''' </summary>
    ''' <param name="macros">Macros</param>
    ''' <returns>true or false</returns>
    Private Function SaveMacroChanges(macros As IEnumerable(Of Macro)) As Boolean
        ' Each macro is copied with save set to False so that one SaveChanges commits the whole
        ' batch. The result is True only when that call reports more than zero, which also depends
        ' on whatever else is pending in the context.
        For Each macro As Macro In macros
            SaveMacroChanges(macro, False)
        Next
        Return SaveChanges() > 0
    End Function

    ''' <summary>
    ''' Save Changes of Macro Data
    ''' </summary>
    ''' <param name="macro">Macro</param>
    ''' <param name="save">Save Changes?</param>
    Public Sub SaveMacroChanges(macro As Macro, save As Boolean)
        ' Unchanged macros are skipped entirely, including the save. Any other state copies the
        ' six display fields onto the stored macro with the same MacroID. The save flag is only
        ' honoured inside this branch.
        If Not macro.EntityState = System.Data.Entity.EntityState.Unchanged Then
            Dim macroid As Guid = macro.MacroID
            Dim matchmacros = (From m As Macro In DataStore.Macro Where m.MacroID = macroid Select m)
            If matchmacros.Count > 0 Then
                matchmacros.First().ButtonPad = macro.ButtonPad
                matchmacros.First().Icon = macro.Icon
                matchmacros.First().Menu = macro.Menu
                matchmacros.First().Name = macro.Name
                matchmacros.First().Sort = macro.Sort
                matchmacros.First().Text = macro.Text
            End If
            If save Then SaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Tables are handed to the recycle bin first so they can be restored by name later. Every
    ''' entity, table or not, is then only marked deleted, and the caller must call SaveChanges.
    ''' </summary>
    Public Sub DeleteObject(entity As Object)
        Dim tbl As Table = TryCast(entity, Table)
        If tbl IsNot Nothing Then
            Me.RecycleBin.RecycleTable(tbl)
        End If
        DataStore.DeleteObject(entity)
    End Sub

    Public Sub DeleteTableRelation(tablerelationId As Guid, Optional save As Boolean = True)
        ' FirstOrDefault yields Nothing for an unknown ID, so the IsNull check below turns that
        ' case into a silent no-op.
        Dim tr As TableRelation = (From t In DataStore.TableRelation Where t.TableRelationID = tablerelationId).FirstOrDefault

        If tr.IsNull Then Exit Sub

        DataStore.DeleteObject(tr)

        If save Then SaveChanges()
    End Sub

    ''' <summary>
    ''' Delete Table with its Relations
    ''' </summary>
    Public Sub DeleteTable(tableId As Guid, Optional save As Boolean = True)
        ' Relations in both navigation collections are removed before the table itself, so the
        ' table is never deleted while relations still reference it.
        Dim tableData = GetTable(tableId)

        ' The collection is loaded before it is enumerated, so the related rows exist in the
        ' context and can be deleted. The same is done for TableRelation1, the other side of the
        ' relation.
        tableData.TableRelation.LazyLoad()
        DeleteTableRelations(tableData.TableRelation)

        tableData.TableRelation1.LazyLoad()
        DeleteTableRelations(tableData.TableRelation1)

        ' The first save commits the relation deletions before the table is marked deleted. With
        ' save set to False, both steps stay pending until the caller saves.
        If save Then SaveChanges()

        DeleteObject(tableData)

        If save Then SaveChanges()
    End Sub

    ''' <summary>
    ''' Delete TableRelations
    ''' </summary>
    Private Sub DeleteTableRelations(Of T As TableRelation)(trList As System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of T))
        ' The TableRelationBL shares this DataStore, so its deletions land in the same context
        ' that the caller's SaveChanges commits. ToList takes a snapshot, so the loop does not
        ' walk a collection that the deletions can change.
        Dim trbl = New TableRelationBL(DataStore)
        For Each table In trList.ToList()
            trbl.DeleteTableRelation(table)
        Next
    End Sub

    ''' <summary>
    ''' Delete Macro
    ''' </summary>
    ''' <param name="macroid">Macro data id</param>
    ''' <param name="save">Save Changes</param>
    Public Sub DeleteMacro(macroid As Guid, Optional save As Boolean = True)
        ' An unknown macro ID does nothing. The GroupMacro link rows are deleted from a snapshot
        ' list first, then the macro itself.
        Dim macro = GetMacro(macroid)
        If macro.IsNull Then Exit Sub
        For Each item In macro.GroupMacro.ToList
            DataStore.GroupMacro.DeleteObject(item)
        Next
        DataStore.Macro.DeleteObject(macro)
        If save Then SaveChanges()
    End Sub

    Public Function GetRestoreTable(tableName As String) As RecycleBinTable
        Return RecycleBin.GetRecycleTable(tableName)
    End Function

    ''' <summary>
    ''' Uses the stored LastUsed type only when exactly one entry exists and it converts to a
    ''' non-empty enum value. Unlike GetApplicationType, it does not check the stored type against
    ''' the user's flags.
    ''' </summary>
    Public Shared Function GetLastApplicationType(user As User) As ApplicationTypeEnum
        Dim eventlist As List(Of String) = UserAppDataBL.GetUserAppData(user, (UserAppDataKey.LastUsed), (ApplicationNameKey.ApplicationType))
        If eventlist.Count = 1 Then
            Dim apptype As ApplicationTypeEnum = eventlist.First.ConvertTo(Of ApplicationTypeEnum)()
            If apptype.IsNotEmpty Then Return apptype
        End If

        'UserApplicationType noch nicht gesetzt oder ungültige Arbeitsplatzlizenz 
        If user.Project Then
            ' Fallback when no usable stored type exists. Project wins over City, and MonoVector
            ' must parse as the Boolean True to give ProjectMono. A missing, duplicate or
            ' unparsable entry gives ProjectCS.
            eventlist = UserAppDataBL.GetUserAppDataProject(user, (UserAppDataKey.MonoVector))
            If eventlist.Count = 1 Then
                Dim mono As Boolean
                If Boolean.TryParse(eventlist.First, mono) Then
                    If mono Then Return ApplicationTypeEnum.ProjectMono
                End If
            End If
            Return ApplicationTypeEnum.ProjectCS
        ElseIf user.City Then
            ' For City users, a single CityMonoVector entry "1" gives CityMono. For example, "2",
            ' "x" or no entry all give CityCS.
            eventlist = UserAppDataBL.GetUserAppDataCity(user, (UserAppDataKey.CityMonoVector))
            If eventlist.Count = 1 Then
                Dim mono As Integer
                If Integer.TryParse(eventlist.First, mono) Then
                    If mono = 1 Then Return ApplicationTypeEnum.CityMono
                End If
            End If
            Return ApplicationTypeEnum.CityCS
        Else
            Return ApplicationTypeEnum.Undefined
        End If

    End Function

    ''' <summary>
    ''' get city pc name
    ''' </summary>
    Public Shared Function GetCityComputerName(user As User) As String
        ' Exactly one stored name is returned as-is. No entry or several entries give
        ' String.Empty.
        Dim eventlist As List(Of String) = UserAppDataBL.GetUserAppDataCity(user, (UserAppDataKey.CityComputerName))
        If eventlist.Count = 1 Then
            Return eventlist.First()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Accepts the stored type only if it still fits the user's flags. Example: stored ProjectMono,
    ''' Project set, MonoVector "False" means the type is rejected and the method returns ProjectCS.
    ''' The City types are accepted whenever City is set, whatever CityMonoVector says. Unlike
    ''' GetLastApplicationType, it reads the first entry when several exist.
    ''' </summary>
    Public Shared Function GetApplicationType(user As User) As ApplicationTypeEnum
        Dim monovector As Boolean = False
        Dim eventlist As List(Of String) = UserAppDataBL.GetUserAppDataProject(user, (UserAppDataKey.MonoVector))
        ' A failed parse leaves monovector False, so a bad entry counts as the CS variant.
        If eventlist.Count > 0 Then Boolean.TryParse(eventlist.First, monovector)

        eventlist = UserAppDataBL.GetUserAppData(user, (UserAppDataKey.LastUsed), (ApplicationNameKey.ApplicationType))
        If eventlist.Count > 0 Then
            Dim apptype As ApplicationTypeEnum = eventlist.First.ConvertTo(Of ApplicationTypeEnum)()
            If apptype.IsNotEmpty Then
                If apptype = ApplicationTypeEnum.ProjectCS AndAlso user.Project AndAlso monovector = False Then Return apptype
                If apptype = ApplicationTypeEnum.ProjectMono AndAlso user.Project AndAlso monovector Then Return apptype
                If (apptype = ApplicationTypeEnum.CityCS OrElse apptype = ApplicationTypeEnum.CityMono) AndAlso user.City Then Return apptype
            End If
        End If

        'UserApplicationType noch nicht gesetzt oder ungültige Arbeitsplatzlizenz 
        If user.Project Then
            If monovector Then Return ApplicationTypeEnum.ProjectMono
            Return ApplicationTypeEnum.ProjectCS
        ElseIf user.City Then
            eventlist = UserAppDataBL.GetUserAppDataCity(user, (UserAppDataKey.CityMonoVector))
            If eventlist.Count > 0 Then
                Dim mono As Integer
                If Integer.TryParse(eventlist.First, mono) Then
                    If mono = 1 Then Return ApplicationTypeEnum.CityMono
                End If
            End If
            Return ApplicationTypeEnum.CityCS
        Else
            Return ApplicationTypeEnum.Undefined
        End If
    End Function


    ''' <summary>
    ''' Sets the last app type used by the user
    ''' </summary>
    ''' <param name="userName">User name</param>
    ''' <param name="appType">new application type</param>
    Public Sub SetLastApplicationType(userName As String, appType As ApplicationTypeEnum)
        ' Resolves the user by name and delegates to the private overload.
        SetLastApplicationType((GetUser(userName)), appType)
    End Sub

    ''' <summary>
    ''' Sets the last app type used by the user
    ''' </summary>
    ''' <param name="user">User object</param>
    ''' <param name="appType">new application type</param>
    Private Sub SetLastApplicationType(user As User, appType As ApplicationTypeEnum)

        'Prüfung ob Arbeitsplatzlizenz

        Select Case appType
            ' Swaps families when the matching flag is missing: a Project type requested without
            ' Project becomes CityCS, and a City type without City becomes ProjectCS. The swapped
            ' family is not checked against the other flag.
            Case ApplicationTypeEnum.ProjectCS, ApplicationTypeEnum.ProjectMono
                If Not user.Project Then appType = ApplicationTypeEnum.CityCS
            Case ApplicationTypeEnum.CityCS, ApplicationTypeEnum.CityMono
                If Not user.City Then appType = ApplicationTypeEnum.ProjectCS
        End Select

        Dim newAppType As ApplicationTypeEnum = appType

        ' The requested Mono or CS variant is discarded. The stored flags alone decide the
        ' variant. Example: ProjectMono requested with MonoVector "False" stores ProjectCS.
        Select Case appType
            Case ApplicationTypeEnum.ProjectCS, ApplicationTypeEnum.ProjectMono
                newAppType = ApplicationTypeEnum.ProjectCS
                Dim eventlist As List(Of String) = UserAppDataBL.GetUserAppDataProject(user, (UserAppDataKey.MonoVector))
                Dim mono As Boolean
                If eventlist.Count > 0 Then
                    If Boolean.TryParse(eventlist.First, mono) Then
                        If mono Then newAppType = ApplicationTypeEnum.ProjectMono
                    End If
                End If
            Case ApplicationTypeEnum.CityCS, ApplicationTypeEnum.CityMono
                ' CityMonoVector "1" gives CityMono. Any other integer requires the stored
                ' computer name to match this machine via IsEqual. A missing or unparsable
                ' CityMonoVector stores CityCS with no machine check.
                newAppType = ApplicationTypeEnum.CityCS
                Dim eventlist As List(Of String) = UserAppDataBL.GetUserAppDataCity(user, (UserAppDataKey.CityMonoVector))
                If eventlist.Count > 0 Then
                    Dim mono As Integer
                    If Integer.TryParse(eventlist.First, mono) Then
                        If mono = 1 Then
                            newAppType = ApplicationTypeEnum.CityMono
                        Else
                            eventlist = UserAppDataBL.GetUserAppDataCity(user, (UserAppDataKey.CityComputerName))
                            If eventlist.Count > 0 Then
                                Dim pcName As String = eventlist.First
                                If pcName.IsEqual(Environment.MachineName, True) Then
                                    newAppType = ApplicationTypeEnum.CityCS
                                Else
                                    ' Both warnings are thrown before the write below, so LastUsed
                                    ' keeps its previous value when the workstation check fails.
                                    Throw New CynoDor.Shared.Error.WarningException($"Ungültige Arbeitsplatzlizenz {pcName.Highlight}.")
                                End If
                            Else
                                Throw New CynoDor.Shared.Error.WarningException($"Ungültige Arbeitsplatzlizenz.")
                            End If
                        End If
                    End If
                End If
        End Select

        ' Stored as the enum's integer under ApplicationType/LastUsed, which the two getters
        ' convert back. Types outside both Select cases, such as Undefined, are written unchanged.
        UserAppDataBL.AddUpdateUserAppData(user, (ApplicationNameKey.ApplicationType), (UserAppDataKey.LastUsed), CInt(newAppType))
    End Sub


    ''' <summary>
    ''' Checks permission for user to update the Projektmanagementdatastore
    ''' </summary>
    Public Function CanUpdate(userName As String) As Boolean
        ' With no DbUpdate metadata rows at all, every user may update. Once any exist, only a
        ' user whose name equals one of their values ignoring case may update. Example: a single
        ' row with value "Admin" allows "ADMIN" and refuses "guest".
        Dim metaKey As String = CynoDorMetaDataKey.DbUpdate.ToString.ToLower
        Dim matchMeta = (From gm As CynoDorMetaData In DataStore.CynoDorMetaData Where gm.Key.ToLower = metaKey)
        If matchMeta.Count > 0 Then
            matchMeta = (From gm As CynoDorMetaData In DataStore.CynoDorMetaData Where gm.Key.ToLower = metaKey AndAlso gm.Value.ToLower = userName.ToLower)
            If matchMeta.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

#Region "Attachment"


#End Region

End Class
