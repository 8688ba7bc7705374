' Builds the view model behind a folder picker tree and selects a given folder in it. The root
' list holds a computer node and a network root node. Setting InitialDirectory finds the drive
' node matching the path's root, selects and expands it, then descends one level at a time. At
' each level it expands the current node, then looks for a child whose full path equals the target
' or contains it. If no drive matches, only the network root is expanded. NewDirectoryCommand
' creates a subfolder under DirectoryName.
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports System.IO
Imports System.Windows.Input

Namespace Controls.FileExplorer.ViewModel
    Public Class DirectoryBrowserManagement
        Inherits ViewModelBase

        ''' <summary>
        ''' _initialDirectory holds the requested start folder, and _directoryName is the folder
        ''' where new subfolders are created.
        ''' </summary>
        Private _directoryData As IEnumerable(Of TreeViewItemViewModel),
                _initialDirectory As String,
                _directoryName As String
        Private _newDirectoryCommand As ICommand

        Public Sub New()
            RefreshDirectoryData()
        End Sub

        Public Property DirectoryData As IEnumerable(Of TreeViewItemViewModel)
            Get
                Return _directoryData
            End Get
            Set(value As IEnumerable(Of TreeViewItemViewModel))
                _directoryData = value
                RaisePropertyChanged(Function() DirectoryData)
            End Set
        End Property

        Public Property InitialDirectory As String
            Get
                Return _initialDirectory
            End Get
            Set(value As String)
                _initialDirectory = value
                ' Setting the property starts the tree selection at once. A path that does not
                ' exist is still stored, but nothing is selected.
                SelectDirectory(value)
            End Set
        End Property

        Public Property DirectoryName As String
            Get
                Return _directoryName
            End Get
            Set(value As String)
                _directoryName = value
                RaisePropertyChanged(Function() DirectoryName)
            End Set
        End Property

        Public ReadOnly Property NewDirectoryCommand As ICommand
            Get
                If _newDirectoryCommand.IsNull() Then
                    ' The command is built on first read and then reused. It can run only while
                    ' DirectoryName is non-empty.
                    _newDirectoryCommand = New ViewModelCommand(Of DirectoryBrowserManagement)(Me, Function() Not String.IsNullOrEmpty(Me.DirectoryName), Sub() Me.ExecuteNewDirectoryCommand())
                End If
                Return _newDirectoryCommand
            End Get
        End Property

        Private Sub RefreshDirectoryData()
            Dim directory1 As List(Of TreeViewItemViewModel) = New List(Of TreeViewItemViewModel)
            directory1.Add(New ComputerTreeViewItemModel)
            directory1.Add(New NetworkRootTreeViewItemModel)

            ' The roots are assigned before selection runs, because SelectDirectory reads them
            ' through DirectoryData.
            DirectoryData = directory1

            ' When the constructor calls this, InitialDirectory is still Nothing, so no selection
            ' happens there.
            If Not String.IsNullOrEmpty(InitialDirectory) AndAlso Directory.Exists(InitialDirectory) Then
                SelectDirectory(New DirectoryInfo(InitialDirectory))
            End If
        End Sub

        Private Sub ExecuteNewDirectoryCommand()

            ' CanExecute only checks that the name is non-empty, so existence is checked again
            ' here. A missing folder makes the command do nothing.
            If Not String.IsNullOrEmpty(DirectoryName) AndAlso Directory.Exists(DirectoryName) Then
                Directory.CreateDirectory(Path.Combine(DirectoryName, "Neuer Ordner"))
            End If
        End Sub

        Private Sub SelectDirectory(path As String)
            If Directory.Exists(path) Then
                Me.SelectDirectory(New DirectoryInfo(path))
            End If
        End Sub

        Private Sub SelectDirectory(di As DirectoryInfo)
            Dim diRoot As DirectoryInfo = di.Root
            ' First() throws if no computer node is present. RefreshDirectoryData always adds one.
            Dim computerTreeViewItemModel As ComputerTreeViewItemModel = Me.DirectoryData.Where(Function(d) TypeOf d Is ComputerTreeViewItemModel).Select(Function(d) DirectCast(d, ComputerTreeViewItemModel)).First()
            ' Drive names are compared with the path root ignoring case, so "c:\" matches "C:\". A
            ' UNC root matches no drive and falls through to the network branch.
            Dim num As Integer = computerTreeViewItemModel.Children.Where(Function(dt) TypeOf dt Is DriveTreeViewItemModel AndAlso String.Equals(DirectCast(dt, DriveTreeViewItemModel).DriveInfo.Name, diRoot.Name, StringComparison.OrdinalIgnoreCase)).Count()

            ' The tree is descended only when exactly one drive matches.
            If num = 1 Then
                Dim tvItem As FileExplorerTreeViewItemModelBase = DirectCast(computerTreeViewItemModel.Children.Where(Function(dt) TypeOf dt Is DriveTreeViewItemModel AndAlso String.Equals(DirectCast(dt, DriveTreeViewItemModel).DriveInfo.Name, diRoot.Name, StringComparison.OrdinalIgnoreCase)).Select(Function(dt) dt).First(), FileExplorerTreeViewItemModelBase)
                tvItem.IsSelected = True
                tvItem.IsExpanded = True
                Me.SelectDirectory(di, tvItem)
            Else
                Dim networkRootTreeViewItemModel As NetworkRootTreeViewItemModel = Me.DirectoryData.Where(Function(d) TypeOf d Is NetworkRootTreeViewItemModel).Select(Function(d) DirectCast(d, NetworkRootTreeViewItemModel)).First()
                networkRootTreeViewItemModel.IsExpanded = True
            End If
        End Sub

        ''' <summary>
        ''' The tree is walked one level per call, starting from the drive node. For example, the
        ''' target "C:\Data\Sub" passes through the "C:\Data" node.
        ''' </summary>
        Private Sub SelectDirectory(di As DirectoryInfo, tvItem As FileExplorerTreeViewItemModelBase)
            tvItem.IsExpanded = True
            ' Each level is first checked for a child whose full path equals the target, ignoring
            ' case.
            Dim num As Integer = tvItem.Children.Where(Function(dt) TypeOf dt Is DirectoryTreeViewItemModel AndAlso String.Equals(DirectCast(dt, DirectoryTreeViewItemModel).Directory.FullName, di.FullName, StringComparison.OrdinalIgnoreCase)).Count()
            If num = 1 Then
                Dim tvItem2 As TreeViewItemViewModel = tvItem.Children.Where(Function(dt) TypeOf dt Is DirectoryTreeViewItemModel AndAlso String.Equals(DirectCast(dt, DirectoryTreeViewItemModel).Directory.FullName, di.FullName, StringComparison.OrdinalIgnoreCase)).Select(Function(dt) dt).First()
                tvItem2.IsSelected = True
            Else
                ' The separator is appended so that "C:\Data" is not taken as a parent of
                ' "C:\Database\x". When "C:\Data\Sub" starts with "C:\Data\", the walk recurses
                ' into that child.
                num = tvItem.Children.Where(Function(dt) TypeOf dt Is DirectoryTreeViewItemModel AndAlso di.FullName.StartsWith(DirectCast(dt, DirectoryTreeViewItemModel).Directory.FullName & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)).Count()
                ' If no child, or more than one, is a parent of the target, the walk stops and
                ' nothing below is selected.
                If num = 1 Then
                    Dim tvItem2 As FileExplorerTreeViewItemModelBase = DirectCast(tvItem.Children.Where(Function(dt) TypeOf dt Is DirectoryTreeViewItemModel AndAlso di.FullName.StartsWith(DirectCast(dt, DirectoryTreeViewItemModel).Directory.FullName & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)).Select(Function(dt) dt).First(), FileExplorerTreeViewItemModelBase)
                    Me.SelectDirectory(di, tvItem2)
                End If
            End If
        End Sub

    End Class
End Namespace
