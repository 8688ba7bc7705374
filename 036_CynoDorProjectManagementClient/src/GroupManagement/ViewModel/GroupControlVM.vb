' Backs a group editing screen. Setting GroupVM drives the work: it moves the rename listener from
' the old group to the new one and makes sure the group's FilePath reference is loaded. It then
' refreshes three data sets in order: the override settings (after saving the previous ones), the
' authorization list (built on a BackgroundWorker), and the static labels (reloaded lazily on the
' next read). The ribbon and developer properties have no backing fields and read and write the
' group's metadata directly. The constructor wires the commands, whose CanExecute depends on
' selections and visibility flags. Two ByRef events let the view return the selected XML elements
' and learn of group renames.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.Contracts
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Windows
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports System.Linq.Expressions
Imports System.Xml.Linq
Namespace GroupManagement.ViewModel
    Partial Public Class GroupControlVM
        Inherits ViewModelBase

        ''' <summary>
        ''' Each command gets a CanExecute lambda that is evaluated on request. The edit and delete
        ''' setting commands follow the two visibility flags, remove-authorization follows the
        ''' authorization selection, and the static label commands need a selected label. Errors
        ''' during construction are shown through Message.Show instead of being thrown to the
        ''' caller.
        ''' </summary>
        Sub New()
            Try
                _AddAuthorizationCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() True, Sub() ExecuteAddAuthorizationCommand())
                _AddUserSettingsCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() True, Sub() ExecuteAddUserSettingsCommand())
                _EditUserSettingsCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() VisibleEditUserSetting, Sub() ExecuteEditUserSettingsCommand())
                _DeletedUserSettingCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() VisibleDeletedUserSetting, Sub() ExecuteDeleteUserSettingsCommand())
                _RemoveAuthorizationCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() VisibleAuthorizationCommand(), Sub() ExecuteRemoveAuthorizationCommand())
                _AddStaticLabelCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() True, Sub() ExecuteAddStaticLabelCommand())
                _DeleteStaticLabelCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() SelectedStaticLabelItem IsNot Nothing, Sub() ExecuteDeleteStaticLabelCommand())
                _MoveUpStaticLabelCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() SelectedStaticLabelItem IsNot Nothing, Sub() ExecuteMoveUpStaticLabelCommand())
                _MoveDownStaticLabelCommand = New ViewModelCommand(Of GroupControlVM)(Me, Function() SelectedStaticLabelItem IsNot Nothing, Sub() ExecuteMoveDownStaticLabelCommand())
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

#Region "Properties"

#Region "User"
        Private _user As User
        Public Property User As User
            Get
                Return _user
            End Get
            Set(value As User)
                _user = value
                RaisePropertyChanged(Function() User)
            End Set
        End Property
#End Region

        Private _visibleDeletedUserSetting As Boolean
        ''' <summary>
        ''' Nothing in this class assigns this flag. Its only effect here is as the CanExecute
        ''' result of DeletedUserSettingCommand.
        ''' </summary>
        Public Property VisibleDeletedUserSetting As Boolean
            Get
                Return _visibleDeletedUserSetting
            End Get
            Set(value As Boolean)
                _visibleDeletedUserSetting = value
                RaisePropertyChanged(Function() VisibleDeletedUserSetting)
            End Set
        End Property

        Private _visibleEditUserSetting As Boolean
        ''' <summary>
        ''' Serves as the CanExecute result of EditUserSettingsCommand, and is likewise never
        ''' assigned inside this class.
        ''' </summary>
        Public Property VisibleEditUserSetting As Boolean
            Get
                Return _visibleEditUserSetting
            End Get
            Set(value As Boolean)
                _visibleEditUserSetting = value
                RaisePropertyChanged(Function() VisibleEditUserSetting)
            End Set
        End Property

        Private _isReadonlyControl As Boolean
        ''' <summary>
        ''' Only stored and announced here, so any read-only behaviour comes from whatever binds to
        ''' it.
        ''' </summary>
        Public Property IsReadonlyControl As Boolean
            Get
                Return _isReadonlyControl
            End Get
            Set(value As Boolean)
                _isReadonlyControl = value
                RaisePropertyChanged(Function() IsReadonlyControl)
            End Set
        End Property

        Private _groupVM As GroupTreeViewItem
        ''' <summary>
        ''' This Property holds the Selected Group
        ''' </summary>
        ''' <remarks>GroupVM has information about the whole Group like Name and ID Parents</remarks>
        Public Property GroupVM As GroupTreeViewItem
            Get
                Return _groupVM
            End Get
            Set(value As GroupTreeViewItem)

                ' Reference comparison, so selecting the same item again skips the reload, the
                ' data refreshes and all notifications.
                If _groupVM IsNot value Then
                    'Unsheduled property change to _groupVM wenn Property Name Changed
                    If _groupVM.IsNotNull Then
                        ' Unhooking keeps a previously selected group's renames from still raising
                        ' NameChanged.
                        RemoveHandler _groupVM.PropertyChanged, AddressOf Group_PropertyChanged
                    End If

                    _groupVM = value
                    AddHandler _groupVM.PropertyChanged, AddressOf Group_PropertyChanged

                    ' When the FilePath reference is not loaded, the group is fetched again by ID
                    ' and the reference loaded on that copy. The copy then replaces the item's
                    ' Group, and the data store is disposed after this block.
                    If Not _groupVM.Group.FilePathReference.IsLoaded Then
                        Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                            Dim group As Group = projektManagementDataStoreBL.GetGroup(_groupVM.Group.GroupID)
                            group.FilePathReference.Load()
                            _groupVM.Group = group
                        End Using
                    End If

                    ' Order matters. Overrides come first so the previous group's settings are
                    ' saved before they are replaced. The authorization refresh only starts a
                    ' worker and returns before its data arrives. The static label refresh clears
                    ' the list so the next read loads labels for the new group.
                    RefreshGroupOverridesData()

                    RefreshAuthorizationData()
                    RefreshStaticLabelData()

                    ' The ribbon and developer properties are computed from group metadata without
                    ' fields of their own, so they must be announced here or bindings keep showing
                    ' the previous group's values.
                    RaisePropertyChanged(Function() GroupVM)
                    RaisePropertyChanged(Function() RibbonTabName)
                    RaisePropertyChanged(Function() RibbonTabIndex)
                    RaisePropertyChanged(Function() RibbonSearchBox)
                    RaisePropertyChanged(Function() DeveloperStaticLabel)
                    RaisePropertyChanged(Function() DeveloperTheme)
                    RaisePropertyChanged(Function() DeveloperStatistic)
                    RaisePropertyChanged(Function() DeveloperSearch)
                    RaisePropertyChanged(Function() DeveloperObjektgestaltung)
                End If
            End Set
        End Property


        ''' <summary>
        '''  This Property tells whether the UserControl is loaded.
        ''' </summary>
        ''' <value>Boolean</value>
        Public Property ViewIsLoaded As Boolean

#Region "Authorization"

        ''' <summary>
        ''' True exactly when an authorization item is selected. It is the CanExecute for
        ''' RemoveAuthorizationCommand.
        ''' </summary>
        Public Function VisibleAuthorizationCommand() As Boolean
            If SelectedAuthorizationTreeViewItem Is Nothing Then
                Return False
            End If
            Return True
        End Function

        Private _authorizationData As List(Of TreeViewItemViewModel)
        ''' <summary>
        ''' The completion handler replaces the whole list rather than editing it, so the
        ''' PropertyChanged raised in this setter is what refreshes the view.
        ''' </summary>
        Public Property AuthorizationData As List(Of TreeViewItemViewModel)
            Get
                Return _authorizationData
            End Get
            Set(value As List(Of TreeViewItemViewModel))
                _authorizationData = value
                RaisePropertyChanged(Function() AuthorizationData)
            End Set
        End Property

        Private _selectedAuthorizationTreeViewItem As TreeViewItemViewModel
        Public Property SelectedAuthorizationTreeViewItem As TreeViewItemViewModel
            Get
                Return _selectedAuthorizationTreeViewItem
            End Get
            Set(value As TreeViewItemViewModel)
                _selectedAuthorizationTreeViewItem = value
                RaisePropertyChanged(Function() SelectedAuthorizationTreeViewItem)
            End Set
        End Property

#End Region

#Region "Group Overrides"

        Private _overridesGroupApplicationSettings As OverridesGroupElementXml
        Public Property OverridesGroupApplicationSettings As OverridesGroupElementXml
            Get
                Return _overridesGroupApplicationSettings
            End Get
            Set(value As OverridesGroupElementXml)
                _overridesGroupApplicationSettings = value
                RaisePropertyChanged(Function() OverridesGroupApplicationSettings)
            End Set
        End Property

#End Region

#Region "Static Label"

        Private _staticLabelData As ObservableCollection(Of StaticLabel)
        ''' <summary>
        ''' Nothing marks the list as stale, and the first read rebuilds it through
        ''' GetStaticLabelData. That method returns an empty collection when no group is set. The
        ''' private setter is used to store Nothing, and the notification it raises makes bindings
        ''' read again, which triggers the reload.
        ''' </summary>
        Public Property StaticLabelData As ObservableCollection(Of StaticLabel)
            Get
                If _staticLabelData Is Nothing Then
                    _staticLabelData = GetStaticLabelData()
                End If
                Return _staticLabelData
            End Get
            Private Set(value As ObservableCollection(Of StaticLabel))
                _staticLabelData = value
                RaisePropertyChanged(Function() StaticLabelData)
            End Set
        End Property

        Private _selectedStaticLabelItem As StaticLabel
        Public Property SelectedStaticLabelItem As StaticLabel
            Get
                Return _selectedStaticLabelItem
            End Get
            Set(value As StaticLabel)
                _selectedStaticLabelItem = value
                RaisePropertyChanged(Function() SelectedStaticLabelItem)
            End Set
        End Property

#End Region

#Region "Tab"

        Public ReadOnly Property TabModuleVisible As Boolean
            Get
                ' Both tabs are hidden when the application alias is "quavovo".
                Return Not CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias.IsEqual("quavovo", True)
            End Get
        End Property

        Public ReadOnly Property TabManagerVisible As Boolean
            Get
                Return Not CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias.IsEqual("quavovo", True)
            End Get
        End Property
#End Region
        Private _Databases As List(Of DatabasePath)
        ''' <summary>
        ''' Loaded on first read and then cached for the life of this instance, so later changes in
        ''' the data store are not picked up.
        ''' </summary>
        Public ReadOnly Property Databases As List(Of DatabasePath)
            Get
                If _Databases.IsNull Then
                    _Databases = GetDatabases()
                End If
                Return _Databases
            End Get
        End Property
        Private Function GetDatabases() As List(Of DatabasePath)
            Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore

                ' Keeps only rows whose Type text is "2" or "3" and sorts them by Name. ToList
                ' runs the query while the data store is still open, before the Using block
                ' disposes it.
                Dim format = (From db In dataStore.DatabasePath
                              Where db.Type = 3.ToString OrElse db.Type = 2.ToString
                              Select db).OrderBy(Function(d) d.Name).ToList

                ' An extra entry with no name is put at index 0, ahead of the sorted rows. For
                ' example, rows B, A become [extra, A, B].
                format.Insert(0, New DatabasePath() With {.DatabasePathID = Guid.Empty})

                Return format
            End Using
        End Function
        Private _loadingItem As List(Of DatabasePath)
        ''' <summary>
        ''' A one-entry list holding only a name text, created once on first read and then returned
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property LoadingItem As List(Of DatabasePath)
            Get
                If _loadingItem Is Nothing Then
                    Dim loading = New List(Of DatabasePath) From {New DatabasePath() With {.Name = "wird geladen..."}}
                    _loadingItem = loading
                End If
                Return _loadingItem
            End Get
        End Property
        ''' <summary>
        ''' The getter yields Nothing when no group is selected, because of GroupVM?. The setter has
        ''' no such guard and needs GroupVM and its Group to be set.
        ''' </summary>
        Public Property RibbonTabName As String
            Get
                Return GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.RibbonTabText)
            End Get
            Set(value As String)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.RibbonTabText, value, Nothing)
                RaisePropertyChanged(Function() RibbonTabName)
            End Set
        End Property
        Public Property RibbonTabIndex As Integer
            Get
                Dim index As Integer = 0
                ' Parses the stored text. For example, "3" gives 3, while a missing, empty or
                ' non-numeric value gives 0. The same 0 results when GroupVM is Nothing, since
                ' TryParse receives Nothing.
                If Integer.TryParse(GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.RibbonTabIndex), index) Then
                    Return index
                Else
                    Return 0
                End If

            End Get
            Set(value As Integer)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.RibbonTabIndex, value, Nothing)
                RaisePropertyChanged(Function() RibbonTabIndex)
            End Set
        End Property
        Public Property RibbonSearchBox As String
            Get
                Return GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.RibbonGroupSearch)
            End Get
            Set(value As String)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.RibbonGroupSearch, value, Nothing)
                RaisePropertyChanged(Function() RibbonSearchBox)
            End Set
        End Property

#Region "Developer"
        ''' <summary>
        ''' Each developer flag defaults to True: a missing or unparsable value returns True, and
        ''' only a stored text that Boolean.TryParse reads as false, such as "False", turns it off.
        ''' Like the ribbon setters, the setter needs a selected group.
        ''' </summary>
        Public Property DeveloperObjektgestaltung As Boolean
            Get
                Dim b As Boolean = True
                If Boolean.TryParse(GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.DeveloperObjektgestaltung), b) Then
                    Return b
                Else
                    Return True
                End If
            End Get
            Set(value As Boolean)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.DeveloperObjektgestaltung, value, Nothing)
                RaisePropertyChanged(Function() DeveloperObjektgestaltung)
            End Set
        End Property
        ''' <summary>
        ''' Same True-by-default parsing as DeveloperObjektgestaltung, using the DeveloperSearch
        ''' metadata key.
        ''' </summary>
        Public Property DeveloperSearch As Boolean
            Get
                Dim b As Boolean = True
                If Boolean.TryParse(GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.DeveloperSearch), b) Then
                    Return b
                Else
                    Return True
                End If
            End Get
            Set(value As Boolean)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.DeveloperSearch, value, Nothing)
                RaisePropertyChanged(Function() DeveloperSearch)
            End Set
        End Property
        ''' <summary>
        ''' Same True-by-default parsing, using the DeveloperStatistic metadata key.
        ''' </summary>
        Public Property DeveloperStatistic As Boolean
            Get
                Dim b As Boolean = True
                If Boolean.TryParse(GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.DeveloperStatistic), b) Then
                    Return b
                Else
                    Return True
                End If
            End Get
            Set(value As Boolean)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.DeveloperStatistic, value, Nothing)
                RaisePropertyChanged(Function() DeveloperStatistic)
            End Set
        End Property
        ''' <summary>
        ''' Same True-by-default parsing, using the DeveloperTheme metadata key.
        ''' </summary>
        Public Property DeveloperTheme As Boolean
            Get
                Dim b As Boolean = True
                If Boolean.TryParse(GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.DeveloperTheme), b) Then
                    Return b
                Else
                    Return True
                End If
            End Get
            Set(value As Boolean)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.DeveloperTheme, value, Nothing)
                RaisePropertyChanged(Function() DeveloperTheme)
            End Set
        End Property
        ''' <summary>
        ''' Same True-by-default parsing, using the DeveloperStaticLabel metadata key.
        ''' </summary>
        Public Property DeveloperStaticLabel As Boolean
            Get
                Dim b As Boolean = True
                If Boolean.TryParse(GroupVM?.Group.GetGroupMetaDataValue(GroupMetaDataKey.DeveloperStaticLabel), b) Then
                    Return b
                Else
                    Return True
                End If
            End Get
            Set(value As Boolean)
                GroupVM.Group.SetGroupMetaDataValue(GroupMetaDataKey.DeveloperStaticLabel, value, Nothing)
                RaisePropertyChanged(Function() DeveloperStaticLabel)
            End Set
        End Property
#End Region

#End Region

#Region "Commands"

#Region "Public"
#Region "Authorization"
        ''' <summary>
        ''' These get-only properties are filled through their backing fields in the constructor and
        ''' never change afterwards.
        ''' </summary>
        Public ReadOnly Property AddAuthorizationCommand As ICommand
#End Region

#Region "User Settings"
        Public ReadOnly Property AddUserSettingsCommand As ICommand
        Public ReadOnly Property EditUserSettingsCommand As ICommand
        Public ReadOnly Property DeletedUserSettingCommand As ICommand
#End Region

#End Region

#Region "Private / Internal / Public"

#Region "Authorization"
        Public ReadOnly Property RemoveAuthorizationCommand As ICommand
#End Region

#Region "Static Label"
        ''' <summary>
        ''' The Command to add a new Static Label.
        ''' </summary>
        ''' <remarks>use in the model to add a new Static Label.</remarks>
        Public ReadOnly Property AddStaticLabelCommand As ICommand
        Public ReadOnly Property DeleteStaticLabelCommand As ICommand
        Public ReadOnly Property MoveUpStaticLabelCommand As ICommand
        Public ReadOnly Property MoveDownStaticLabelCommand As ICommand
#End Region

#End Region

#End Region

#Region "Methods"

#Region "Private / Internal / Public"

#Region "Static Label"
        ''' <summary>
        ''' Clearing instead of reloading defers the data-store query until something reads
        ''' StaticLabelData.
        ''' </summary>
        Private Sub RefreshStaticLabelData()
            Me.StaticLabelData = Nothing
        End Sub
        ''' <summary>
        ''' This method get a list of type of Static Label.
        ''' </summary>
        ''' <returns>ObservableCollection(Of Models.StaticLabel)</returns>
        Private Function GetStaticLabelData() As ObservableCollection(Of StaticLabel)
            ' A new collection is built on each reload, so labels from an earlier load are not
            ' reused.
            Dim result As New ObservableCollection(Of StaticLabel)

            ' Without a selected group the empty collection is returned and no data store is
            ' opened.
            If GroupVM.IsNotNull Then
                Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    For Each label In projektManagementDataStoreBL.GetStaticLabel(GroupVM.Group)
                        ' Subscribing each loaded label means any edit to a label's properties is
                        ' written straight to the data store by StaticLabelPropertyChanged.
                        AddHandler label.PropertyChanged, AddressOf StaticLabelPropertyChanged
                        result.Add(label)
                    Next
                End Using
            End If

            Return result
        End Function

        ''' <summary>
        ''' This method detects a PropertyChanged of a Static Label and then automatically saves it to the DataStore.
        ''' </summary>
        ''' <param name="sender">object</param>
        ''' <param name="e">PropertyChangedEventArgs</param>
        ''' <remarks>A Static Label that is not unchanged is saved directly to the DataStore</remarks>
        Private Sub StaticLabelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' The cast holds because only labels loaded in GetStaticLabelData are subscribed.
            ' Labels still Unchanged are skipped, so a notification without a real modification
            ' causes no save. Each qualifying change opens its own data store and saves only that
            ' label.
            Dim label As StaticLabel = CType(sender, StaticLabel)
            If Not label.EntityState = EntityState.Unchanged Then
                Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    projektManagementDataStoreBL.SaveStaticLabel(label, True)
                End Using
            End If
        End Sub
#End Region

#Region "Authorization"
        Private _authorizationWorker As BackgroundWorker
        ''' <summary>
        ''' Every call starts a new worker and records it as the latest. Workers started earlier
        ''' keep running, but their results are discarded in the completion handler. The group is
        ''' passed as the argument, so the work uses the group as it was when the refresh started
        ''' instead of reading GroupVM from the background thread.
        ''' </summary>
        Public Sub RefreshAuthorizationData()

            Dim worker = New BackgroundWorker
            _authorizationWorker = worker
            AddHandler worker.DoWork, AddressOf WorkerRefreshAuthorizationData
            AddHandler worker.RunWorkerCompleted, AddressOf WorkerRefreshAuthorizationDataCompleted
            worker.RunWorkerAsync(GroupVM?.Group)

        End Sub
        Private Sub WorkerRefreshAuthorizationData(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

                ' The group is fetched again by ID through a data store owned by this background
                ' thread, and its user and user-group links are loaded before they are enumerated.
                Dim group As Group = projektManagementDataStoreBL.GetGroup(DirectCast(e.Argument, Group).GroupID)
                group.GroupUser.LazyLoad()
                group.GroupUserGroup.LazyLoad()

                Dim authorization As New List(Of TreeViewItemViewModel)

                ' User groups are listed first, sorted by group name, followed by users sorted by
                ' user name. For example, groups B, A and users D, C give A, B, C, D. The name
                ' helpers load each reference while sorting.
                For Each gl In (From g In group.GroupUserGroup Order By GroupUserName(g)).ToList
                    authorization.Add(New GroupUserGroupRightsTreeViewItem() With {.UserGroup = gl.UserGroup, .GroupUserGroup = gl, .Group = group})
                Next

                For Each gl In (From g In group.GroupUser Order By UserName(g)).ToList
                    authorization.Add(New GroupUserRightsTreeViewItem() With {.User = gl.User, .GroupUser = gl})
                Next

                e.Result = authorization
            End Using
        End Sub
        ''' <summary>
        ''' Loads the UserGroup reference before reading Name, so the sort key is available even
        ''' when the link came back without it.
        ''' </summary>
        Private Function GroupUserName(t As GroupUserGroup) As String
            t.UserGroupReference.LazyLoad()
            Return t.UserGroup.Name
        End Function
        ''' <summary>
        ''' Same as GroupUserName, but for the link's User.
        ''' </summary>
        Private Function UserName(t As GroupUser) As String
            t.UserReference.LazyLoad()
            Return t.User.Name
        End Function
        Private Sub WorkerRefreshAuthorizationDataCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            ' Only the most recently started worker may set the data.
            If sender IsNot _authorizationWorker Then Exit Sub
            Try
                ' RunWorkerCompleted is raised on the UI thread when the worker was started there.
                ' If DoWork threw, reading e.Result rethrows; the error is logged and the
                ' AuthorizationData is cleared.
                AuthorizationData = DirectCast(e.Result, List(Of TreeViewItemViewModel))
            Catch ex As Exception
                Protocol.Write(ex)
                AuthorizationData = New List(Of TreeViewItemViewModel)
            End Try
        End Sub
#End Region

#Region "Group Overrides"
        ''' <summary>
        ''' Any pending changes to the current settings are saved first, before they are replaced.
        ''' On the first call the property is Nothing, so the save is skipped. The group's override
        ''' XML is then read and wrapped together with GroupVM.
        ''' </summary>
        Private Sub RefreshGroupOverridesData()
            SaveOverridesGroupApplicationSettings()
            Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Dim myElement As XElement = projektManagementDataStoreBL.GetGroupOverridesSettings(GroupVM.Group.GroupID)
                OverridesGroupApplicationSettings = New OverridesGroupElementXml(myElement, GroupVM)
            End Using
        End Sub
#End Region

#End Region

#Region "Private"

#Region "Authorization"
        ''' <summary>
        ''' Takes the selected user or user group off the group and reloads the authorization list.
        ''' </summary>
        Private Sub ExecuteRemoveAuthorizationCommand()
            Try
                Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
                    ' Both casts are attempted because the list mixes user items and user-group
                    ' items. Any other selection returns before SaveChanges and before the
                    ' refresh.
                    Dim userItem = TryCast(SelectedAuthorizationTreeViewItem, GroupUserRightsTreeViewItem)
                    Dim userGroupItem = TryCast(SelectedAuthorizationTreeViewItem, GroupUserGroupRightsTreeViewItem)
                    If userItem IsNot Nothing Then
                        Dim id = userItem.GroupUser.GroupUserID
                        ' The row is fetched again by ID in this store because DeleteObject works
                        ' on objects tracked by the same context. First throws if the row no
                        ' longer exists, and that error is shown by the Catch.
                        store.DeleteObject(store.GroupUser.First(Function(gu) gu.GroupUserID = id))
                    ElseIf userGroupItem IsNot Nothing Then
                        Dim id = userGroupItem.GroupUserGroup.GroupUserGroupID
                        store.DeleteObject(store.GroupUserGroup.First(Function(gug) gug.GroupUserGroupID = id))
                    Else
                        Return
                    End If
                    store.SaveChanges()
                End Using
                RefreshAuthorizationData()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteAddAuthorizationCommand()
            Try
                ' The dialog is modal. The authorization list is reloaded after it closes,
                ' whatever the outcome.
                Dim authWindow As New AssignmentWindow(New AssignUserOrUserGroupToDataGroupVM(Me.GroupVM))
                If authWindow.IsNull Then Exit Sub
                ' When the view model has an Owner, the window containing it becomes the dialog's
                ' owner.
                If Not Me.Owner Is Nothing Then
                    authWindow.Owner = Window.GetWindow(Owner)
                End If
                authWindow.ShowDialog()

                RefreshAuthorizationData()

            Catch ex As Exception
                Message.Show(ex)


            End Try
        End Sub
#End Region

#Region "User Settings"
        ''' <summary>
        ''' The new element is saved at once. The property is announced by name so bindings re-read
        ''' the same settings object.
        ''' </summary>
        Private Sub ExecuteAddUserSettingsCommand()
            Try
                OverridesGroupApplicationSettings.AddElement()
                OverridesGroupApplicationSettings.SaveElement()
                RaisePropertyChanged("OverridesGroupApplicationSettings")
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteEditUserSettingsCommand()
            Try
                Dim selectedCollection As IList = Nothing
                ' The handler of SelectedXElements fills selectedCollection through its ByRef
                ' parameter. The code then requires a list to come back.
                RaiseEvent SelectedXElements(selectedCollection)
                ' Editing and saving happen only when at least one element is selected. Otherwise
                ' a message box is shown.
                If selectedCollection.Count > 0 Then
                    OverridesGroupApplicationSettings.EditElement(selectedCollection)
                    OverridesGroupApplicationSettings.SaveElement()
                    RaisePropertyChanged("OverridesGroupApplicationSettings")
                Else
                    MsgBox("Kein Setting selektiert zum editiern")
                End If

            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Public Sub ExecuteDeleteUserSettingsCommand()
            Try
                Dim selectedCollection As IList = Nothing
                ' Uses the same ByRef event to get the view's current selection.
                RaiseEvent SelectedXElements(selectedCollection)

                'Remove Elements
                While selectedCollection.Count > 0
                    ' Only index 0 is ever removed from its XML parent. The loop therefore ends
                    ' only if each removal also shrinks selectedCollection.
                    DirectCast(selectedCollection(0), XElement).Remove()
                End While

                'UpdateTree
                Me.RefreshGroupOverridesData()

            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

#End Region

#Region "Static Label"

        ''' <summary>
        ''' This Execute method creates a new Static Label.
        ''' </summary>
        ''' <remarks>use to create a new Static Label.</remarks>
        Private Sub ExecuteAddStaticLabelCommand()
            Try
                Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    ' The new label belongs to the current group and starts with empty texts and
                    ' the value 1. It is saved immediately.
                    Dim newLabel As StaticLabel = projektManagementDataStoreBL.CreateStaticLabel(GroupVM.Group, "", "", 1, "", True)
                    projektManagementDataStoreBL.AddStaticLabel(newLabel)
                    projektManagementDataStoreBL.SaveChanges()
                End Using
                ' Reloading makes the new label appear and attaches the auto-save handler to it.
                RefreshStaticLabelData()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' This Execute method deletes a Static Label.
        ''' </summary>
        ''' <remarks>use to delete a Static Label.</remarks>
        Private Sub ExecuteDeleteStaticLabelCommand()
            Try
                Using projektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    ' CanExecute guarantees a selected label here. The collection is reloaded
                    ' afterwards so the deleted label disappears.
                    projektManagementDataStoreBL.DeleteStaticLabel(SelectedStaticLabelItem)
                    projektManagementDataStoreBL.SaveChanges()
                End Using
                RefreshStaticLabelData()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteMoveUpStaticLabelCommand()
            Try
                Helper.ShowNotImplementedException()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteMoveDownStaticLabelCommand()
            Try
                Helper.ShowNotImplementedException()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

#End Region

#End Region

#End Region

#Region "Events"

        ''' <summary>
        ''' Because the parameter is ByRef, a handler can assign the list the caller receives. If no
        ''' handler is attached, the caller's variable stays Nothing.
        ''' </summary>
        Public Event SelectedXElements(ByRef elements As IList)
        ''' <summary>
        ''' Does nothing until override settings have been loaded. It is also called at the start of
        ''' each RefreshGroupOverridesData.
        ''' </summary>
        Public Sub SaveOverridesGroupApplicationSettings()
            If Me.OverridesGroupApplicationSettings Is Nothing Then Exit Sub
            Me.OverridesGroupApplicationSettings.SaveElement()
        End Sub

        Private Sub Group_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Only "Name" changes are forwarded, passing the group item that raised the change.
            ' All other property changes of the group are ignored.
            If e.PropertyName = "Name" Then RaiseEvent NameChanged(TryCast(sender, GroupTreeViewItem))
        End Sub

        Public Event NameChanged(ByRef item As GroupTreeViewItem)
#End Region
    End Class
End Namespace
