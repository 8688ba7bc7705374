' Hosts the editor for one group: a tab control whose selected tab is reloaded for the current
' group, an authorization tree, and a grid of per-user setting overrides. All state lives in a
' lazily created GroupControlVM that is also the DataContext. Setting GroupTreeViewItem stores the
' group there and reloads the visible tab. Grid edits, deletes and selection are forwarded to the
' view model, which asks the control for the selected grid rows through its SelectedXElements
' event and reports renames through NameChanged, re-raised here. Handler exceptions go to
' Fehler.Message.Show.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports CynoDor.Gis.Lib.Mongo
Imports CynoDor.Project.Management.Client.UserManagement
Imports CynoDor.Project.Management.Client.Controls
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Namespace GroupManagement
''' <summary>
''' Holds a file type and its text as a pair; the constructor sets both.
''' </summary>
Public Class Filefilterdata
    Public Property FileType As String
    Public Property FileText As String
    Public Sub New(filetype As String, filetext As String)
        Me.FileType = filetype
        Me.FileText = filetext
    End Sub
End Class
Public Class GroupControl
    Inherits BaseManagementControl
    ''' <summary>
    ''' Declared WithEvents so the Handles clause for SelectedXElements attaches whenever the field
    ''' is assigned; only the ViewModel property assigns it.
    ''' </summary>
    Private WithEvents _viewModel As GroupControlVM
    Public Event NameChanged(ByRef item As GroupTreeViewItem)
    Public Sub New()
        InitializeComponent()
        Try
            ' Reading ViewModel here creates the view model, so it exists before any binding or
            ' handler uses it.
            DataContext = ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private ReadOnly Property ViewModel As GroupControlVM
        Get
            ' The view model is created once, on first access, and NameChanged is subscribed in
            ' the same step, so it is attached once per instance.
            If _viewModel.IsNull Then
                _viewModel = New GroupControlVM With {
                    .Owner = Me
                }
                AddHandler _viewModel.NameChanged, AddressOf Group_NameChanged
            End If
            Return _viewModel
        End Get
    End Property

    Public Property GroupTreeViewItem As GroupTreeViewItem
        Get
            Return ViewModel.GroupVM
        End Get
        Set(value As GroupTreeViewItem)
            ' The group is stored before the refresh because RefreshTab reads it back through this
            ' property.
            ViewModel.GroupVM = value
            RefreshTab()
        End Set
    End Property

    Public WriteOnly Property IsReadonlyControl As Boolean
        Set(value As Boolean)
            ' Pushes the flag to the view model and both child views so they agree; there is no
            ' getter.
            ViewModel.IsReadonlyControl = value
            GroupManagerControl.IsReadonlyControl = value
            MetaDataView.ViewModel.IsReadonlyControl = value
        End Set
    End Property

    Public Sub Refresh()
        MetaDataView.Refresh()
    End Sub

    Private Sub RefreshTab()
        ' Only the selected tab is reloaded, chosen by its Name; a tab with any name other than
        ' Meta or Manager gets nothing.
        If GroupTabControl.IsNotNull AndAlso GroupTabControl.SelectedItem IsNot Nothing Then
            Dim tabItem As TabItem = CType(GroupTabControl.SelectedItem, TabItem)
            Select Case tabItem.Name
                Case "Meta"
                    MetaDataView.ViewModel.DataObjekt = GroupTreeViewItem.Group
                    MetaDataView.Refresh()
                Case "Manager"
                    GroupManagerControl.ContextType = ContextType.Group
                    ' The manager view receives a one-item list holding just this group, and
                    ' RefreshAsync is started without waiting for it.
                    GroupManagerControl.Groups = New List(Of CynoDor.Project.ManagementData.Group) From {GroupTreeViewItem.Group}
                    GroupManagerControl.RefreshAsync()
            End Select
        End If
    End Sub

    Private Sub TvAuthorizationSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles tvAuthorization.SelectedItemChanged
        Try
            Dim treeView As TreeView = CType(sender, TreeView)
            ViewModel.SelectedAuthorizationTreeViewItem = CType(treeView.SelectedItem, CynoDor.SharedUI.ViewModel.TreeViewItemViewModel)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TabControlSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If IsLoaded Then
                ' SelectionChanged bubbles up from selectors inside the tabs, so only events whose
                ' source is a TabControl reload, and events before Loaded are ignored. Marking the
                ' event handled keeps it from reaching outer handlers.
                If TypeOf e.Source Is System.Windows.Controls.TabControl Then
                    RefreshTab()
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub GroupControlLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ViewModel.ViewIsLoaded = True
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This event fires for both committed and cancelled edits; only committed edits are saved,
    ''' after the new value has reached the bound row.
    ''' </summary>
    Private Sub DgUserCustomisationsCellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles dgUserCustomisations.CellEditEnding
        Try
            If e.EditAction = DataGridEditAction.Commit Then
                ' Background priority runs the save after higher-priority dispatcher work queued
                ' by the commit, such as the binding update.
                Dispatcher.BeginInvoke(New Action(Sub()
                                                      Try
                                                          ViewModel.SaveOverridesGroupApplicationSettings()
                                                      Catch innerEx As Exception
                                                          Fehler.Message.Show(innerEx)
                                                      End Try
                                                  End Sub), DispatcherPriority.Background)
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub DgUserCustomisationsSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dgUserCustomisations.SelectionChanged
        Try
            ' SelectedIndex is -1 when no row is selected, so both actions show only while a row
            ' is selected.
            ViewModel.VisibleDeletedUserSetting = dgUserCustomisations.SelectedIndex <> -1
            ViewModel.VisibleEditUserSetting = dgUserCustomisations.SelectedIndex <> -1
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The view model raises this event with a ByRef list; assigning the grid's selected items
    ''' gives it the selection without touching the grid.
    ''' </summary>
    Private Sub ViewModelSelectedXElements(ByRef elements As IList) Handles _viewModel.SelectedXElements
        Try
            elements = dgUserCustomisations.SelectedItems
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub Group_NameChanged(ByRef item As GroupTreeViewItem)
        RaiseEvent NameChanged(item)
    End Sub

    Private Sub Editmode(sender As Object, e As RoutedEventArgs)
        Try
            ' Switches the grid to single selection, then saves the overrides.
            dgUserCustomisations.SelectionMode = DataGridSelectionMode.Single
            ViewModel.SaveOverridesGroupApplicationSettings()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub Deletemode(sender As Object, e As RoutedEventArgs)
        Try
            ' Extended selection lets several rows be picked before the delete command runs on
            ' them.
            dgUserCustomisations.SelectionMode = DataGridSelectionMode.Extended
            ViewModel.ExecuteDeleteUserSettingsCommand()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' Writes back the trimmed name through SetIfNotEqual when the text box loses focus.
        ViewModel.GroupVM.Name.SetIfNotEqual(ViewModel.GroupVM.Name.Trim())
    End Sub
End Class
End Namespace
