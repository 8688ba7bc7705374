' User control that shows a file tree backed by a lazily created FileExplorerVM. Two dependency
' properties, CloudPath and InitialDirectory, are forwarded to the view model through their change
' callbacks, so bindings set in XAML reach it. Tree selection changes update DirectoryName and
' several selected-entry properties; the Delete key deletes the selected cloud file. Drag-over and
' drop notifications raised by the view model are passed on through this control's own events, so
' a host can handle them without knowing the view model.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.Controls
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.Project.Management.Client.ImExport.ViewModel
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel

Namespace ImExport
Partial Public Class FileExplorer
    Inherits BaseManagementControl


#Region " Events "

    Public Event DoDragOver(ByVal dropInfo As CynoDor.SharedUI.DragDrop.IDropInfo)
    Public Event DoDrop(ByVal dropInfo As CynoDor.SharedUI.DragDrop.IDropInfo)

#End Region ' Events

#Region " Contruction / Destruction "

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try

            ' Reading ViewModel here creates it and subscribes the drag/drop handlers, so the grid
            ' binds to the same instance the properties and callbacks use; any failure is shown as
            ' a message instead of leaving the constructor.
            Me.cntControlGrid.DataContext = Me.ViewModel
        Catch ex As Exception
            CynoDor.Project.Management.Client.Fehler.Message.Show(ex)
        End Try

    End Sub

#End Region ' Contruction / Destruction

#Region " Properties "

#Region " CloudPath "

    Public Property CloudPath As CloudPathVI
        Set(value As CloudPathVI)
            SetValue(CloudPathProperty, value)
        End Set
        Get
            Return CType(Me.GetValue(CloudPathProperty), CloudPathVI)
        End Get
    End Property
    ''' <summary>
    ''' WPF calls the callback only when the effective value changes, so assigning the same
    ''' CloudPathVI again does not reach the view model.
    ''' </summary>
    Public Shared ReadOnly CloudPathProperty As DependencyProperty =
        DependencyProperty.Register("CloudPath", GetType(CloudPathVI), GetType(FileExplorer), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf CloudPathPropertyChanged)))
    ''' <summary>
    ''' The sender is the control whose property changed; the call is routed to that instance's
    ''' handler because the registered callback is shared.
    ''' </summary>
    Private Shared Sub CloudPathPropertyChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        Dim orderDetails = DirectCast(sender, FileExplorer)
        orderDetails.CloudPath_Changed(sender, e)
    End Sub

#End Region ' CloudPath

#Region " InitialDirectory "

    Public Property InitialDirectory As String
        Set(value As String)
            SetValue(InitialDirectoryProperty, value)
        End Set
        Get
            Return CType(Me.GetValue(InitialDirectoryProperty), String)
        End Get
    End Property
    Public Shared ReadOnly InitialDirectoryProperty As DependencyProperty =
        DependencyProperty.Register("InitialDirectory", GetType(String), GetType(FileExplorer), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf InitialDirectoryPropertyChanged)))
    Private Shared Sub InitialDirectoryPropertyChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        Dim orderDetails = DirectCast(sender, FileExplorer)
        orderDetails.InitialDirectory_Changed(sender, e)
    End Sub

#End Region ' InitialDirectory

    ''' <summary>
    ''' The handlers are attached only inside the Nothing branch, so each event is subscribed
    ''' exactly once for the single instance.
    ''' </summary>
    Public ReadOnly Property ViewModel As FileExplorerVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New FileExplorerVM()
                AddHandler _viewModel.DoDrop, AddressOf ViewModel_DoDrop
                AddHandler _viewModel.DoDragOver, AddressOf ViewModel_DoDragOver

            End If
            Return _viewModel
        End Get
    End Property

    ''' <summary>
    ''' Holds no value of its own; reads and writes go straight to the view model, which is what the
    ''' tree selection updates.
    ''' </summary>
    Public Property DirectoryName As String
        Get
            Return Me.ViewModel.DirectoryName
        End Get
        Set(value As String)
            Me.ViewModel.DirectoryName = value
        End Set
    End Property
    Private Property SelectedLocalDirectory As DirectoryTreeViewItemModel
        Get
            Return _selectedDirectory
        End Get
        Set(value As DirectoryTreeViewItemModel)
            _selectedDirectory = value
        End Set
    End Property
    Public Property SelectedCloudFile As CloudFileTreeViewItemModel
    Public Property SelectedCloudEntry As CloudTreeViewItemModelBase
    Public Property SelectedLocalEntry As FileExplorerTreeViewItemModelBase

#End Region ' Properties

#Region " Methods "

    ''' <summary>
    ''' Only a selected cloud file can be deleted; with a local entry or nothing selected, the call
    ''' does nothing.
    ''' </summary>
    Private Sub Delete()
        If Me.SelectedCloudFile IsNot Nothing Then
            Me.SelectedCloudFile.ExecuteDeleteFileCommand()
        End If
    End Sub

#End Region ' Methods

#Region " Private Methods "


#End Region ' Private Methods

#Region " Event Handler "

    Private Sub CloudPath_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
        Me.ViewModel.CloudPath = CloudPath

    End Sub

    Private Sub InitialDirectory_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
        Me.ViewModel.InitialDirectory = InitialDirectory
    End Sub
    Private Sub ViewModel_DoDragOver(dropinfo As CynoDor.SharedUI.DragDrop.IDropInfo)
        RaiseEvent DoDragOver(dropinfo)
    End Sub

    Private Sub ViewModel_DoDrop(dropinfo As CynoDor.SharedUI.DragDrop.IDropInfo)
        RaiseEvent DoDrop(dropinfo)
    End Sub

    Private Sub TreeView_SelectedItemChanged(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Object))
        Try
            ' Both are cleared first so that a selection of another type, or none, leaves them
            ' Nothing instead of the previous item.
            Me.SelectedLocalDirectory = Nothing
            Me.SelectedCloudFile = Nothing
            Dim treeView = DirectCast(sender, TreeView)
            ' Drives, directories and network domains update DirectoryName; a drive gives its root
            ' name, for example "C:\", and a directory its full path. Selecting a cloud file
            ' leaves DirectoryName as it was.
            If treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is DriveTreeViewItemModel Then
                Me.DirectoryName = CType(treeView.SelectedItem, DriveTreeViewItemModel).DriveInfo.Name
            ElseIf treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is DirectoryTreeViewItemModel Then
                Me.DirectoryName = CType(treeView.SelectedItem, DirectoryTreeViewItemModel).Directory.FullName
                Me.SelectedLocalDirectory = CType(treeView.SelectedItem, DirectoryTreeViewItemModel)
            ElseIf treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is NetworkDomainTreeViewItemModel Then
                Me.DirectoryName = CType(treeView.SelectedItem, NetworkDomainTreeViewItemModel).Name
            ElseIf treeView.SelectedItem IsNot Nothing AndAlso TypeOf treeView.SelectedItem Is CloudFileTreeViewItemModel Then
                Me.SelectedCloudFile = CType(treeView.SelectedItem, CloudFileTreeViewItemModel)
            End If
            ' TryCast yields Nothing for a non-matching type, so these two are refreshed on every
            ' selection, independently of the branches above.
            Me.SelectedCloudEntry = TryCast(treeView.SelectedItem, CloudTreeViewItemModelBase)
            Me.SelectedLocalEntry = TryCast(treeView.SelectedItem, FileExplorerTreeViewItemModelBase)
        Catch ex As Exception
            CynoDor.Project.Management.Client.Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TreeView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            Select Case e.Key
                Case Key.Delete
                    Me.Delete()
            End Select
        Catch ex As Exception
            CynoDor.Project.Management.Client.Fehler.Message.Show(ex)
        End Try
    End Sub

#End Region ' Event Handler

#Region " Members "

    ''' <summary>
    ''' Backing field for the lazily created ViewModel; it stays Nothing until that property is
    ''' first read.
    ''' </summary>
    Dim _viewModel As FileExplorerVM
    ''' <summary>
    ''' Set only while a DirectoryTreeViewItemModel is selected.
    ''' </summary>
    Private _selectedDirectory As DirectoryTreeViewItemModel

#End Region ' Members

End Class
End Namespace
