' Drives a directory browser tree by building a root list with one computer node and one network
' node and exposing it as DirectoryData. Setting InitialDirectory starts at the drive node that
' matches the path's root, then walks down through child directory nodes, expanding each level
' until the exact folder is selected. DirectoryName supplies the target folder for a command that
' creates a subfolder named "Neuer Ordner". The selection helpers find the root nodes by type in
' DirectoryData, so RefreshDirectoryData has to run first, and the constructor makes sure it does.
Imports System.Windows.Input
Imports CynoDor.Wpf.ViewModel

Namespace FileExplorer.ViewModel
    Public Class DirectoryBrowserManagement
        Inherits ViewModelBase

        Private _directoryData As IEnumerable(Of TreeViewItemViewModel)
        Private _initialDirectory As String
        Private _directoryName As String
        Private _newDirectoryCommand As ICommand

        ''' <summary>
        ''' DirectoryData is filled here, so it is never Nothing when InitialDirectory is set later.
        ''' InitialDirectory is still empty at this point, so no selection happens.
        ''' </summary>
        Public Sub New()
            RefreshDirectoryData()
        End Sub

        Public Property DirectoryData() As IEnumerable(Of TreeViewItemViewModel)
            Get
                Return _directoryData
            End Get
            Set(ByVal value As IEnumerable(Of TreeViewItemViewModel))
                _directoryData = value
                RaisePropertyChanged(Function() DirectoryData)
            End Set
        End Property

        ''' <summary>
        ''' Setting a path selects it in the tree immediately, and a path that does not exist is
        ''' ignored. This property raises no change notification.
        ''' </summary>
        Public Property InitialDirectory() As String
            Get
                Return _initialDirectory
            End Get
            Set(ByVal value As String)
                _initialDirectory = value

                ' Selektiere das Verzeichnis.
                SelectDirectory(value)
            End Set
        End Property

        ''' <summary>
        ''' Target folder for NewDirectoryCommand, which can execute only while this value is
        ''' non-empty.
        ''' </summary>
        Public Property DirectoryName() As String
            Get
                Return _directoryName
            End Get
            Set(ByVal value As String)
                _directoryName = value
                RaisePropertyChanged(Function() DirectoryName)
            End Set
        End Property

        Public ReadOnly Property NewDirectoryCommand() As ICommand
            Get
                If (_newDirectoryCommand.IsNull()) Then
                    _newDirectoryCommand = New ViewModelCommand(Of DirectoryBrowserManagement)(Me, Function(a) Not String.IsNullOrEmpty(Me.DirectoryName), Sub(a) Me.ExecuteNewDirectoryCommand())
                End If
                Return _newDirectoryCommand
            End Get
        End Property

        Private Sub RefreshDirectoryData()
            ' Daten neu laden.
            Dim directoryTreeModel As New List(Of TreeViewItemViewModel)()
            Dim computerTreeModel As TreeViewItemViewModel = New ComputerTreeViewItemModel()
            directoryTreeModel.Add(computerTreeModel)

            Dim networkTreeModel As TreeViewItemViewModel = New NetworkRootTreeViewItemModel()
            directoryTreeModel.Add(networkTreeModel)
            DirectoryData = directoryTreeModel

            ' Selektiere das Verzeichnis.
            If (Not String.IsNullOrEmpty(InitialDirectory) AndAlso IO.Directory.Exists(InitialDirectory)) Then
                SelectDirectory(New System.IO.DirectoryInfo(InitialDirectory))
            End If
        End Sub

        ''' <summary>
        ''' Creates the fixed-name subfolder only when DirectoryName exists. If the subfolder is
        ''' already there, CreateDirectory leaves it unchanged, and the tree is not reloaded.
        ''' </summary>
        Private Sub ExecuteNewDirectoryCommand()
            If (Not String.IsNullOrEmpty(DirectoryName) AndAlso IO.Directory.Exists(DirectoryName)) Then
                ' Verzeichnis anlegen.
                IO.Directory.CreateDirectory(IO.Path.Combine(DirectoryName, "Neuer Ordner"))
            End If
        End Sub

        Private Sub SelectDirectory(ByVal path As String)
            ' Verzeichnis selektieren.
            If (IO.Directory.Exists(path)) Then
                SelectDirectory(New System.IO.DirectoryInfo(path))
            End If
        End Sub

        ''' <summary>
        ''' Compares the drive names with the path's root while ignoring case, so root "C:\" matches
        ''' a drive named "c:\". First throws if DirectoryData holds no computer node.
        ''' </summary>
        Private Sub SelectDirectory(ByVal di As IO.DirectoryInfo)
            ' Laufwerk ermitteln.
            Dim drive As IO.DirectoryInfo = di.Root
            Dim computerTree As ComputerTreeViewItemModel = Me.DirectoryData.Where(Function(d) TypeOf d Is ComputerTreeViewItemModel).Select(Function(d) DirectCast(d, ComputerTreeViewItemModel)).First()
            ' Exactly one matching drive must exist. With no match, as for a UNC path, or with
            ' duplicate matches, the network branch runs instead.
            If (computerTree.Children.Where(Function(d) TypeOf d Is DriveTreeViewItemModel AndAlso String.Equals(DirectCast(d, DriveTreeViewItemModel).DriveInfo.Name, drive.Name, StringComparison.OrdinalIgnoreCase)).Count() = 1) Then
                ' Laufwerk gefunden.
                Dim driveTreeItem As FileExplorerTreeViewItemModelBase = DirectCast(computerTree.Children.Where(Function(d) TypeOf d Is DriveTreeViewItemModel AndAlso String.Equals(DirectCast(d, DriveTreeViewItemModel).DriveInfo.Name, drive.Name, StringComparison.OrdinalIgnoreCase)).Select(Function(d) d).First(), FileExplorerTreeViewItemModelBase)
                driveTreeItem.IsSelected = True
                driveTreeItem.IsExpanded = True

                ' Verzeichnis ermitteln.
                SelectDirectory(di, driveTreeItem)
            Else
                ' Laufwerk nicht gefunden, überprüfen, ob PC-Name.
                Dim pcName As String = di.FullName.Substring(2).Split("\"c)(0).ToLower()
                ' For such paths only the network root is expanded, and no node below it is
                ' selected.
                Dim networkTreeItem As NetworkRootTreeViewItemModel = Me.DirectoryData.Where(Function(d) TypeOf d Is NetworkRootTreeViewItemModel).Select(Function(d) DirectCast(d, NetworkRootTreeViewItemModel)).First()
                networkTreeItem.IsExpanded = True
            End If
        End Sub

        ''' <summary>
        ''' Expands the current node, then either selects the child whose full path equals the
        ''' target or recurses into the one child that is an ancestor of it. If neither exists, the
        ''' walk stops at the current node.
        ''' </summary>
        Private Sub SelectDirectory(ByVal di As IO.DirectoryInfo, ByVal tvItem As FileExplorerTreeViewItemModelBase)
            tvItem.IsExpanded = True
            If (tvItem.Children.Where(Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso String.Equals(DirectCast(d, DirectoryTreeViewItemModel).Directory.FullName, di.FullName, StringComparison.OrdinalIgnoreCase)).Count() = 1) Then
                ' Das richtige Verzeichnis gefunden => Selektieren.
                tvItem.Children.Where(Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso String.Equals(DirectCast(d, DirectoryTreeViewItemModel).Directory.FullName, di.FullName, StringComparison.OrdinalIgnoreCase)).Select(Function(d) d).First().IsSelected = True
            ElseIf (tvItem.Children.Where(Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso di.FullName.StartsWith(DirectCast(d, DirectoryTreeViewItemModel).Directory.FullName & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)).Count() = 1) Then
                Dim subTreeItem As FileExplorerTreeViewItemModelBase = DirectCast(tvItem.Children.Where(Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso di.FullName.StartsWith(DirectCast(d, DirectoryTreeViewItemModel).Directory.FullName & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)).Select(Function(d) d).First(), FileExplorerTreeViewItemModelBase)

                SelectDirectory(di, subTreeItem)
            End If
        End Sub
    End Class
End Namespace
