' Loads and unloads groups of GIS tables in a running map application, and switches the active
' group collection. LoadGroupCollection resolves a collection from the data store and works out
' which loaded groups to unload and which to load. For each group it loads, it opens the tables,
' style table and config file. It can then replay the collection's stored workspace command and
' re-add work tables to the map, and finally records the collection as last opened in user
' settings and the store. UnloadGroups runs auto-end macros, closes tables and removes group
' layers from map windows. The shared GroupCollection and Groups fields carry state between calls,
' and each public entry point opens and disposes its own data-store BL and passes it down.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.IGisDocument
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Windows
Imports System.Data.Entity
Imports System.IO
Imports System.Text
Imports System.Windows

Partial Public Class ManagementBL

    ''' <summary>
    ''' Returns False only when the group ID is not found in the store. A failing license check is
    ''' shown to the user but does not stop loading; otherwise it returns True after tables, map
    ''' layers, style table and config file are handled.
    ''' </summary>
    Private Function LoadGroup(grp As Group, bl As ProjektManagementDataStoreBL, addMap As Boolean) As Boolean


        Info.Debug.Write($"BEGIN ({grp.Name})", "LoadGroup")
        Dim _GroupEntity = bl.GetGroup(grp.GroupID)
        ' The last-opened mark is written before the null check, so it is attempted even for an ID
        ' that yields no entity.
        bl.SetGroupLastOpened(grp.GroupID)
        If _GroupEntity.IsNull Then Return False
        _GroupEntity.Table.LazyLoad()
        'ausführbare Datei testen
        Try
            ' The license check runs only when a user-specific application name is set and the
            ' application type is Geo or Budget.
            If Not String.IsNullOrEmpty(_GroupEntity.GetApplicationName(AppInfo.User)) Then
                Select Case AppInfo.ApplicationType
                    Case ApplicationTypeEnum.Geo, ApplicationTypeEnum.Budget ' Geo
                        MapBasicEntryPoints.CheckLicense(_GroupEntity.GetApplicationName(AppInfo.User),
                                                         _GroupEntity,
                                                         False, True)
                End Select
            End If

        Catch ex As Exception

            Fehler.Message.Show(ex)
        End Try
        Dim bIsGeograKarte As Boolean = False

        'Tabellen öffnen
        Info.Debug.Write("OpenTable", "LoadGroup")
        ' Tables open in ascending Order, so a table with Order 1 is opened before one with Order
        ' 2; the collection was lazy-loaded just above.
        For Each t As Table In _GroupEntity.Table.OrderBy(Function(x) x.Order)
            OpenTable(_GroupEntity, t, bIsGeograKarte)
            Info.Debug.Write($"{t.DisplayName} opened", "LoadGroup")
        Next

        'Kartenfenster öffnen
        Info.Debug.Write("AddGroupToMap BEFORE", "LoadGroup")

        ' LoadGroupCollection passes Not loadWorkspace here, so layers are added directly only
        ' when no stored workspace will be replayed afterwards.
        If addMap Then
            AddGroupToMap(_GroupEntity)
        End If


        Info.Debug.Write("AddGroupToMap AFTER", "LoadGroup")

        Info.Debug.Write("OpenStyleTable", "LoadGroup")
        OpenStyleTable(_GroupEntity)

        Info.Debug.Write("CheckConfigFile", "LoadGroup")
        CheckConfigFile(_GroupEntity)

        Info.Debug.Write("END", "LoadGroup")
        Return True


    End Function


    ''' <summary>
    ''' The parameter is typed Object and cast to Group. A non-Group argument, like any other
    ''' exception here, is written to the protocol instead of being thrown.
    ''' </summary>
    Private Sub CheckConfigFile(threadContext As Object)
        Try
            Dim g As Group = CType(threadContext, Group)
            Dim cfgFile = g.GetConfigFileName(AppInfo.User)

            If Not String.IsNullOrEmpty(cfgFile) Then
                Dim appName As String = g.GetApplicationName(AppInfo.User)
                Dim AppPath As String = Globals.Info.AppPath

                ' A config path that does not exist as given is combined with the application
                ' path, e.g. "cfg\a.ini" becomes AppPath\cfg\a.ini. An existing path is expanded
                ' to its full form.
                If Not File.Exists(cfgFile) Then
                    cfgFile = Path.Combine(AppPath, cfgFile)
                Else
                    Dim fi As New FileInfo(cfgFile)
                    cfgFile = fi.FullName
                End If

                MapBasicEntryPoints.CheckConfigFile(appName, cfgFile)

            End If

        Catch ex As Exception
            Info.Protocol.Write(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing for a null or empty list; otherwise refreshes the groups with a short-lived
    ''' data-store BL.
    ''' </summary>
    Public Sub AddRemoveGmRefreshGroup(grps As List(Of Group))
        If grps IsNot Nothing AndAlso grps.Count > 0 Then
            Using bl As ProjektManagementDataStoreBL = Info.ProjektManagementDataStoreBL
                RefreshGroups(grps, bl)

            End Using
        End If

    End Sub

    ''' <summary>
    ''' Needs Groups to be non-null, because For Each over Nothing throws. It is called only after
    ''' LoadGroupCollection has assigned Groups. The config table is registered once, after every
    ''' group's label has been added.
    ''' </summary>
    Private Sub AddGmStaticLabel()
        For Each grp As Group In Groups
            ConfigTablesBL.AddGmStaticLabel(grp)
        Next
        ConfigTablesBL.AddConfigTable(ConfigTablesBL.GmStaticLabel)

    End Sub

    ''' <summary>
    ''' Within one BL, groups are refreshed and the config tables saved before any group is
    ''' unloaded, so the save still sees open tables. A null or empty list is ignored.
    ''' </summary>
    Public Sub UnloadGroups(grps As List(Of Group))

        If grps IsNot Nothing AndAlso grps.Count > 0 Then
            Using bl As ProjektManagementDataStoreBL = Info.ProjektManagementDataStoreBL
                RefreshGroups(grps, bl)
                ConfigTablesBL.SaveMapInfoConfigTables(bl)

                For Each grp As Group In grps
                    UnloadGroup(grp, bl)
                Next

            End Using

        End If

    End Sub

    ''' <summary>
    ''' A group missing from the store is skipped silently. Otherwise the current user's auto-end
    ''' macros run first, then tables are closed by display name, then the style table, and finally
    ''' the group layer is removed from each map window.
    ''' </summary>
    Private Sub UnloadGroup(grp As Group, bl As ProjektManagementDataStoreBL)

        Dim _GroupEntity = bl.GetGroup(grp.GroupID)
        If _GroupEntity.IsNull Then Exit Sub
        Info.Debug.Write("EndeMacros ausführen", "UnloadGroup")

        _GroupEntity.GroupMacro.LazyLoad()
        For Each macro1 In (From macro In _GroupEntity.GetGroupMacroList(AppInfo.User.UserID) Where macro.IsAutoEnde)

            MacroBL.RunMacro(macro1, Info.MainGis)
        Next

        'Tabellen schließen
        _GroupEntity.Table.LazyLoad()
        For Each t In (From l In _GroupEntity.Table Select l.DisplayName)
            Me.Gis.GisData.Table(t).Close()
        Next

        CloseStyleTable(grp)

        ' Each window is handled on its own. Redraw is turned off before the window is inspected
        ' and turned back on in Finally, even when Continue For skips a non-map window. An error
        ' in one window is logged and the loop moves on.
        For i = 0 To Me.Gis.GisApplication.Windows.Count - 1
            Try
                Try
                    Me.Gis.GisApplication.Execute("Set Map Redraw Off", True)
                    If Not Me.Gis.GisApplication.Window(i).Typ() = CynoDor.Contracts.Gis.IGisApplication.IWindow.WindowTyp.Map Then Continue For
                    Dim winId As Integer = CInt(Me.Gis.GisApplication.Window(i).Id)
                    Dim grplist = Me.Gis.GisApplication.Map(winId).GroupLayers.Names
                    ' The layer is removed only when the window's group layer names contain the
                    ' group's DisplayName.
                    If (grplist.Contains(grp.DisplayName)) Then
                        Me.Gis.GisApplication.Execute($"Remove Map Window {winId} GroupLayer ""{grp.DisplayName}"" Interactive", True)
                    End If
                Catch ex As Exception
                    Fehler.Protocol.Write(ex)
                End Try

            Finally
                Me.Gis.GisApplication.Execute("Set Map Redraw ON", True)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Titles one map window with the collection name and hides its close button. The title is
    ''' "Hauptfenster" when there is no collection or it is named "Standard". Nothing is changed
    ''' when the ini flag MainWindowCloseButton is true. Candidates are tried in order: a single map
    ''' window, map windows named "workbook", map windows already bearing the title, then the front
    ''' map window.
    ''' </summary>
    Private Sub DisableMainWindow()
        ' Oberfläche
        '  2.Titel soll immer (auch wenn alle Fenster offen sein sollten) der Name der Gruppe sein.
        '  3.Schließen-Button soll beim Hauptfenster ausgeblendet sein.
        Try

            Dim titel As String
            With Info
                titel = "Hauptfenster"
                If GroupCollection IsNot Nothing Then
                    If Not GroupCollection.Name = "Standard" Then
                        titel = GroupCollection.Name
                    End If
                End If

                ' 2017/10/23 - Der Button soll wieder angezeigt werden
                ' dazu kann man in der Hauptfenster ini - neuer Parameter - ShowCloseButton = 1
                '<Allgemein>
                'MainWindowCloseButton = 1
                '</Allgemein>
                If .UserSettings.Ini.GetString("Allgemein", "MainWindowCloseButton", "").ToBool Then Exit Sub
            End With

            Dim bChanged As Boolean = False
            ' With no windows open, nothing is renamed and no window is brought to the front.
            Dim iCount As Integer = Gis.GisApplication.Windows.Count
            If iCount > 0 Then
                Gis.GisApplication.Window(-1)

                If iCount = 1 AndAlso Gis.GisApplication.Window(0).Typ() = CynoDor.Contracts.Gis.IGisApplication.IWindow.WindowTyp.Map Then
                    Gis.GisApplication.Window(0).Name = titel
                    Gis.GisApplication.Window(0).ShowCloseButton = False
                    bChanged = True
                End If

                If Not bChanged Then
                    For i = 0 To iCount - 1

                        If Gis.GisApplication.Window(i).Typ() = CynoDor.Contracts.Gis.IGisApplication.IWindow.WindowTyp.Map Then
                            If Gis.GisApplication.Window(i).Name.IsEqual("workbook", True) Then
                                Gis.GisApplication.Window(i).Name = titel
                                Gis.GisApplication.Window(i).ShowCloseButton = False
                                bChanged = True
                            End If

                        End If

                        ' Windows of type MapInfo only get "workbook" replaced, case-insensitively
                        ' and at every occurrence, e.g. "Workbook 1" becomes "MyColl 1". This does
                        ' not set bChanged, so the later fallbacks still run.
                        If Gis.GisApplication.Window(i).Typ() = CynoDor.Contracts.Gis.IGisApplication.IWindow.WindowTyp.MapInfo Then
                            If Gis.GisApplication.Window(i).Name.ContainsIC("workbook") Then
                                Gis.GisApplication.Window(i).Name = Microsoft.VisualBasic.Strings.Replace(Gis.GisApplication.Window(i).Name, "workbook", titel, 1, -1, Microsoft.VisualBasic.CompareMethod.Text)
                            End If
                        End If

                    Next

                End If
                If Not bChanged Then
                    For i = 0 To iCount - 1
                        If Gis.GisApplication.Window(i).Typ() = CynoDor.Contracts.Gis.IGisApplication.IWindow.WindowTyp.Map Then
                            If Gis.GisApplication.Window(i).Name = titel Then
                                Gis.GisApplication.Window(i).ShowCloseButton = False
                                bChanged = True
                            End If
                        End If
                    Next

                End If
                If Not bChanged Then
                    ' FrontMapAlias is converted with CInt; a non-numeric value throws, and the
                    ' outer catch writes it to the protocol.
                    Gis.GisApplication.Window(CInt(Gis.GisApplication.FrontMapAlias)).Name = titel
                    Gis.GisApplication.Window(CInt(Gis.GisApplication.FrontMapAlias)).ShowCloseButton = False
                    bChanged = True
                End If

                If bChanged Then
                    Dim winid As Integer
                    ' The project window is brought to the front only when its ID parses as an
                    ' integer.
                    If Integer.TryParse(Gis.GisApplication.ProjektWindowId, winid) Then
                        Gis.GisApplication.Window(CInt(Gis.GisApplication.ProjektWindowId)).SetAsFrontWindow()
                    End If

                End If

            End If

        Catch ex As Exception
            Fehler.Protocol.Write(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Always closes window 0 and re-reads the count after each close, because indexes shift as
    ''' windows go away.
    ''' </summary>
    Private Sub CloseAllWindow()
        Dim WindowCount As Integer
        WindowCount = Gis.GisApplication.Windows.Count

        While WindowCount > 0
            Gis.GisApplication.Window(-1)
            Gis.GisApplication.Window(0).Close()

            WindowCount = Gis.GisApplication.Windows.Count
        End While


    End Sub
    ''' <summary>
    ''' Die Group Collection wird aus der Datenbank geladen, aber ohne die Gruppen-Listen.
    ''' Dann wird geguckt: welche Gruppen sind in dieser Collection geöffnet
    ''' und welche in db-Server-Version
    ''' nach ein paar verschiedenen Listen-Operationen bleibt die Liste: Welche Gruppen sollen entfernt und welche sollen geladen werden
    ''' </summary>
    ''' <param name="groupCollectionId">ID der Group Collection</param>
    Public Function LoadGroupCollection(groupCollectionId As Guid, usr As User, loadWorkspace As Boolean) As Boolean
        ' Looks the collection up by ID for the user first, then falls back to
        ' CheckGrpCollectionUserGroup when nothing is found.
        Using bl As ProjektManagementDataStoreBL = Info.ProjektManagementDataStoreBL
            GroupCollection = bl.GetGroupCollection(groupCollectionId, usr)
            If GroupCollection.IsNull Then
                GroupCollection = bl.CheckGrpCollectionUserGroup(usr.UserID, groupCollectionId)
            End If


            Return LoadGroupCollection(bl, loadWorkspace)

        End Using
    End Function

    ''' <summary>
    ''' Gets or creates the collection by name for the current user and always loads with the
    ''' workspace.
    ''' </summary>
    Public Function LoadGroupCollection(groupCollectionName As String) As Boolean
        Using bl As ProjektManagementDataStoreBL = Info.ProjektManagementDataStoreBL
            GroupCollection = bl.GetOrCreateGroupCollection(groupCollectionName, AppInfo.User)

            Return LoadGroupCollection(bl, True)

        End Using
    End Function
    Private Function CanLoadGroupCollection() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no collection is set, when the collection has no groups (checked before
    ''' any loaded group or window is touched), or when the groups contain no tables.
    ''' </summary>
    Private Function LoadGroupCollection(bl As ProjektManagementDataStoreBL, loadWorkspace As Boolean) As Boolean
        If GroupCollection Is Nothing Then Return False
        If CanLoadGroupCollection() = False Then
            GroupCollection = Nothing
            Return False
        End If

        GroupCollection.GroupCollectionGroup.Load()
        Dim db_grps As List(Of Group) = GroupCollection.GetGroups
        If db_grps.Count = 0 Then Return False
        Dim toadd = db_grps
        If loadWorkspace Then

            If Groups IsNot Nothing Then
                Dim loadedGroups = Groups
                ' With groups {A,B,C} loaded and {B,C,D} stored, A is unloaded and toadd becomes
                ' {D}. B and C stay loaded, and D is loaded without map layers, since
                ' loadWorkspace is True.
                Dim unloadIds = loadedGroups.Select(Function(ug) ug.GroupID) _
                                            .Except(db_grps.Select(Function(l) l.GroupID))
                Dim unload = (From g In loadedGroups
                              Join ug In unloadIds On g.GroupID Equals ug
                              Select g).ToList
                UnloadGroups(unload)

                Dim newIds = db_grps.Select(Function(l) l.GroupID) _
                                    .Except(loadedGroups.Select(Function(g) g.GroupID))
                toadd = (From g In db_grps
                         Join lg In newIds On g.GroupID Equals lg
                         Select g).ToList
            End If

            CloseAllWindow()

            For Each grp In toadd
                LoadGroup(grp, bl, Not loadWorkspace)
            Next
        Else
            ' Without a workspace, every loaded group is unloaded and every stored group is
            ' reloaded with map layers added directly.
            If Groups.IsNotNull Then
                UnloadGroups(Groups)
            End If
            CloseAllWindow()
            For Each grp In db_grps
                LoadGroup(grp, bl, Not loadWorkspace)
            Next

        End If

        Using ss As New GroupTreeHelper(Globals.Info.ProjektManagementDataStore)
            ' Groups becomes the sorted list of all stored groups, not only the newly loaded ones.
            Groups = ss.GetSortedGroupsOf(db_grps)
        End Using
        ' Returning here leaves groups loaded but skips the config tables, user settings and
        ' last-opened update.
        If Not bl.GroupContainsTables(Groups) Then Return False

        If loadWorkspace Then

            Dim workspaceCommand As String
            Dim builder As New StringBuilder
            ' The map command is split on NewLine and rebuilt with AppendLine, so every line, the
            ' last included, ends with a line break.
            For Each lines As String In GroupCollection.MapCommand.Split(Environment.NewLine)
                builder.AppendLine(lines)

            Next
            workspaceCommand = builder.ToString
            Dim loader As New WorkspaceLoader(Gis)
            Dim runOk As Boolean = loader.RunWorkspace(workspaceCommand)

            If runOk Then
                Dim metaDataValue = GroupCollection.MetaData
                If Not String.IsNullOrEmpty(metaDataValue) Then
                    ' MetaData is XML. TableId values of Table elements whose TableType is Map and
                    ' whose IsWorkTable is true name the work tables to put back on the map.
                    Dim mbRestore = XElement.Parse(metaDataValue)

                    Dim tableList As List(Of Table) = Groups.GetTables()

                    Dim mapList = From elm In mbRestore.Descendants("Table")
                                  Where elm.Attribute("TableType").Value = TableTypeEnum.Map AndAlso
                                  elm.Attribute("IsWorkTable").Value = True
                                  Select Guid.Parse(elm.Attribute("TableId").Value)

                    For Each tableId As Guid In mapList
                        ' A TableId is added only when exactly one loaded table matches; IDs with
                        ' zero or several matches are skipped.
                        If (From t In tableList Where t.TableId = tableId).Count = 1 Then
                            Dim tbl = (From t In tableList Where t.TableId = tableId Select t).First
                            AddTableToMap(tbl)
                        End If
                    Next

                End If
            Else
                Dim useDefaultMap As Boolean = False
                Dim prompt As Boolean = False
                ' When the workspace fails, the user is asked whether to open a default map
                ' window. The prompt flag is checked after the dialog returns.
                If Helper.MessageBoxYesNo($"Das Wiederherstellen der Kartenfenster hat einen Fehler verursacht.{Environment.NewLine}Möchten Sie ein Standardkartenfenster öffnen?",
                                          prompt,
                                          TaskDialog.TaskDialogIcon.Warning,
                                          "Collection in Fenster-Set speichern") = MessageBoxResult.Yes Then
                    useDefaultMap = True

                End If

                ' When prompt is True, the collection's map command is stored under its name as a
                ' GroupCollection macro. This uses a separate BL that is saved at once.
                If prompt Then
                    Using bl2 = Info.ProjektManagementDataStoreBL
                        Dim makro = bl2.CreateMacro(GroupCollection.Name, GroupCollection.MapCommand, AppInfo.User)
                        makro.Type = MacroTypeEnum.GroupCollection
                        bl2.AddToMacro(makro)
                        bl2.SaveChanges()
                    End Using

                End If


                ' The default map closes all windows and adds each group's layers; a failing group
                ' is logged and the rest continue.
                If useDefaultMap Then
                    CloseAllWindow()
                    For Each g In Groups
                        Try
                            AddGroupToMap(g)

                        Catch ex As Exception
                            Fehler.Protocol.Write(ex)
                        End Try
                    Next
                End If

            End If

            ' Window titling happens only on the workspace path, after the windows have been
            ' rebuilt.
            DisableMainWindow()

        End If

        ' ConfigTablesBL receives the final Groups before its config tables and static labels are
        ' added.
        ConfigTablesBL.Groups = Groups
        ConfigTablesBL.AddMapInfoConfigTables()

        AddGmStaticLabel()

        ' The collection's ID and name are kept in user settings for the next start.
        Info.UserSettings.LastGroupCollectionId = GroupCollection.GroupCollectionID.ToString
        Info.UserSettings.LastGroupCollection = GroupCollection.Name

        bl.SetGroupCollectionLastOpened(GroupCollection.GroupCollectionID)

        Return True
    End Function

    ''' <summary>
    ''' A user group takes precedence over a user. When both are null, GroupCollection keeps its
    ''' current value.
    ''' </summary>
    Private Sub RefreshGroupCollection(name As String, usr As User, usrgrp As UserGroup, bl As ProjektManagementDataStoreBL)
        If usrgrp.IsNotNull Then
            GroupCollection = bl.GetGroupCollectionusergroup(name, usrgrp.UserGroupID)
        ElseIf usr.IsNotNull Then
            GroupCollection = bl.GetGroupCollection(name, usr.UserID)
        End If

    End Sub


End Class
