' Builds and removes ribbon controls for the current user's macros: one dropdown container per
' macro type and group, holding one button per macro. The constructor fixes which macro types may
' appear. AddGroup and CloseGroup both load macros through MacrosFromGroup, or MacrosWithoutGroup
' when the group is Nothing, group them by type, and create or remove controls through the
' RibbonSDK add-in. Controls are found again only by name, so GetMacroContainerName and
' GetMacroButtonName must give the same names when adding and when removing. AddMacro, RemoveMacro
' and RefreshMacro work on a single button, placed under the container name for its group and
' type.
Imports CynoDor.Project
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ConfigTables
Imports CynoDor.Project2.Fehler
Imports CynoDor.Project2.MacroViews

Namespace ManagerRibbon
Public Class ManagerRibbonBl

    ''' <summary>
    ''' Whitelist of macro types that get ribbon entries. Both loading methods filter by it. View,
    ''' mapping and window types are always present, and the constructor appends the others.
    ''' </summary>
    Private ReadOnly Property MacroTypes As List(Of MacroTypeEnum) = New List(Of MacroTypeEnum) From {MacroTypeEnum.mView, MacroTypeEnum.mMapping, MacroTypeEnum.mFenster}

    Public Sub New()
        Dim applicationType = Globals.AppInfo.ApplicationType

        ' Non-viewer applications add themes and tables. The mapping tool is added only when
        ' UserState is below 3.
        If Not (applicationType = ApplicationTypeEnum.Viewer) Then
            If Globals.AppInfo.UserState < 3 Then MacroTypes.Add(MacroTypeEnum.mMappingTool)
            MacroTypes.Add(MacroTypeEnum.mThemes)
            MacroTypes.Add(MacroTypeEnum.mTable)
        End If

        ' Spatial search needs both a non-viewer application and the user setting turned on.
        If applicationType <> ApplicationTypeEnum.Viewer AndAlso Globals.AppInfo.UserSettings.ShowSpatialSearch Then MacroTypes.Add(MacroTypeEnum.mSuche)

        ' The enum is compared with the integer 3 directly, so layouts depend on the numeric value
        ' of the application type being below 3.
        If applicationType < 3 Then MacroTypes.Add(MacroTypeEnum.mLayouts)
    End Sub

    ''' <summary>
    ''' Closing first removes the controls that carry the same names, and they are then rebuilt from
    ''' freshly loaded macros.
    ''' </summary>
    Public Sub ReloadGroup(group As ManagementData.Group)
        CloseGroup(group)
        AddGroup(group)
    End Sub


    Public Sub CloseGroup(group As ManagementData.Group)
        ' Declared outside the Try so the error message can name the type being processed when the
        ' failure happened. If the failure comes before the first type group, it still holds the
        ' enum's default value.
        Dim macroType As MacroTypeEnum

        Try
            Dim gcf = group.GetGcf()


            Dim macroList = MacrosFromGroup(group)

            For Each macroGroup In macroList.GroupBy(Function(g) g.Macro.MacroType)
                macroType = macroGroup.Key

                ' Global macros (group Nothing) have no container removed here, matching AddGroup,
                ' which creates no container for them.
                If group IsNot Nothing Then
                    ' The full container is rebuilt only to obtain its name for removal.
                    Dim macroContainer = GetMacroContainer(group, macroType)
                    RemoveRibbonButtonContainer(macroContainer)
                End If

                ' Removal is by name, so the order does not matter. It only mirrors the order used
                ' when adding.
                For Each macro In macroGroup.OrderBy(Function(m) m.Macro.Menu).ThenBy(Function(m) m.Macro.Sort)
                    RemoveRibbonButton(macro)
                Next
            Next
        Catch ex As Exception
            Message.Show(New Exception($"Fehler beim Schließen der {macroType.GetEnumDescription()}-Items der Gruppe {group?.Name.Highlight()}.", ex))
        End Try
    End Sub


    Public Sub AddGroup(group As ManagementData.Group)
        Dim macroType As MacroTypeEnum

        Try
            Dim macroList = MacrosFromGroup(group)


            For Each macroGroup In macroList.GroupBy(Function(g) g.Macro.MacroType)
                ' The index restarts at 0 for each macro type, so buttons get positions 0, 1, 2…
                ' in Menu-then-Sort order inside their container.
                Dim index = 0
                macroType = macroGroup.Key
                Dim macroContainerName = String.Empty
                Dim addMacroContainer As Boolean = True

                If addMacroContainer Then
                    ' With a group, the container is created under the group's ribbon group and
                    ' its UniqueName becomes the buttons' parent. For global macros, the buttons
                    ' target the name btn{type}DropDown, and this method does not create that
                    ' container.
                    If group IsNot Nothing Then
                        Dim macroContainer = GetMacroContainer(group, macroType)
                        macroContainerName = macroContainer.UniqueName
                        AddRibbonButtonContainer(macroContainer, group)
                    Else
                        macroContainerName = GetMacroContainerName(Nothing, macroType)
                    End If
                Else
                    macroContainerName = group.GetRibbonGroupName()
                End If

                ' Every button added here uses the small icon.
                Dim useLargeIcon = False

                For Each macro In macroGroup.OrderBy(Function(m) m.Macro.Menu).ThenBy(Function(m) m.Macro.Sort)
                    AddRibbonButton(macro, useLargeIcon, index, macroContainerName)
                    index += 1
                Next
            Next
        Catch ex As Exception
            Message.Show(New Exception($"Fehler beim Laden der {macroType.GetEnumDescription()}-Items der Gruppe {group?.Name.Highlight()}.", ex))
        End Try
    End Sub

    Private Function MacrosWithoutGroup() As IEnumerable(Of MenuMacro)
        Dim macrolist As New List(Of Macro)

        ' LazyLoad is called on each macro before the Using block disposes the store.
        Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            Dim macros = dataStore.GetUserMacros(Globals.AppInfo.User.UserID, Nothing)

            ' Only typed macros with no group links count as global. Macros without a Sort value
            ' sort as 0. The query is deferred, so it is evaluated once by the For Each and again
            ' by AddRange.
            Dim query = macros.Where(Function(m) m.Type.HasValue AndAlso m.GroupMacro.Count = 0).
                OrderBy(Function(m) m.Sort.GetValueOrDefault(0))

            For Each macro In query
                macro.LazyLoad()
            Next

            macrolist.AddRange(query)
        End Using

        Dim macrosMenu As New List(Of MenuMacro)

        For Each macro In macrolist
            macrosMenu.Add(New MenuMacro With {.Macro = macro})
        Next


        ' Where is deferred, so the type filter runs when the caller enumerates the result.
        Return macrosMenu.Where(Function(m) MacroTypes.Contains(m.Macro.MacroType))
    End Function


    Private Function MacrosFromGroup(ByVal group As ManagementData.Group) As IEnumerable(Of MenuMacro)
        If group Is Nothing Then Return MacrosWithoutGroup()

        Dim macrolist As New List(Of Macro)
        ' The same one-element list is passed to GetUserMacros and to ConfigTablesBL.
        Dim groups As List(Of Group) = New List(Of Group)({group})

        Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            ' Macros assigned directly to the group. Entries without a type are dropped.
            Dim macrosOrgroups = (From m In dataStore.GetGroupMacro(group.GroupID, Globals.AppInfo.User.UserID)
                                  Where m.Type.HasValue
                                  Select m).ToList

            Dim macrosUser = dataStore.GetUserMacros(Globals.AppInfo.User.UserID, groups)

            ' View, table and search macros are excluded from the user list, so they reach this
            ' group only through the direct assignment above or through config tables.
            Dim macros = From m In macrosUser
                         Where m.Type <> CType(MacroTypeEnum.mView, Integer?) AndAlso m.Type <> CType(MacroTypeEnum.mTable, Integer?) AndAlso m.Type <> CType(MacroTypeEnum.mSuche, Integer?)
                         Select m2 = m

            ' Entries with a Sort value keep the store's order. Entries without one are ordered by
            ' name and come after them. Union drops entries that the default equality comparer
            ' treats as equal, so a macro returned by both queries keeps only its first position.
            ' AddGroup later reorders by Menu and Sort anyway.
            Dim query2 = From m In macros
                         Where m.Sort.HasValue
                         Select m
            Dim query3 = From m In macros
                         Where Not m.Sort.HasValue
                         Select m
            Dim query = query3.OrderBy(Function(m) m.Name)


            macrolist = macrosOrgroups.Union(query2).Union(query).ToList


            For Each macro In macrolist
                macro.LazyLoad()
            Next
        End Using


        ' Config-table macros are appended without Union and without LazyLoad, so they are neither
        ' deduplicated nor loaded here.
        Dim configTables = New ConfigTablesBL(Globals.AppInfo.User) With {.Groups = groups}

        For Each item In configTables.MacrosWithTableRelations
            macrolist.Add(item)
        Next

        Dim macrosMenu As New List(Of MenuMacro)

        For Each macro In macrolist
            Dim g As Group = Nothing

            ' Each macro is assigned a group in this order: the requested group if the macro is
            ' linked to it, otherwise the first linked group in Globals.AppInfo.Groups, otherwise
            ' Nothing. If Groups is Nothing, groupIndex is Nothing and the test below is false.
            If macro.GroupMacro.Any(Function(gm) gm.Group.GroupID = group.GroupID) Then
                g = group
            Else
                Dim groupIndex = Globals.AppInfo.Groups?.FindIndex(Function(grp)
                                                                     Return macro.GroupMacro.Any(Function(gm) gm.Group.GroupID = grp.GroupID)
                                                                 End Function)

                If groupIndex > -1 Then
                    g = Globals.AppInfo.Groups(groupIndex)
                End If
            End If

            macrosMenu.Add(New MenuMacro With {.Macro = macro, .Group = g})
        Next
        Dim gc = macrosMenu.Where(Function(m) MacroTypes.Contains(m.Macro.MacroType))

        Return gc
    End Function


    ''' <summary>
    ''' Loads the global macros, using the btn{type}DropDown container names.
    ''' </summary>
    Public Sub AddGlobal()
        AddGroup(Nothing)
    End Sub

    Public Sub Unload()
        Try
        Catch ex As Exception
            Throw New Exception($"Fehler beim Entladen der Manager.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for types whose icons are plain file paths, and
    ''' "MapInfo.StyleResources" for all other types. For example, mTable gets that name together
    ''' with its images/table path.
    ''' </summary>
    Public Shared Function GetMacroIconDll(ByVal macroType As MacroTypeEnum) As String
        Select Case macroType
            Case MacroTypeEnum.mass, MacroTypeEnum.mLayouts, MacroTypeEnum.mThemes, MacroTypeEnum.mFenster, MacroTypeEnum.mMapping, MacroTypeEnum.mView, MacroTypeEnum.mSuche
                Return ""
            Case Else
                Return "MapInfo.StyleResources"
        End Select
    End Function

    ''' <summary>
    ''' Small selects the 16x16 file and large selects 32x32. IconTypeEnum.Add picks the add variant
    ''' only for window, mapping and theme types, and the other types ignore it. Types that are not
    ''' listed return an empty string.
    ''' </summary>
    Public Shared Function GetMacroIcon(ByVal macroType As MacroTypeEnum, ByVal small As Boolean, ByVal iconType As IconTypeEnum) As String
        Select Case macroType
            Case MacroTypeEnum.mLayouts
                If small Then
                    Return "Icons\Macro_2_16x16.png"
                Else
                    Return "Icons\Macro_2_32x32.png"
                End If
            Case MacroTypeEnum.mTable
                If small Then
                    Return "images/table/sqlselect_16x16.png"
                Else
                    Return "images/table/sqlselect_32x32.png"
                End If
            Case MacroTypeEnum.mView, MacroTypeEnum.mSuche
                If small Then
                    Return "Icons\Search16x16.png"
                Else
                    Return "Icons\Search32x32.png"
                End If
            Case MacroTypeEnum.mFenster
                Select Case iconType
                    Case IconTypeEnum.Add
                        If small Then
                            Return "Icons\AnsichtAdd16x16.png"
                        Else
                            Return "Icons\AnsichtAdd32x32.png"
                        End If
                    Case Else
                        If small Then
                            Return "Icons\Ansicht16x16.png"
                        Else
                            Return "Icons\Ansicht32x32.png"
                        End If
                End Select

            Case MacroTypeEnum.mMapping
                Select Case iconType
                    Case IconTypeEnum.Add
                        If small Then
                            Return "Icons\StyleAdd16x16.png"
                        Else
                            Return "Icons\StyleAdd32x32.png"
                        End If
                    Case Else
                        If small Then
                            Return "Icons\Style16x16.png"
                        Else
                            Return "Icons\Style32x32.png"
                        End If
                End Select

            Case MacroTypeEnum.mMappingTool
                If small Then
                    Return "images/mapping/labeltool_16x16.png"
                Else
                    Return "images/mapping/labeltool_32x32.png"
                End If

            Case MacroTypeEnum.mThemes
                Select Case iconType
                    Case IconTypeEnum.Add
                        If small Then
                            Return "Icons\ThemeAdd16x16.png"
                        Else
                            Return "Icons\ThemeAdd32x32.png"
                        End If
                    Case Else
                        If small Then
                            Return "Icons\Theme16x16.png"
                        Else
                            Return "Icons\Theme32x32.png"
                        End If
                End Select
            Case MacroTypeEnum.mZustand
                If small Then
                    Return "images/window/recoverwindows_16x16.png"
                Else
                    Return "images/window/recoverwindows_32x32.png"
                End If
            Case MacroTypeEnum.mass
                If small Then
                    Return "Icons\assistent_16x16.png"
                Else
                    Return "Icons\assistent_32x32.png"
                End If
            Case Else
                Return String.Empty
        End Select
    End Function


    ''' <summary>
    ''' Children are numbered in order. mFenster gives separator 0, Add 1, Modify 2. mThemes has no
    ''' separator, giving Add 0, Modify 1. Other types give separator 0, Modify 1.
    ''' </summary>
    Private Function GetMacroContainer(group As ManagementData.Group, macroType As MacroTypeEnum) As CynoDor.Gis.MapInfo64.Serializer.Control
        Dim children As New List(Of CynoDor.Gis.MapInfo64.Serializer.Control)
        Dim newInd = 0


        If macroType <> MacroTypeEnum.mThemes Then
            children.Add(CynoDor.Gis.MapInfo64.Serializer.Controls.GetSeparator(newInd))
            newInd += 1
        End If

        Select Case macroType
            Case MacroTypeEnum.mFenster, MacroTypeEnum.mThemes
                Dim macroButtonAdd = New CynoDor.Gis.MapInfo64.Serializer.Control
                With macroButtonAdd
                    .ModifyExistingControl = False
                    .Type = Gis.MapInfo64.Serializer.Control.TypeEnum.Button

                    .Name = $"{GetMacroContainerName(group, macroType)}Add"
                    .Caption = "Hinzufügen"
                    .Calling = "AddMacro"
                    ' The format is the enum's numeric value, a comma, then the group ID. The ID
                    ' part is empty when the group is Nothing.
                    .CallingParameters = $"{macroType.ToString("D")},{group?.GroupID.ToString}"
                    .IsLarge = False
                    .SmallIconName = GetMacroIcon(macroType, True, IconTypeEnum.Add)
                    .LargeIconName = GetMacroIcon(macroType, False, IconTypeEnum.Add)
                    .ToolTipDescription = $"{macroType.GetEnumDescription}"
                    .ToolTipText = $"Assistent zum Hinzufügen eines {macroType.GetEnumDescription} zur Gruppe {group?.DisplayName}"
                    .IconDLL = GetMacroIconDll(macroType)
                    .Enabled = True
                    .Index = newInd
                End With

                children.Add(macroButtonAdd)
                newInd += 1

        End Select

        Dim macroButton = New CynoDor.Gis.MapInfo64.Serializer.Control
        With macroButton
            .ModifyExistingControl = False
            .Type = Gis.MapInfo64.Serializer.Control.TypeEnum.Button

            .Name = $"{GetMacroContainerName(group, macroType)}Modify"
            .Caption = "Assistent"
            .Calling = "ModifyMacros"
            .CallingParameters = $"{macroType.ToString("D")},{group?.GroupID.ToString}"
            .IsLarge = False
            ' The modify button uses the wizard (mass) icon, whatever the container's type.
            .SmallIconName = GetMacroIcon(MacroTypeEnum.mass, True, IconTypeEnum.Default)
            .LargeIconName = GetMacroIcon(MacroTypeEnum.mass, False, IconTypeEnum.Default)
            .ToolTipDescription = $"{macroType.GetEnumDescription}"
            .ToolTipText = $"Assistent zur Verwaltung der {macroType.GetEnumDescription}-Einträge der Gruppe {group?.DisplayName}"
            .IconDLL = GetMacroIconDll(MacroTypeEnum.mass)
            .Enabled = True
            .Index = newInd
        End With

        children.Add(macroButton)
        newInd += 1

        Dim macroContainer = New CynoDor.Gis.MapInfo64.Serializer.Control

        With macroContainer
            .Type = Gis.MapInfo64.Serializer.Control.TypeEnum.DropDownButton
            .Name = GetMacroContainerName(group, macroType)
            .Caption = macroType.GetEnumDescription
            .ModifyExistingControl = False
            .Controls = children
            .IsLarge = True
            .SmallIconName = GetMacroIcon(macroType, True, IconTypeEnum.Default)
            .LargeIconName = GetMacroIcon(macroType, False, IconTypeEnum.Default)
            .IconDLL = GetMacroIconDll(macroType)
            .Enabled = True
            ' The container's own index is fixed at 99.
            .Index = 99
        End With

        Return macroContainer
    End Function

    Private Sub AddRibbonButtonContainer(ByVal container As CynoDor.Gis.MapInfo64.Serializer.Control, ByVal group As ManagementData.Group)
        ' The group must not be Nothing. AddGroup calls this only when a group is set.
        CynoDor.RibbonSDK.Addin.CreateControl(container, group.GetRibbonGroupName())
    End Sub

    Private Sub RemoveRibbonButtonContainer(ByVal container As CynoDor.Gis.MapInfo64.Serializer.Control)
        CynoDor.RibbonSDK.Addin.RemoveControl(container.Name)
    End Sub

    Private Sub AddRibbonButton(macro As MenuMacro, useLargeIcon As Boolean, index As Integer, parentControlName As String)
        Dim macroIconDefinition = New MacroControl(macro, GetMacroButtonName(macro.Macro), useLargeIcon, index, parentControlName)
        CynoDor.RibbonSDK.Addin.CreateControl(macroIconDefinition.RibbonControl, macroIconDefinition.ParentControlName)
    End Sub

    Private Function GetMacroButtonName(ByVal macro As ManagementData.Macro) As String
        ' For example, MacroID 42 with type mView gives "42mView". Spaces, hyphens, underscores
        ' and ">" are stripped, and the same name is used for both adding and removing.
        Dim name = $"{macro.MacroID.ToString}{macro.MacroType.ToString}"

        Return $"{name.Replace(" ", "").Replace("-", "").Replace("_", "").Replace(">", "")}"
    End Function

    Private Sub RemoveRibbonButton(ByVal macro As MenuMacro)
        RemoveMacro(macro.Macro)
    End Sub

    Public Sub RemoveMacro(ByVal macro As ManagementData.Macro)
        CynoDor.RibbonSDK.Addin.RemoveControl(GetMacroButtonName(macro))
    End Sub

    Public Sub AddMacro(ByVal macro As ManagementData.Macro, ByVal group As ManagementData.Group)
        ' The button always gets index 0 and a small icon, under the container name derived from
        ' the group and type.
        AddRibbonButton(New MenuMacro With {.Macro = macro, .Group = group}, False, 0, GetMacroContainerName(group, macro.MacroType))
    End Sub

    ''' <summary>
    ''' Removing first lets the button be recreated under the same name with the macro's current
    ''' data.
    ''' </summary>
    Public Sub RefreshMacro(macro As ManagementData.Macro, ByVal group As ManagementData.Group)
        RemoveMacro(macro)
        AddMacro(macro, group)
    End Sub

    Private Function GetMacroContainerName(ByVal Group As ManagementData.Group, ByVal macroType As ManagementData.MacroTypeEnum) As String
        ' A group named "Global" is treated like Nothing. For example, mView then gives
        ' "btnmViewDropDown".
        If Group IsNot Nothing AndAlso Not Group.Name.IsEqual("Global") Then
            Return Group.GetMacroContainerName(macroType)
        End If

        Return $"btn{macroType.ToString}DropDown"
    End Function

    Public Class RibbonIcon
        Public Property SmallIconName As String
        Public Property LargeIconName As String
        Public Property IconDll As String
    End Class

    ''' <summary>
    ''' Chooses between the default icon and the "add" variant in GetMacroIcon.
    ''' </summary>
    Public Enum IconTypeEnum
        [Default] = 0
        Add = 1
    End Enum
End Class
End Namespace
