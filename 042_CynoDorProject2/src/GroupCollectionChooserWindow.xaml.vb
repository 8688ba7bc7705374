' Shows a dialog for picking a group collection for a given user from a tree view. The constructor
' sets the user first, because the lazily created view model is built from it. It then sets the
' current collection id and the default flag, refreshes the view model's data and binds it. Tree
' selection changes are filtered before they reach the view model. When the view model raises
' OkCommandExecute, the window closes with a positive result, and callers then read
' SelectedGroupCollection.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ViewModel
Imports CynoDor.SharedUI.ViewModel

Public Class GroupCollectionChooserWindow
    Public Sub New(ByVal usr As User, ByVal currentCollectionId As Guid)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            Helper.RestoreWindowStartupLocation(Me)
            ' This must come before the first access to ViewModel on the next line, because the
            ' view model is constructed with Me.User.
            Me.User = usr

            Me.ViewModel.CurrentCollectionId = currentCollectionId
            Me.ViewModel.IsDefaultCollection = True
            Me.ViewModel.RefreshGroupCollectionData()
            Me.DataContext = Me.ViewModel

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Property User As User
    ''' <summary>
    ''' The field is declared WithEvents, so the Handles clause on OkCommandExecuted attaches as
    ''' soon as the getter assigns the new instance.
    ''' </summary>
    Private WithEvents _viewModel As GroupCollectionChooserWindowVM
    Public ReadOnly Property ViewModel() As GroupCollectionChooserWindowVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New GroupCollectionChooserWindowVM(Me.User)
            End If

            Return _viewModel
        End Get
    End Property

    Public ReadOnly Property SelectedGroupCollection() As GroupCollection
        Get
            Return ViewModel.SelectedGroupCollection
        End Get
    End Property

    Private Sub TvGroupCollectionSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        ' Selection changes raised before the window has finished loading are ignored, and the
        ' view model is left as the constructor set it.
        If Not Me.IsLoaded Then
            Exit Sub
        End If
        Try
            Dim treeView As TreeView = CType(sender, TreeView)
            ' Only generic TreeViewItemViewModel nodes become the selection. Group and user-group
            ' nodes, and anything that is not a TreeViewItemViewModel, instead clear the selection
            ' and turn off delete and rename.
            If treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is TreeViewItemViewModel AndAlso Not TypeOf treeView.SelectedItem Is GroupCollectionUserGroupTreeViewItem AndAlso Not TypeOf treeView.SelectedItem Is GroupTreeViewItem Then

                Me.ViewModel.SelectedTreeViewItem = CType(treeView.SelectedItem, TreeViewItemViewModel)
            Else
                Me.ViewModel.CanDeleteOrRename = False
                Me.ViewModel.SelectedTreeViewItem = Nothing
            End If

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub OkCommandExecuted() Handles _viewModel.OkCommandExecute
        ' Only the view model's OK command gives a true result here. Any other way of closing
        ' leaves DialogResult unset.
        Me.DialogResult = True
    End Sub
    Private Sub GroupCollectionChooserWindowClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Helper.SaveWindowStartupLocation(Me)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

End Class
