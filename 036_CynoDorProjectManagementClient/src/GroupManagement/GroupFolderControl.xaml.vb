' Shows a group folder's details in tabs and keeps the selected tab in step with the folder
' assigned to the control. The view model is created on first access to ViewModel, which also
' hooks its NameChanged so the control re-raises it to its own listeners. Assigning
' GroupFolderTreeViewItem stores the folder in the view model and refreshes the current tab, and
' switching tabs after load refreshes it again. The Meta tab gets the folder's data object and
' read-only flag. The Manager tab gets every group found recursively under the folder.
Imports CynoDor.Project.Management.Client.Manager
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports System.Windows.Controls

Namespace GroupManagement
Public Class GroupFolderControl
    Inherits BaseManagementControl
    Public Event NameChanged(ByRef item As CynoDor.Project.Management.Client.ViewModel.GroupFolderTreeViewItem)
    Private WithEvents _viewModel As ViewModel.GroupFolderControlVM
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Try
            ' Reading ViewModel here creates the view model and subscribes to its NameChanged
            ' before bindings use it. Any failure is shown to the user instead of being thrown out
            ' of the constructor.
            Me.DataContext = Me.ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    ''' <summary>
    '''     Gets the view model.
    ''' </summary>
    ''' <value>
    '''     The view model.
    ''' </value>
    Public ReadOnly Property ViewModel As ViewModel.GroupFolderControlVM
        Get
            ' Creating the view model lazily means the handler is added only once, because later
            ' reads skip this branch.
            If _viewModel Is Nothing Then
                _viewModel = New ViewModel.GroupFolderControlVM
                AddHandler _viewModel.NameChanged, AddressOf Folder_NameChanged
            End If
            Return _viewModel
        End Get
    End Property
    Public Property GroupFolderTreeViewItem As CynoDor.Project.Management.Client.ViewModel.GroupFolderTreeViewItem
        Get
            Return Me.ViewModel.GroupFolderVM
        End Get
        Set(value As CynoDor.Project.Management.Client.ViewModel.GroupFolderTreeViewItem)
            Me.ViewModel.GroupFolderVM = value
            RefreshTab()
        End Set
    End Property
    Private Sub RefreshTab()
        ' Nothing happens before the tab control exists or while no tab is selected, so a folder
        ' assigned that early is only stored.
        If GroupTabControl.IsNotNull AndAlso GroupTabControl.SelectedItem IsNot Nothing Then
            Dim view = CType(GroupTabControl.SelectedItem, TabItem)
            ' Matches on the Name of the selected TabItem, and tabs with any other name are left
            ' untouched.
            Select Case view.Name
                Case "Meta"
                    If Not GroupFolderTreeViewItem Is Nothing Then
                        MetaDataView.ViewModel.DataObjekt = GroupFolderTreeViewItem.GroupFolder
                    End If
                    MetaDataView.ViewModel.IsReadonlyControl = Me.ViewModel.IsReadonlyControl
                Case "Manager"
                    GroupManagerControl.ContextType = ContextType.GroupFolder
                    If Not GroupFolderTreeViewItem Is Nothing Then
                        ' The helper is disposed as soon as the recursive group list has been
                        ' collected.
                        Using helper = New GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)
                            GroupManagerControl.Groups = helper.GetGroupsRecursivly(GroupFolderTreeViewItem)
                        End Using
                    End If
                    ' The refresh starts even when no folder is set, so the manager reloads with
                    ' whatever Groups it already holds.
                    GroupManagerControl.RefreshAsync()
                    GroupManagerControl.IsReadonlyControl = Me.ViewModel.IsReadonlyControl
            End Select
        End If
    End Sub
    Private Sub GroupFolderControlLoaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Me.ViewModel.ViewIsLoaded = True
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub
    Private Sub TabControlSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            ' Selection changes before Loaded are ignored. The Source check skips SelectionChanged
            ' events that bubble up from nested selectors inside a tab, and marking the event
            ' handled stops it from travelling further up.
            If IsLoaded Then
                If TypeOf (e.Source) Is CynoDor.Project.Management.Client.Controls.TabControl Then
                    RefreshTab()
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub Folder_NameChanged(ByRef item As CynoDor.Project.Management.Client.ViewModel.GroupFolderTreeViewItem)
        RaiseEvent NameChanged(item)
    End Sub
End Class
End Namespace
