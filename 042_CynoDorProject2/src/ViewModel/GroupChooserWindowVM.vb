' Backs a window where the user ticks groups in a tree and confirms with OK to change which groups
' are loaded. Assigning GroupsLoaded rebuilds the tree through RefreshGroupData. Groups that are
' already loaded are ticked, or, if none are loaded, the groups saved earlier by
' SaveCurrentGroupStatus are ticked. ExecuteOkCommand unloads groups that were unticked, rejects
' groups whose table display names clash, loads the rest through ManagementBL and saves the
' selection. It then assigns GroupsLoaded, which rebuilds the tree again. RecentlyAddedGroupIds
' holds the ids that were newly loaded by the last OK.
Imports System.Windows.Input
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.Fehler
Imports CynoDor.Shared.Extensions
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Commands

Namespace ViewModel
    Public Class GroupChooserWindowVM
        Inherits ViewModelBase

#Region "Public Constructors"
        Public Sub New(dataGis As IGisData, licenseLogManager As LicenseLogManager)
            Me.DataGis = dataGis
            Me.LicenseLogManager = licenseLogManager
        End Sub
#End Region

#Region "Private Properties"
        Private Property LicenseLogManager As LicenseLogManager
#End Region

#Region "Public Properties"
        Public Property MainItems As List(Of BaseGroupTreeViewItem)
        Private Property GroupItems As List(Of GroupTreeViewItem)

        Private _RecentlyAddedGroupIds As List(Of Guid)
        ''' <summary>
        ''' Created on first access, so callers never get Nothing. Each OK run clears it and refills
        ''' it with only that run's newly loaded group ids.
        ''' </summary>
        Public ReadOnly Property RecentlyAddedGroupIds As List(Of Guid)
            Get
                If _RecentlyAddedGroupIds Is Nothing Then _RecentlyAddedGroupIds = New List(Of Guid)
                Return _RecentlyAddedGroupIds
            End Get
        End Property

        ''' <summary>
        ''' Read from Globals on every access rather than cached, so it always reflects the current
        ''' application user.
        ''' </summary>
        Private ReadOnly Property User As User
            Get
                Return Globals.AppInfo.User
            End Get
        End Property

        Private _groupsLoaded As List(Of Group)
        ''' <summary>
        ''' The setter rebuilds the whole tree, including when ExecuteOkCommand assigns its result
        ''' at the end.
        ''' </summary>
        Public Property GroupsLoaded As List(Of Group)
            Get
                Return _groupsLoaded
            End Get
            Set
                _groupsLoaded = Value
                RefreshGroupData()
            End Set
        End Property

        Private Property DataGis As IGisData

        Private _isChecked As Boolean?
        Public Property IsChecked As Boolean?
            Get
                Return _isChecked
            End Get
            Set
                ' Assigning Nothing keeps the previous value but still raises the change
                ' notification.
                If Value IsNot Nothing Then
                    _isChecked = Value
                End If
                RaisePropertyChanged("IsChecked")
            End Set
        End Property


        Private _imgeSource As String
        Public Property ImgeSource As String
            Get
                Return _imgeSource
            End Get
            Set
                ' Same rule as IsChecked: Nothing is ignored, yet the notification is still
                ' raised.
                If Value IsNot Nothing Then
                    _imgeSource = Value
                End If
                RaisePropertyChanged("ImgeSource")
            End Set
        End Property

#End Region

#Region "Commands"
        Private _okCommand As ICommand
        Public ReadOnly Property OkCommand As ICommand
            Get
                If _okCommand Is Nothing Then
                    ' CanExecute always returns True, so OK is never disabled.
                    _okCommand = New ViewModelCommand(Of GroupChooserWindowVM)(Me, Function(obj) True, AddressOf ExecuteOkCommand)
                End If
                Return _okCommand
            End Get
        End Property

#End Region

#Region "Public Methods"

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' MainItems is rebuilt for the current user first, because the ticking below works on
        ''' GroupItems as it stands after GetItemsForUser.
        ''' </summary>
        Private Sub RefreshGroupData()
            Using groupTreeHelper As New GroupTreeHelper(Globals.Info.ProjektManagementDataStore)
                MainItems = groupTreeHelper.GetItemsForUser(User, GroupItems).ToList
                RaisePropertyChanged("MainItems")

                ' Loaded groups take precedence, and the saved status is only used when nothing is
                ' loaded. In both branches only the direct parent of a ticked item is expanded,
                ' not higher ancestors.
                If GroupsLoaded.IsNotEmpty() Then
                    Dim itemsLoadedKvp = (From g In GroupItems
                                          Join gc In GroupsLoaded
                                            On g.Group.GroupID Equals gc.GroupID
                                          Select g).ToList()
                    For Each item In itemsLoadedKvp
                        item.IsChecked = True
                        If item.Parent IsNot Nothing Then
                            item.Parent.IsExpanded = True
                        End If
                    Next
                Else
                    Dim lastGroupIds As List(Of Guid) = GetLastGroupStatus()
                    Dim itemsKvp = (From g In GroupItems
                                    Join id In lastGroupIds
                                       On g.Group.GroupID Equals id
                                    Select g).ToList()

                    For Each item In itemsKvp
                        item.IsChecked = True
                        If item.Parent IsNot Nothing Then
                            item.Parent.IsExpanded = True
                        End If
                    Next
                End If

            End Using

        End Sub

        ''' <summary>
        ''' Drops groups whose id is already loaded and keeps the order of loadGroups. For example,
        ''' loadGroups A, B, C with B already loaded returns A, C.
        ''' </summary>
        Private Function GetLoadingGroups(loadGroups As List(Of Group)) As List(Of Group)
            If GroupsLoaded.IsNotEmpty Then
                Dim idsToLoad = loadGroups.Select(Function(g) g.GroupID).Except(GroupsLoaded.Select(Function(g) g.GroupID)).ToList
                Dim groupToLoad = (From g In loadGroups
                                   Join g1 In idsToLoad
                                        On g.GroupID Equals g1
                                   Select g).ToList
                Return groupToLoad
            Else
                Return loadGroups
            End If

        End Function

        ''' <summary>
        ''' The order is fixed: unload, close temp tables, collect ticked groups, save status,
        ''' release license entries, find conflicts, load, refresh, then publish the new
        ''' GroupsLoaded.
        ''' </summary>
        Private Sub ExecuteOkCommand()
            Try
                Dim managementBL = New ManagementBL(GroupsLoaded)

                Dim applicationList = New List(Of String)
                Dim tablesConflicting = New List(Of Table)
                Dim groupsConf = New List(Of Group)
                Dim loadingGroups = New List(Of Group)
                Dim groupsBefore = String.Empty
                Dim messageText = String.Empty

                If GroupsLoaded.IsNotEmpty() Then
                    ' Only loaded groups whose tree item is unticked are unloaded. A loaded group
                    ' with no matching tree item stays loaded.
                    Dim groupsToUnloadDB = (From g In GroupsLoaded
                                            Join g1 In GroupItems
                                              On g.GroupID Equals g1.Group.GroupID
                                            Where Not g1.IsChecked
                                            Select g).ToList

                    If groupsToUnloadDB IsNot Nothing Then
                        ' Application names are read before UnloadGroups runs, and they are used
                        ' later to remove license log entries.
                        applicationList = (From g In groupsToUnloadDB
                                           Where Not String.IsNullOrEmpty(g.GetApplicationName(User))
                                           Select g.GetApplicationName(User)).ToList
                    End If
                    managementBL.UnloadGroups(groupsToUnloadDB)
                End If
                MapBasicEntryPoints.CloseTempTables(False)
                RecentlyAddedGroupIds.Clear()

                Dim groupsToLoad As List(Of Group)
                Using groupTreeHelper As New GroupTreeHelper(Globals.Info.ProjektManagementDataStore)
                    Dim groupsViewSelected = (From g In GroupItems
                                              Where g.IsChecked).ToList
                    groupsToLoad = groupTreeHelper.GetSortedGroupsOf(groupsViewSelected)
                End Using

                ' Saves the full ticked selection before conflicting groups are removed. It is
                ' saved again below only if LoadGroup itself drops groups.
                SaveCurrentGroupStatus(groupsToLoad)

                ' Every application of an unloaded group has its license entry removed, except
                ' entries equal to "ALKIS".
                For Each app In applicationList.Where(Function(a) Not a.IsEqual("ALKIS", True)).Select(Function(a) a)
                    LicenseLogManager.Remove(app)
                Next

                If GroupsLoaded IsNot Nothing Then
                    ' Keeps only the selected groups whose id is not already in GroupsLoaded, so
                    ' only these are checked for name clashes.
                    Dim isGroupLoaded = (From g In groupsToLoad
                                         Select New With {g, .mCount = (From t In GroupsLoaded
                                                                        Where t.GroupID = g.GroupID).Count}).Where(Function(l) l.mCount = 0)

                    loadingGroups.AddRange(isGroupLoaded.Select(Function(l) l.g))
                Else
                    loadingGroups = groupsToLoad
                End If

                Dim mapLayoutList = New Dictionary(Of String, Boolean)

                ' Each group is fetched again from the data store by id, and its tables are lazily
                ' loaded before they are inspected.
                For Each itemGroup In loadingGroups.Select(Function(gr) Globals.Info.ProjektManagementDataStoreBL.GetGroup(gr.GroupID))
                    itemGroup.Table.LazyLoad
                    Dim claimedNames = New List(Of String)
                    ' Only tables with OpenInMi take part. A table conflicts if ManagementBL
                    ' reports it, or if an earlier group in this pass already claimed its display
                    ' name. For example, if group X claims "Roads", then group Y's "Roads" marks Y
                    ' as conflicting.
                    For Each tbl In itemGroup.Table.Where(Function(t) t.OpenInMi)
                        If managementBL.CheckTableIsInConflictingState(tbl) Then
                            tablesConflicting.Add(tbl)
                            groupsConf.AddUnique(itemGroup, False)
                        Else
                            If mapLayoutList.ContainsKey(tbl.DisplayName) = True AndAlso mapLayoutList(tbl.DisplayName) = True Then
                                tablesConflicting.Add(tbl)
                                groupsConf.AddUnique(itemGroup, False)
                            Else
                                mapLayoutList.Add(tbl.DisplayName, tbl.OpenInMi)
                                claimedNames.Add(tbl.DisplayName)
                            End If
                        End If
                    Next
                    ' A conflicting group gives back the names it claimed, so later groups may
                    ' still use them.
                    If groupsConf.Contains(itemGroup) Then claimedNames.ForEach(Sub(n) mapLayoutList.Remove(n))
                Next

                Dim tablesToRemove = New List(Of String)
                ' Each conflicting group is removed from groupsToLoad. tablesToRemove receives the
                ' group name followed by its clashing table names, indented by six spaces.
                For Each g In groupsConf
                    groupsToLoad.Remove(groupsToLoad.Find(Function(l) l.GroupID = g.GroupID))
                    ' The message uses singular text for one conflicting group. With several
                    ' groups, the group names are collected into groupsBefore and appended.
                    If groupsConf.Count = 1 Then
                        messageText = $"Die folgende Gruppe {g.Name.Highlight()} konnte nicht göffnet werden, da bereits eine/mehrere Tabelle(n) mit gleichem Namen geöffnet sind." & Environment.NewLine
                    Else
                        messageText = "Die Folgende Gruppen konnten nicht göffnet werden, da bereits eine/mehrere Tabelle(n) mit gleichem Namen geöffnet sind." & Environment.NewLine
                        If groupsConf.Count() > 1 Then
                            groupsBefore = groupsBefore & ", " & g.Name
                        End If
                    End If
                    tablesToRemove.Add(g.Name)
                    ' Intersects all conflicting display names with this group's table names, so a
                    ' name that clashed in another group is also listed here if this group has it.
                    Dim publishedTables = tablesConflicting.Select(Function(tbl) tbl.DisplayName).Intersect(From t In g.Table
                                                                                                             Select t.DisplayName)
                    tablesToRemove.AddRange(From tc In publishedTables Select "      " & tc.ToString)
                    If Not String.IsNullOrEmpty(groupsBefore) Then
                        messageText = messageText & groupsBefore.Substring(1, Len(groupsBefore) - 1, "")
                    End If
                Next

                ' LoadGroup receives only the groups that are not already loaded. The groups it
                ' returns are dropped from groupsToLoad.
                Dim removedGroupList = managementBL.LoadGroup(GetLoadingGroups(groupsToLoad), True)

                For Each g In removedGroupList
                    groupsToLoad.Remove(g)
                Next

                If removedGroupList.Count > 0 Then
                    SaveCurrentGroupStatus(groupsToLoad)
                End If

                If groupsConf.Count > 0 Then
                    ' The conflict details are shown only after the remaining groups have been
                    ' loaded.
                    Client.Helper.ShowMessageDetails("CynoDor", messageText, tablesToRemove, "")
                End If

                If groupsToLoad IsNot Nothing Then
                    ' RefreshGroups gets every remaining selected group, including groups that
                    ' were already loaded.
                    managementBL.RefreshGroups(groupsToLoad)
                End If

                If GroupsLoaded IsNot Nothing Then
                    ' Records a group as recently added only if it was not loaded before this run.
                    ' When nothing was loaded, every remaining group counts as recently added.
                    For Each item In groupsToLoad
                        Dim tblCount = (From g2 In GroupsLoaded Where g2.GroupID = item.GroupID).Count
                        If tblCount = 0 Then
                            RecentlyAddedGroupIds.Add(item.GroupID)
                        End If
                    Next
                Else
                    RecentlyAddedGroupIds.AddRange(groupsToLoad.Select(Function(g) g.GroupID))
                End If

                ' Triggers RefreshGroupData, which re-ticks the tree from the final result.
                GroupsLoaded = groupsToLoad
            Catch ex As Exception
                ' If an exception is thrown before the assignment above, GroupsLoaded and the tree
                ' keep their previous state.
                Message.Show(ex)
            Finally
                ' Runs even after an error, so map redraw is switched back on in every case.
                Globals.Info.AppGis.Execute("Set Map Redraw On", False)
            End Try
        End Sub

        Private Sub SaveCurrentGroupStatus(groupList As IEnumerable(Of Group))
            ' The ids are stored as one semicolon-separated string for the current user under
            ' LastOpenGroup.
            Dim lastIds = groupList.Select(Function(g) g.GroupID).ToList.Join(";")
            UserAppDataBL.AddUpdateUserAppData(User, ApplicationNameKey.CynoDor, UserAppDataKey.LastOpenGroup, lastIds)
        End Sub

        Private Function GetLastGroupStatus() As List(Of Guid)
            Dim lastIds = UserAppDataBL.GetUserAppData(User, UserAppDataKey.LastOpenGroup, ApplicationNameKey.CynoDor).FirstOrDefault

            If lastIds.IsNotEmpty() Then
                ' Splits on ';' and skips empty pieces and duplicates. A piece that is not a valid
                ' Guid makes the Guid constructor throw.
                Return (From v In lastIds.Split(";"c).Distinct Where Not String.IsNullOrEmpty(v) Select g = New Guid(v)).ToList
            Else
                Return New List(Of Guid)
            End If
        End Function
#End Region

    End Class
End Namespace
