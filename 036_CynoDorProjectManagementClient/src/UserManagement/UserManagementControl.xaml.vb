' Code-behind for a user management view: it creates one UserManagementVM, makes it the
' DataContext and forwards events from its trees, tab control and computer combo box into that
' view model. Most selection handlers act only once the control has loaded, and the Loaded handler
' tells the view model that the view is showing. Several handlers catch exceptions and pass them
' to Fehler.Message.Show, so the view stays open. The meta data view gets the selected user's
' object both when a user node is selected and when the Meta tab is opened.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.GroupManagement
Imports CynoDor.Project.Management.Client.UserManagement.ViewModel
Imports CynoDor.Project.Management.Client.ViewModel


Namespace UserManagement
Public Class UserManagementControl

    Inherits BaseManagementControl

    Private WithEvents _viewModel As UserManagementVM
    ''' <summary>
    ''' The view model is created on first access and then cached, so the constructor, CanClose and
    ''' every handler share one instance whose Owner is this control.
    ''' </summary>
    Private ReadOnly Property ViewModel As UserManagementVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New UserManagementVM With {
                    .Owner = Me
                }
            End If
            Return _viewModel
        End Get
    End Property

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            ' Reading the property here creates the view model; if that throws, the error is
            ' shown, DataContext stays unset and a later access to ViewModel tries again.
            DataContext = ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Whether the control may close is decided entirely by the view model.
    ''' </summary>
    Public Overrides ReadOnly Property CanClose As Boolean
        Get
            Return ViewModel.CanClose
        End Get
    End Property

    Private Sub TabControlSelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles TabUserManagement.SelectionChanged
        If Me.IsLoaded Then
            ' SelectionChanged is a routed event that also bubbles up from selectors nested inside
            ' the tabs; checking e.Source limits the reaction to the tab control itself.
            If TypeOf e.Source Is System.Windows.Controls.TabControl Then
                Dim Tab As TabItem = CType(CType(sender, System.Windows.Controls.TabControl).SelectedItem, TabItem)
                Select Case Tab.Name
                    Case "Accessrights"

                    Case "Adressdata"

                    Case "Meta"
                        ' Only the Meta tab has work to do: it loads the selected user into the
                        ' meta data view, while the other two cases do nothing.
                        MetaDataView.ViewModel.DataObjekt = ViewModel.SelectedUser.User
                End Select
                ' The event is marked handled so that it does not bubble on to parent controls.
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Wenn das View fertig geladen und bereits angezeigt, enthält die Eigenschaft <see cref="ViewIsLoaded"/>
    ''' </summary>
    Private Sub UserManagementControlLoaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ViewModel.ViewIsLoaded = True
    End Sub

    ''' <summary>
    ''' Auswahl eines TreeViewItems mit rechtem Mausklick
    ''' </summary>
    Private Sub UserTreeViewMouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles UserTreeView.MouseRightButtonDown

        ' A right click hits an inner visual part of a node, so the enclosing TreeViewItem is
        ' searched; on empty space none is found and nothing happens. Selection is set on the
        ' node's data object, not on the visual item.
        Dim _TreeViewItem As TreeViewItem = CType(e.OriginalSource, DependencyObject).FindAnchestor(Of TreeViewItem)()
        If _TreeViewItem Is Nothing Then Exit Sub
        If TypeOf (_TreeViewItem.DataContext) Is UserGroupTreeViewItem Then
            Dim _UserGroupTreeViewItem As UserGroupTreeViewItem = CType(_TreeViewItem.DataContext, UserGroupTreeViewItem)
            _UserGroupTreeViewItem.IsSelected = True
        ElseIf TypeOf (_TreeViewItem.DataContext) Is UserTreeViewItem Then
            Dim _UserTreeViewItem As UserTreeViewItem = CType(_TreeViewItem.DataContext, UserTreeViewItem)
            _UserTreeViewItem.IsSelected = True
        End If


    End Sub

#Region "TreeView Eigenschaftswerte"

    Private Sub UserTreeViewSelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles UserTreeView.SelectedItemChanged
        If Me.IsLoaded Then
            Try
                Dim _Treeview As TreeView = CType(sender, TreeView)
                ' The three checks are independent. SelectedTreeViewItem is set first, so the user
                ' and group branches below read SelectedUser after the update.
                If _Treeview.SelectedItem IsNot Nothing AndAlso TypeOf _Treeview.SelectedItem Is BaseTreeViewItem Then
                    ViewModel.SelectedTreeViewItem = CType(_Treeview.SelectedItem, BaseTreeViewItem)
                    ViewModel.SelectedUser.ClearStatusText()
                    SetStatusMessage(ViewModel.SelectedItemName)
                End If
                If _Treeview.SelectedItem IsNot Nothing AndAlso TypeOf _Treeview.SelectedItem Is UserTreeViewItem Then
                    MetaDataView.ViewModel.DataObjekt = ViewModel.SelectedUser.User
                End If
                If _Treeview.SelectedItem IsNot Nothing AndAlso TypeOf _Treeview.SelectedItem Is UserGroupTreeViewItem Then
                    ' For a group node, the no-license flag is switched off and the group flag
                    ' switched on.
                    ViewModel.SelectedUser.IsNoLicenceSelected = False
                    ViewModel.IsUsergroupSelected = True
                    ViewModel.SelectedUser.ClearStatusText()
                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try

        End If
    End Sub

    Private Sub TvUserGroupAuthorizationSelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TvUserGroupAuthorization.SelectedItemChanged
        If Me.IsLoaded Then
            Try
                Dim _Treeview As TreeView = CType(sender, TreeView)
                ' A folder node clears the selection, while any other node type leaves the
                ' previous value unchanged.
                If TypeOf (_Treeview.SelectedItem) Is GroupTreeViewItem Then
                    ViewModel.SelectedGroupAuthorizationItem = CType(_Treeview.SelectedItem, GroupTreeViewItem)
                ElseIf TypeOf (_Treeview.SelectedItem) Is GroupFolderTreeViewItem Then
                    ViewModel.SelectedGroupAuthorizationItem = Nothing
                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End If
    End Sub

    Private Sub TvGroupCollectionSelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TvGroupCollection.SelectedItemChanged
        Try
            If Me.IsLoaded Then


                Dim _Treeview As TreeView = CType(sender, TreeView)
                ' When a group is selected, the selection maps to its parent collection, so
                ' clicking a group inside a collection selects that collection.
                If TypeOf (_Treeview.SelectedItem) Is GroupCollectionTreeViewItem Then
                    ViewModel.SelectedGroupCollectionItem = CType(_Treeview.SelectedItem, GroupCollectionTreeViewItem)
                ElseIf TypeOf (_Treeview.SelectedItem) Is GroupTreeViewItem Then
                    Dim _SelectedGroup As GroupTreeViewItem = CType(_Treeview.SelectedItem, GroupTreeViewItem)
                    ViewModel.SelectedGroupCollectionItem = CType(_SelectedGroup.Parent, GroupCollectionTreeViewItem)
                ElseIf TypeOf (_Treeview.SelectedItem) Is GroupCollectionUserGroupTreeViewItem Then
                    ViewModel.SelectedGroupCollectionItem = Nothing
                End If
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub


    Private Sub UserTreeView_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles UserTreeView.KeyDown
        Try

            Select Case e.Key
                Case Key.Delete
                    ViewModel.ExecuteDeleteCommand()

            End Select
            ' Every key is marked handled, not only Delete, so no key press from this tree bubbles
            ' further, except keys typed into a TextBox in the tree, which need their text input.
            If Not TypeOf (e.OriginalSource) Is TextBox Then
                e.Handled = True
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike in the user tree, key events here are not marked handled and keep bubbling.
    ''' </summary>
    Private Sub TVGroupCollectionKeydown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TvGroupCollection.KeyDown
        Try

            Select Case e.Key
                Case Key.Delete
                    ViewModel.ExecuteDeleteGroupCollectionCommand()
            End Select
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Despite its name, this runs on KeyUp and passes the released key to FindByLetter. Keys typed
    ''' into a TextBox are skipped so that editing text does not trigger it.
    ''' </summary>
    Private Sub UserTreeView_TextInput(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles UserTreeView.KeyUp
        If Not TypeOf (e.OriginalSource) Is TextBox Then
            ViewModel.FindByLetter(e.Key)
        End If
    End Sub

    ''' <summary>
    ''' InitComputerList is called on every opening of the drop-down, not once at start.
    ''' </summary>
    Private Sub CmbComputerNamesDropDownOpened(sender As Object, e As EventArgs) Handles CmbComputerNames.DropDownOpened
        Try
            ViewModel.InitComputerList()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
#End Region
End Class
End Namespace
