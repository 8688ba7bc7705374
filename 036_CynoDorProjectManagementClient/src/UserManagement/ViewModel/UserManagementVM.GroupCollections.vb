' Searches the user and group tree for the next entry that starts with a pressed key, and manages
' the group collections offered for the selected tree item. ExecuteFindNextItem queries matching
' groups and users, builds a flat list with groups first, then users, and moves the selection to
' the next match after the current one, wrapping around. RefreshGroupCollections loads collections
' on a BackgroundWorker, and the completion handler assigns GroupCollections; its setter rebuilds
' the sorted, grouped view and picks a start collection. The RefreshingGroupCollections flag
' blocks overlapping refreshes and stops selection changes during a refresh from being written to
' SelectedUser.StartGroupCollection.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports System.Windows.Data
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports BaseTreeViewItem = CynoDor.Project.Management.Client.ViewModel.BaseTreeViewItem
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.ViewModel

Namespace UserManagement.ViewModel

    Partial Public Class UserManagementVM
        Inherits ViewModelBase
        Implements IDropTarget
#Region "Fields"
#End Region

#Region "Commands"


        ''' <summary>
        ''' The search text is the Key enum name, so Key.A gives "A" and digit keys give names such
        ''' as "D1". Both users and groups are matched only by the start of their name.
        ''' </summary>
        Public Sub ExecuteFindNextItem(ByVal keyd As Key)
            Try
                ' The Windows Forms wait cursor is reset in the Finally block, so it also ends
                ' when the search throws.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim search As String = keyd.ToString()
                Dim userList As List(Of ManagementData.User)
                Dim groupTreeViewItemList As List(Of UserGroupTreeViewItem)
                Dim treeViewItemList As ObservableCollection(Of TreeViewItemViewModel)
                Using db As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                    'Zuerst alle Benutzer holen und in TeeViewItems verwandeln
                    userList = (From u In db.User
                                Where u.Name.StartsWith(search)
                                Order By u.Name
                                Select u).ToList
                    'Dann alle Gruppen nach Name sortieren und den Eintrag "Jeder" wegfiltern
                    groupTreeViewItemList = (From g In db.UserGroup
                                             Where g.Name <> "Jeder" AndAlso g.Name.StartsWith(search)
                                             Order By g.Name
                                             Select New UserGroupTreeViewItem With {.UserGroup = g}).ToList
                    ' Groups are added first and users after them, so the wrap-around search
                    ' visits every matching group before any matching user.
                    treeViewItemList = New ObservableCollection(Of TreeViewItemViewModel)
                    'Für jede Gruppen alle zugeordneten Benutzer abrufen und zur Liste der TreeViewItems hinzufügen.
                    For Each gti As UserGroupTreeViewItem In groupTreeViewItemList
                        ' Each group runs its own query for its members, ordered by name, so the
                        ' cost grows with the number of matching groups.
                        gti.DbUsers = (From u In db.User
                                       Join uug In db.UserUserGroup On u Equals uug.User
                                       Where uug.UserGroup.UserGroupID = gti.UserGroup.UserGroupID
                                       Order By u.Name
                                       Select u).ToList
                        treeViewItemList.Add(gti)
                    Next
                    'Alle Benutzer zur Liste der Tree Nodes hinzufügen.
                    treeViewItemList.AddRangeUnique((From u In userList
                                                     Select New UserTreeViewItem With {.User = u}).Cast(Of TreeViewItemViewModel))

                End Using

                ' FindIndex returns -1 when nothing is selected or the selection is not among the
                ' matches. Skip(0) then yields the whole list and Take(0) nothing, so the search
                ' starts at the first entry.
                Dim currentIndex As Integer = treeViewItemList.ToList().FindIndex(Function(tvi) IsSameItem(tvi, SelectedTreeViewItem))
                ' The list is rotated to start just after the current item. With four entries and
                ' the current one at index 1, Skip(2) gives entries 2 and 3 and Take(2) gives 0
                ' and 1. Removing the current item makes entry 2 the first candidate.
                Dim searchResult = treeViewItemList.Skip(currentIndex + 1).Concat(treeViewItemList.Take(currentIndex + 1)).Where(Function(tvi) Not IsSameItem(tvi, SelectedTreeViewItem))
                ' When the current item is the only match, the result is empty and the selection
                ' stays as it is.
                If searchResult.Count > 0 Then
                    ' The cast works only if the list entries derive from BaseTreeViewItem;
                    ' otherwise the exception is reported by the Catch below.
                    SelectedTreeViewItem = DirectCast(searchResult.First(), BaseTreeViewItem)
                    SelectedTreeViewItem.IsSelected = True
                End If
            Catch ex As Exception
                Message.Show(ex)
            Finally
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Users are compared by Name and groups by UserGroupID. Mixed types or Nothing always give
        ''' False.
        ''' </summary>
        Private Function IsSameItem(a As TreeViewItemViewModel, b As BaseTreeViewItem) As Boolean
            If TypeOf a Is UserTreeViewItem AndAlso TypeOf b Is UserTreeViewItem Then
                Return DirectCast(a, UserTreeViewItem).User.Name = DirectCast(b, UserTreeViewItem).User.Name
            End If
            If TypeOf a Is UserGroupTreeViewItem AndAlso TypeOf b Is UserGroupTreeViewItem Then
                Return DirectCast(a, UserGroupTreeViewItem).UserGroup.UserGroupID = DirectCast(b, UserGroupTreeViewItem).UserGroup.UserGroupID
            End If
            Return False
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' The order matters here. The view is rebuilt after the list changes, and
        ''' GetGroupCollectionView already sets SelectedGroupCollection to the first sorted entry.
        ''' The second notification then refreshes bindings to that selection.
        ''' </summary>
        Public Property GroupCollections() As List(Of GroupCollectionVM)
            Get
                Return _groupCollection
            End Get
            Set(value As List(Of GroupCollectionVM))
                _groupCollection = value
                RaisePropertyChanged("GroupCollections")
                GroupCollectionView = GetGroupCollectionView()
                RaisePropertyChanged("SelectedGroupCollection")
            End Set
        End Property

        ''' <summary>
        ''' The view is created lazily on the first read if no list assignment has built it yet.
        ''' </summary>
        Public Property GroupCollectionView As ListCollectionView
            Get
                If ObjectExtensions.IsNull(_GroupCollectionViews) Then
                    _GroupCollectionViews = GetGroupCollectionView()
                End If
                Return _GroupCollectionViews
            End Get
            Set(value As ListCollectionView)
                _GroupCollectionViews = value
                RaisePropertyChanged("GroupCollectionView")
            End Set
        End Property

        Public Property SelectedGroupCollection As GroupCollectionVM
            Get
                ' Reading this property can assign it. When nothing is selected but a list exists,
                ' the start collection is chosen through the setter, and that may update
                ' SelectedUser.StartGroupCollection.
                If ObjectExtensions.IsNull(_SelectedGroupCollection) And ExtensionFunctions.IsNotNull(GroupCollections) Then
                    SelectedGroupCollection = GetStartGroupCollection()
                End If
                Return _SelectedGroupCollection
            End Get
            Set(value As GroupCollectionVM)
                _SelectedGroupCollection = value
                ' The chosen collection becomes the user's new start collection only for
                ' user-driven changes. This is skipped while a refresh runs, because assignments
                ' made then must not overwrite the stored preference.
                If Not RefreshingGroupCollections AndAlso ExtensionFunctions.IsNotNull(SelectedUser) AndAlso ExtensionFunctions.IsNotNull(value) Then
                    SelectedUser.StartGroupCollection = value.Id
                End If
                RaisePropertyChanged("SelectedGroupCollection")
            End Set
        End Property

        ''' <summary>
        ''' The user's stored StartGroupCollection id is preferred. Otherwise the first entry in
        ''' list order, not view order, is used. The result is Nothing when the list is Nothing or
        ''' empty.
        ''' </summary>
        Private Function GetStartGroupCollection() As GroupCollectionVM
            Dim startCollection As GroupCollectionVM = Nothing
            If ExtensionFunctions.IsNotNull(GroupCollections) Then
                'Den aktuellen Vorgabetestsatz des aktuellen Benutzers holen
                If ExtensionFunctions.IsNotNull(SelectedUser) Then
                    startCollection = GroupCollections.Where(Function(gc) gc.Id = SelectedUser.StartGroupCollection).FirstOrDefault()
                End If
                'Wenn der Benutzer keinen Vorgabetestsatz definiert hat, dann (irgendeinen) Testsatz nehmen.
                If ObjectExtensions.IsNull(startCollection) Then
                    startCollection = GroupCollections.FirstOrDefault()
                End If
            End If
            Return startCollection
        End Function

#End Region

#Region "Methods"


#Region "GroupCollections"


        Private Sub RefreshGroupCollections()
            ' A refresh already in progress makes further calls return at once; the completion
            ' handler clears the flag.
            If RefreshingGroupCollections Then
                Return
            Else
                RefreshingGroupCollections = True
            End If
            ' Clearing the list first empties the bound view while loading. Because the flag is
            ' already set, the resulting selection change is not saved to the user.
            GroupCollections = New List(Of GroupCollectionVM)
            Dim worker As New BackgroundWorker
            AddHandler worker.DoWork, AddressOf WorkerRefreshGroupCollections
            AddHandler worker.RunWorkerCompleted, AddressOf WorkerRefreshGroupCollectionsCompleted
            worker.RunWorkerAsync()
        End Sub


        ''' <summary>
        ''' Holt die Auswahl an Gruppen Collections vom aktuellen User und für die aktuelle Gruppe.
        ''' </summary>
        Private Sub WorkerRefreshGroupCollections(sender As Object, e As DoWorkEventArgs)
            ' This runs on a worker thread. Exceptions are returned through e.Result instead of
            ' being thrown, so the completion handler can tell them apart by type.
            Try
                Dim currentUser As ManagementData.User = Nothing
                Dim currentUserGroup As UserGroup = Nothing
                Using db = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    'User zugeordnet
                    If Not SelectedTreeViewItem Is Nothing AndAlso TypeOf SelectedTreeViewItem Is UserTreeViewItem Then
                        currentUser = DirectCast(SelectedTreeViewItem, UserTreeViewItem).User
                        'Gruppe zugeordnet
                    ElseIf Not SelectedTreeViewItem Is Nothing AndAlso TypeOf SelectedTreeViewItem Is UserGroupTreeViewItem Then
                        currentUserGroup = DirectCast(SelectedTreeViewItem, UserGroupTreeViewItem).UserGroup
                    End If
                    ' Two fixed entries, NoCollection and LastCollection, always come before the
                    ' stored collections. When neither a user nor a group is selected, both
                    ' arguments passed to GetGroupCollectionNameList are Nothing.
                    Dim groupCollectionList As List(Of GroupCollectionVM) = New List(Of GroupCollectionVM) From
                        {
                            New GroupCollectionVM With {.Type = GroupCollectionVM.CollectionType.NoCollection},
                            New GroupCollectionVM With {.Type = GroupCollectionVM.CollectionType.LastCollection}
                        }
                    groupCollectionList.AddRange(db.GetGroupCollectionNameList(currentUser, currentUserGroup).Select(Function(gc) New GroupCollectionVM With {.GroupCollection = gc}))
                    e.Result = groupCollectionList
                End Using
            Catch ex As Exception
                e.Result = ex
            End Try
        End Sub

        Private Sub WorkerRefreshGroupCollectionsCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Try
                ' On failure the current empty list is kept; the early Return still runs the
                ' Finally block, which releases the refresh flag.
                If TypeOf e.Result Is Exception Then
                    Message.Show(CType(e.Result, Exception))
                    Return
                End If
                GroupCollections = CType(e.Result, List(Of GroupCollectionVM))
                ' The view rebuilt by the GroupCollections setter has selected its first sorted
                ' entry; this replaces it with the user's start collection while the flag still
                ' suppresses saving.
                SelectedGroupCollection = GetStartGroupCollection()

            Catch ex As Exception
                Message.Show(ex)
            Finally
                RefreshingGroupCollections = False
            End Try
        End Sub

        ''' <summary>
        ''' Entries are sorted by Type and then Name and grouped by UserGroup. The view wraps the
        ''' current list instance, so it must be rebuilt whenever GroupCollections is replaced.
        ''' </summary>
        Private Function GetGroupCollectionView() As ListCollectionView
            Dim gc As ListCollectionView = New ListCollectionView(GroupCollections)
            gc.SortDescriptions.Add(New SortDescription("Type", ListSortDirection.Ascending))
            gc.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))
            gc.GroupDescriptions.Add(New PropertyGroupDescription("UserGroup"))
            gc.MoveCurrentToFirst()
            ' On an empty list CurrentItem is Nothing, so the selection is cleared.
            SelectedGroupCollection = TryCast(gc.CurrentItem, GroupCollectionVM)
            Return gc
        End Function

#End Region

#End Region

    End Class

End Namespace
