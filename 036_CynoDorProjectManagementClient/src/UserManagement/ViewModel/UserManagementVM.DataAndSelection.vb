' Loads and exposes the data shown for whichever user or user group is selected in the tree.
' Setting SelectedTreeViewItem is the entry point: it updates the user-only UI flags, tracks the
' selected user, and then starts four refreshes in an order that depends on SelectedTabItem. The
' group-collection and authorization refreshes each run on a BackgroundWorker. Their DoWork
' handler reads SelectedTreeViewItem, queries the data store and puts either a list or the caught
' exception into e.Result. The completed handler then either shows the exception through
' Message.Show or assigns the list to a property that raises a change notification for the bound
' views.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Client.UserManagement.[View]
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.Contracts

Namespace UserManagement.ViewModel

Partial Public Class UserManagementVM
    Inherits ViewModelBase
    Implements IDropTarget

    ''' <summary>
    ''' The group-collection selection is cleared before the load starts, so no stale selection from
    ''' the previous tree item remains. The completed handler runs on the thread that started the
    ''' worker when that thread has a synchronization context, such as the WPF dispatcher.
    ''' </summary>
    Public Sub RefreshGroupCollectionData()
        SelectedGroupCollectionItem = Nothing

        Dim worker As New BackgroundWorker()
        AddHandler worker.DoWork, AddressOf WorkerRefreshGroupCollectionData
        AddHandler worker.RunWorkerCompleted, AddressOf WorkerRefreshGroupCollectionDataCompleted
        worker.RunWorkerAsync()
    End Sub

    Private Property GroupCollectionMainItems As List(Of BaseTreeViewItem)
    Private Property GroupCollectionSubMainItems As List(Of BaseGroupTreeViewItem)

    ''' <summary>
    ''' Runs on the worker thread. A user selection yields the user's own group collections sorted
    ''' by name, followed by one collection per user group the user belongs to. A user-group
    ''' selection yields all of that group's collections. Any other selection, including Nothing,
    ''' leaves e.Result at its default of Nothing, which the completed handler then assigns and so
    ''' clears the list. Exceptions go into e.Result instead of being rethrown.
    ''' </summary>
    Private Sub WorkerRefreshGroupCollectionData(sender As Object, e As DoWorkEventArgs)
        Try
            ' Using disposes the data store object when the block ends, also when an exception
            ' leaves it.
            Using dsBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

                ' The main list is local to each run, so a second refresh cannot touch the first
                ' one's items.
                Dim mainItems As New List(Of BaseTreeViewItem)
                GroupCollectionSubMainItems = New List(Of BaseGroupTreeViewItem)

                If Not SelectedTreeViewItem Is Nothing AndAlso TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                    ' user gruppen
                    Dim currentUser As User = (TryCast(SelectedTreeViewItem, UserTreeViewItem)).User

                    ' Called with the user and Nothing for the group; the per-group loop below
                    ' makes the opposite call, with Nothing for the user.
                    Dim groupCollsFromUser As List(Of GroupCollection) = dsBL.GetGroupCollections(currentUser, Nothing)
                    Dim groupCollectionTreeViewItems As List(Of GroupCollectionTreeViewItem) = (From gc As GroupCollection In groupCollsFromUser.OrderBy(Of String)(Function(gc As GroupCollection) gc.Name)
                                                                                                Select New GroupCollectionTreeViewItem(gc)).ToList()

                    Dim userGroups As IEnumerable(Of UserGroup) = dsBL.GetUserInUserGroup(currentUser.UserID)
                    For Each currentGroup As UserGroup In userGroups
                        Dim groupCollsFromGroup As List(Of GroupCollection) = dsBL.GetGroupCollections(Nothing, currentGroup)
                        ' Sorting and then taking FirstOrDefault keeps only the collection whose
                        ' name sorts first. For example, a group holding "B" and "A" contributes
                        ' only "A". A group with no collections yields Nothing and contributes no
                        ' entry.
                        Dim firstGroupCollectionItem As GroupCollectionUserGroupTreeViewItem = (From gc As GroupCollection In groupCollsFromGroup.OrderBy(Of String)(Function(gc As GroupCollection) gc.Name)
                                                                                                Select New GroupCollectionUserGroupTreeViewItem(gc, currentGroup)).FirstOrDefault()

                        If Not firstGroupCollectionItem Is Nothing Then
                            mainItems.Add(firstGroupCollectionItem)
                        End If
                    Next

                    Dim lstUserGroupData As ObservableCollection(Of BaseTreeViewItem) = New ObservableCollection(Of BaseTreeViewItem)
                    ' The order of the two AddRangeUnique calls sets the list order: collections
                    ' found directly for the user come first, then the group-derived ones.
                    lstUserGroupData.AddRangeUnique(groupCollectionTreeViewItems.Cast(Of BaseTreeViewItem))
                    lstUserGroupData.AddRangeUnique(mainItems.Cast(Of BaseTreeViewItem))

                    e.Result = lstUserGroupData

                ElseIf Not SelectedTreeViewItem Is Nothing AndAlso TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                    ' user gruppen
                    Dim selectedUsergroup As UserGroup = (TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)).UserGroup

                    Dim groupCollsFromGroup As List(Of GroupCollection) = dsBL.GetGroupCollections(Nothing, selectedUsergroup)
                    ' The DirectCast is an upcast, so the items keep the user-group subtype while
                    ' the list matches the base-typed declaration.
                    Dim groupCollectionUserGroupTreeViewItems As List(Of GroupCollectionTreeViewItem) = (From gc As GroupCollection In groupCollsFromGroup.OrderBy(Of String)(Function(gc As GroupCollection) gc.Name)
                                                                                                         Select DirectCast(New GroupCollectionUserGroupTreeViewItem(gc, selectedUsergroup), GroupCollectionTreeViewItem)).ToList()

                    Dim lstUserGroupData As ObservableCollection(Of BaseTreeViewItem) = New ObservableCollection(Of BaseTreeViewItem)
                    lstUserGroupData.AddRangeUnique(groupCollectionUserGroupTreeViewItems.Cast(Of BaseTreeViewItem))

                    e.Result = lstUserGroupData

                End If
            End Using

        Catch ex As Exception
            ' The exception is returned as the result, so the completed handler can tell failure
            ' from data by the type of e.Result.
            e.Result = ex
        End Try
    End Sub


    ''' <summary>
    ''' Exit Try skips the assignment, so a failed load leaves the previous UserGroupCollectionData
    ''' in place. The outer Catch also reports an exception thrown while assigning the Object result
    ''' to the typed property.
    ''' </summary>
    Private Sub WorkerRefreshGroupCollectionDataCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            If TypeOf e.Result Is Exception Then
                Message.Show(DirectCast(e.Result, Exception))
                Exit Try
            End If

            UserGroupCollectionData = e.Result

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the group-collection refresh, this clears no selection before loading.
    ''' </summary>
    Public Sub RefreshUserGroupAuthorizationData()
        Dim worker As New BackgroundWorker()
        AddHandler worker.DoWork, AddressOf WorkerRefreshUserGroupAuthorizationData
        AddHandler worker.RunWorkerCompleted, AddressOf WorkerRefreshUserGroupAuthorizationDataFertig
        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' A user selection asks the helper for items reached through the user and that user's groups.
    ''' A user-group selection asks only for that group's items. Otherwise e.Result stays Nothing.
    ''' The helper is disposed when the Using block ends.
    ''' </summary>
    Private Sub WorkerRefreshUserGroupAuthorizationData(sender As Object, e As DoWorkEventArgs)
        Try
            Using treeHelper As GroupTreeHelper = New GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)
                Dim selectedUserItem As UserTreeViewItem = TryCast(SelectedTreeViewItem, UserTreeViewItem)
                If selectedUserItem.IsNotNull() Then
                    e.Result = treeHelper.GetItemsByUserAndUsergroups(selectedUserItem.User)
                Else
                    Dim selectedUsergroupItem As UserGroupTreeViewItem = TryCast(SelectedTreeViewItem, UserGroupTreeViewItem)
                    If selectedUsergroupItem.IsNotNull() Then
                        e.Result = treeHelper.GetItemsByUsergroups(selectedUsergroupItem.UserGroup)
                    End If
                End If
            End Using
        Catch ex As Exception
            e.Result = ex
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try here. A result of Nothing passes through CType as Nothing, and the property
    ''' setter skips sorting for it.
    ''' </summary>
    Private Sub WorkerRefreshUserGroupAuthorizationDataFertig(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim exp As Exception = TryCast(e.Result, Exception)
        If exp.IsNotNull() Then
            Message.Show(exp)
        Else
            UserGroupAuthorizationData = CType(e.Result, List(Of BaseGroupTreeViewItem))
        End If
    End Sub

    Public Property ViewIsLoaded As Boolean
        Get
            Return _viewIsLoaded
        End Get
        Set(value As Boolean)
            _viewIsLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' The default collection view is recomputed on every set, so _userDataView always belongs to
    ''' the current collection, or is Nothing when the collection is Nothing. LetterNavigator
    ''' receives the same collection instance.
    ''' </summary>
    Public Property UserData As ObservableCollection(Of TreeViewItemViewModel)
        Get
            Return _userData
        End Get
        Set(value As ObservableCollection(Of TreeViewItemViewModel))
            _userData = value
            If _userData.IsNull() Then
                _userDataView = Nothing
            Else
                _userDataView = CollectionViewSource.GetDefaultView(_userData)
            End If

            LetterNavigator.TreeViewItems = UserData

            RaisePropertyChanged("UserData")
        End Set
    End Property

    Public Property UserGroupCollectionData As IEnumerable(Of BaseTreeViewItem)
        Get
            Return _usergroupCollectionUserData
        End Get
        Set(value As IEnumerable(Of BaseTreeViewItem))
            _usergroupCollectionUserData = value
            RaisePropertyChanged("UserGroupCollectionData")
        End Set
    End Property

    ''' <summary>
    ''' Changing the tab does not refresh anything by itself; the value is only read when the tree
    ''' selection changes, to choose the refresh order.
    ''' </summary>
    Public Property SelectedTabItem As Integer

    ''' <summary>
    ''' Only user items update SelectedUser, so while a user group is selected, SelectedUser still
    ''' refers to the last selected user.
    ''' </summary>
    Public Property SelectedTreeViewItem As BaseTreeViewItem
        Get
            Return _selectedTreeViewItem
        End Get
        Set(value As BaseTreeViewItem)
            _selectedTreeViewItem = value
            If TypeOf value Is UserTreeViewItem Then
                UserOptionsVisibility = Visibility.Visible
                PasswordBoxEnabled = True
                SelectedUser = DirectCast(value, UserTreeViewItem)
            Else
                PasswordBoxEnabled = False
                UserOptionsVisibility = Visibility.Hidden
            End If

            ' Every case makes the same four refresh calls; only their order differs. For example,
            ' tab 2 starts with RefreshAddressControls. Two of the calls start background workers,
            ' so the order of the calls does not fix the order in which those loads finish.
            Select Case SelectedTabItem
                Case 0
                    RefreshGroupCollections()
                    RefreshGroupCollectionData()
                    RefreshUserGroupAuthorizationData()
                    RefreshAddressControls()
                Case 1
                    RefreshUserGroupAuthorizationData()
                    RefreshGroupCollectionData()
                    RefreshGroupCollections()
                    RefreshAddressControls()
                Case 2
                    RefreshAddressControls()
                    RefreshUserGroupAuthorizationData()
                    RefreshGroupCollectionData()
                    RefreshGroupCollections()
                Case Else
                    RefreshUserGroupAuthorizationData()
                    RefreshGroupCollectionData()
                    RefreshGroupCollections()
                    RefreshAddressControls()
            End Select

            ' Das "neue" SelectedTreeViewItem aktualisieren, damit 'S' noch als zusätzlicher Filter beim Aufruf der RefreshAll-Methode angesprochen werden kann
            LetterNavigator.SelectedNode = value
            ' These derived properties depend on the selection, so bindings are told to re-read
            ' them after each change.
            RaisePropertyChanged(Function() SelectedItemName)
            RaisePropertyChanged(Function() SelectedItemDescription)
            RaisePropertyChanged(Function() SelectedItemPassword)
            RaisePropertyChanged(Function() SelectedTreeViewItemAllowRename)
        End Set
    End Property

    ''' <summary>
    ''' Each read has a side effect. When UserData holds a user item with the same Name as the
    ''' stored user, the getter runs CheckLicenceConflicts while User_PropertyChanged is detached
    ''' and then reattaches it. Because the handler is removed before it is added, at most one
    ''' subscription exists, and the first qualifying read creates it.
    ''' </summary>
    Public Property SelectedUser As UserTreeViewItem
        Get
            Dim IsReferencedInDatagrid As Boolean = UserData.Any(Function(uItem As TreeViewItemViewModel)
                                                                     Return _selectedUser.IsNotNull() AndAlso TypeOf uItem Is UserTreeViewItem AndAlso DirectCast(uItem, UserTreeViewItem).Name = _selectedUser.Name
                                                                 End Function)
            If IsReferencedInDatagrid = True Then
                ' Prüfen ob SelectedUser durch einen Datagrid-Control referenziert wird. Nur dann dessen LicenceConflicts prüfen
                If _selectedUser.IsNotNull() Then
                    RemoveHandler _selectedUser.PropertyChanged, AddressOf User_PropertyChanged
                End If
                ' The Any test is True only when _selectedUser is not Nothing, so it cannot be
                ' Nothing here.
                _selectedUser.CheckLicenceConflicts()

                If _selectedUser.IsNotNull() Then
                    AddHandler _selectedUser.PropertyChanged, AddressOf User_PropertyChanged
                End If
            End If

            Return _selectedUser
        End Get
        Private Set(ByVal value As UserTreeViewItem)
            If _selectedUser.IsNotNull() Then
                RemoveHandler _selectedUser.AddressValueChanged, AddressOf AddressValueChangedHandler
            End If
            _selectedUser = value
            AddHandler _selectedUser.AddressValueChanged, AddressOf AddressValueChangedHandler

            ''' WICHTIG: muss vor dem Setzen der SelectUsers passieren, da binding von Views nur bei umsystem veränderungen benachrichtigt werden
            RaisePropertyChanged(Function() SelectedUser)

            ' Because the notification is raised before this check, bindings reading the getter
            ' may already have run CheckLicenceConflicts once before this second call.
            Dim IsReferencedInDatagrid As Boolean = UserData.Any(Function(uItem As TreeViewItemViewModel)
                                                                     Return TypeOf uItem Is UserTreeViewItem AndAlso DirectCast(uItem, UserTreeViewItem) Is value
                                                                 End Function)
            If IsReferencedInDatagrid = True Then
                ' Prüfen ob SelectedUser durch einen Datagrid-Control referenziert wird. Nur dann dessen LicenceConflicts prüfen
                _selectedUser.CheckLicenceConflicts()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only Name changes are forwarded, because SelectedItemName is the value derived from them.
    ''' </summary>
    Private Sub User_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        If e.PropertyName = "Name" Then
            RaisePropertyChanged(Function() SelectedItemName)
        End If
    End Sub

    ''' <summary>
    ''' Raising the notification makes bound views call the getter again, which reruns the
    ''' licence-conflict check when the user is listed in UserData.
    ''' </summary>
    Public Sub RefreshSelectedUser()
        RaisePropertyChanged(Function() SelectedUser)
    End Sub

    ''' <summary>
    ''' A value that is not Nothing is replaced by a new list sorted by Name, so items named "b" and
    ''' "a" are stored as "a", "b". Nothing is stored unchanged.
    ''' </summary>
    Public Property UserGroupAuthorizationData As IEnumerable(Of BaseGroupTreeViewItem)
        Get
            Return _userGroupAuthorizationData
        End Get
        Set(ByVal value As IEnumerable(Of BaseGroupTreeViewItem))
            _userGroupAuthorizationData = value
            If _userGroupAuthorizationData.IsNotNull() Then
                _userGroupAuthorizationData = _userGroupAuthorizationData.OrderBy(Function(v As BaseGroupTreeViewItem) v.Name).ToList()
            End If
            RaisePropertyChanged("UserGroupAuthorizationData")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises notifications under the names SelectedGroupAuthorizationData and
    ''' CanRemoveGroup; it raises none under its own name.
    ''' </summary>
    Public Property SelectedGroupAuthorizationItem As GroupTreeViewItem
        Get
            Return _selectedGroupAuthorizationItem
        End Get
        Set(ByVal value As GroupTreeViewItem)
            _selectedGroupAuthorizationItem = value
            RaisePropertyChanged("SelectedGroupAuthorizationData")
            RaisePropertyChanged("CanRemoveGroup")
        End Set
    End Property

    Public Property SelectedGroupCollectionItem As GroupCollectionTreeViewItem
        Get
            Return _selectedGroupCollectionItem
        End Get
        Set(ByVal value As GroupCollectionTreeViewItem)
            _selectedGroupCollectionItem = value
            RaisePropertyChanged("SelectedGroupCollectionItem")
        End Set
    End Property

    ''' <summary>
    ''' Only a user-group item can forbid renaming. Users, other item types and an empty selection
    ''' always return True. The value is re-read through the notification raised by the
    ''' SelectedTreeViewItem setter.
    ''' </summary>
    Public ReadOnly Property SelectedTreeViewItemAllowRename As Boolean
        Get
            If TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                Dim ugItem As UserGroupTreeViewItem = DirectCast(SelectedTreeViewItem, UserGroupTreeViewItem)
                Return ugItem.AllowRename
            End If
            Return True
        End Get
    End Property

End Class
End Namespace
