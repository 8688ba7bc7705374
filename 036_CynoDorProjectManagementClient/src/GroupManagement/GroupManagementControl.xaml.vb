' Hosts a group management screen: a tree of groups, folders and tables, plus one of three detail
' editors. The control listens to the tree's view model, and when the selected item changes it
' picks the matching editor. It hands that editor the item, enables it, and updates its own help
' ID and content type. A rename in any editor triggers the tree's filter check. The constructor
' that takes IDs also preloads the given groups into the tree.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI


Namespace GroupManagement
Public Class GroupManagementControl
    Inherits BaseManagementControl


#Region "Properties"

    Private Property ViewModel As GroupManagement.ViewModel.GroupManagementVM

    ''' <summary>
    ''' This setter passes the flag to this control's view model and to each child view. Those
    ''' objects are created in the constructor, so the setter works only after construction.
    ''' </summary>
    Public WriteOnly Property IsReadonlyControl As Boolean
        Set(value As Boolean)
            ViewModel.IsReadonlyControl = value
            GroupTreeView.IsReadonlyControl = value
            GroupView.IsReadonlyControl = value
            GroupFolderView.ViewModel.IsReadonlyControl = value
            TableView.ViewModel.IsReadonlyControl = value
        End Set
    End Property

#End Region

#Region "Initialization"

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        ViewModel = New GroupManagement.ViewModel.GroupManagementVM()
        ' The handler is attached to the tree's view model, not to this control's own ViewModel,
        ' despite its name.
        AddHandler GroupTreeView.ViewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged

        Me.ViewModel.Owner = Me
        Me.DataContext = Me.ViewModel

        ' Each editor's NameChanged event reruns the tree's filter check, so the filter result is
        ' refreshed after a rename.
        AddHandler GroupView.NameChanged, AddressOf GroupTreeView.ViewModel.CheckForFilterResult
        AddHandler GroupFolderView.NameChanged, AddressOf GroupTreeView.ViewModel.CheckForFilterResult
        AddHandler TableView.NameChanged, AddressOf GroupTreeView.ViewModel.CheckForFilterResult
    End Sub

    Public Sub New(ids As List(Of Guid))
        ' Me.New() runs the full setup first, so the tree's view model exists before any groups
        ' are added.
        Me.New()

        Using _helper = New GroupTreeHelper(ApplicationInfo.GetInfo().ProjektManagementDataStore)
            ' ToList resolves every ID while the helper is still open. LazyLoad also runs inside
            ' the Using block, before the helper is disposed.
            For Each group In ids.Select(Function(id) _helper.GroupAndFolderBL.GetGroup(id)).ToList()
                group.Table.LazyLoad()
                GroupTreeView.ViewModel.ManagementInfoGroups.Add(group)
            Next
        End Using


    End Sub

#End Region


#Region "Logik"

    Private Sub GroupManagementControlLoaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GroupTreeView.Focus()
    End Sub

    ''' <summary>
    ''' Only SelectedMainItem is handled. For any other item type, only the content type changes,
    ''' and the help ID and editors keep their previous state.
    ''' </summary>
    Private Sub ViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "SelectedMainItem" Then
            Try
                Dim treeViewModel = GroupTreeView.ViewModel
                If TypeOf treeViewModel.SelectedMainItem Is GroupFolderTreeViewItem Then
                    Me.HelpID = GroupFolderView.HelpID
                    Me.ViewModel.CurrentContentControlType = ContentControlType.Folder
                    GroupFolderView.GroupFolderTreeViewItem = DirectCast(treeViewModel.SelectedMainItem, GroupFolderTreeViewItem)
                    GroupFolderView.IsEnabled = True
                ElseIf TypeOf treeViewModel.SelectedMainItem Is GroupTreeViewItem Then
                    Me.HelpID = GroupView.HelpID
                    Me.ViewModel.CurrentContentControlType = ContentControlType.Group
                    GroupView.GroupTreeViewItem = DirectCast(treeViewModel.SelectedMainItem, GroupTreeViewItem)
                    GroupView.IsEnabled = True
                ElseIf TypeOf treeViewModel.SelectedMainItem Is TableTreeViewItem Then
                    Me.HelpID = TableView.HelpID
                    Me.ViewModel.CurrentContentControlType = ContentControlType.Table
                    TableView.SelectedTable = DirectCast(treeViewModel.SelectedMainItem, TableTreeViewItem)
                    TableView.IsEnabled = True
                Else
                    Me.ViewModel.CurrentContentControlType = ContentControlType.None
                End If
            Catch ex As Exception
                ' The exception is copied into a local and shown through BeginInvoke, so the
                ' message box appears after this change notification has finished.
                Dim currEx = ex
                Me.Dispatcher.BeginInvoke(New Action(
                    Sub()
                        Fehler.Message.Show(currEx)
                    End Sub
                ))
            End Try
          
        End If
    End Sub

#End Region

End Class
End Namespace
