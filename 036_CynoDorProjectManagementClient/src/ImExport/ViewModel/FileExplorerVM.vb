' Drives a file-browser tree for picking *.geozip locations. Its root nodes are either the local
' computer and network root, or a single cloud server node when CloudPath is set. The constructor
' and every CloudPath assignment rebuild the roots through RefreshTree. In local mode, an
' InitialDirectory that exists on disk is then revealed by walking the tree from a drive or
' network computer down through folder nodes, expanding each and selecting the target. Drag-over
' and drop calls are not handled here but raised as events for the owner.
Imports System.IO
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel

Namespace ImExport.ViewModel
Public Class FileExplorerVM
    Inherits ViewModelBase
    Implements IDropTarget

    ''' <summary>
    ''' Null selects local mode with computer and network roots; a value selects cloud mode with a
    ''' single server root.
    ''' </summary>
    Private _cloudPath As CloudPathVI

    Public Sub New()
        RefreshTree()
    End Sub

    Public Property CloudPath As CloudPathVI
        Get
            Return _cloudPath
        End Get

        Set(ByVal value As CloudPathVI)
            _cloudPath = value
            RaisePropertyChanged(Function() CloudPath)
            ' Rebuilding replaces ExplorerItems with a new list, so any earlier expansion or
            ' selection in the tree is lost.
            RefreshTree()
        End Set
    End Property

    Public Event DoDragOver(ByVal dropInfo As IDropInfo)
    Public Event DoDrop(ByVal dropInfo As IDropInfo)
    Private _explorerItems As IEnumerable(Of TreeViewItemViewModel)
    Private _initialDirectory As String
    Private _directoryName As String

    Public Property DirectoryName As String
        Get
            Return _directoryName
        End Get

        Set(value As String)
            _directoryName = value
            RaisePropertyChanged(NameOf(DirectoryName))
        End Set
    End Property

    Public Property ExplorerItems As IEnumerable(Of TreeViewItemViewModel)
        Get
            Return _explorerItems
        End Get

        Set(ByVal value As IEnumerable(Of TreeViewItemViewModel))
            ' The list is replaced as a whole rather than edited, so each change is one
            ' notification the view rebinds to.
            _explorerItems = value
            RaisePropertyChanged(Function() ExplorerItems)
        End Set
    End Property

    Public Property InitialDirectory As String
        Get
            Return _initialDirectory
        End Get

        Set(value As String)
            _initialDirectory = value
            ' In cloud mode the value is only stored; it is looked up in the local tree when a
            ' later RefreshTree runs with CloudPath null.
            If CloudPath.IsNull Then
                SelectDirectory(value)
            End If
        End Set
    End Property

    Public Sub ExpandRoot()
        ' Only cloud server roots are expanded, so in local mode the loop does nothing; it relies
        ' on ExplorerItems having been built.
        For Each baseItem In ExplorerItems
            Dim cloudServerTvItem = TryCast(baseItem, CloudServerTreeViewItemModel)
            If cloudServerTvItem.IsNotNull Then
                cloudServerTvItem.IsExpanded = True
            End If
        Next
    End Sub

    Private Sub RefreshTree()
        Dim items = New List(Of TreeViewItemViewModel)

        If CloudPath.IsNull Then
            items.Add(New ComputerTreeViewItemModel(True, False, "*.geozip"))
            items.Add(New NetworkRootTreeViewItemModel(True, False, "*.geozip"))
        Else
            items.Add(New CloudServerTreeViewItemModel(CloudPath, "*.geozip"))
        End If

        ExplorerItems = items

        ' Selection runs only after ExplorerItems is assigned, since SelectDirectory searches that
        ' list for the computer and network roots.
        If Not String.IsNullOrEmpty(InitialDirectory) Then
            If Directory.Exists(InitialDirectory) AndAlso CloudPath.IsNull Then
                SelectDirectory(New DirectoryInfo(InitialDirectory))
            End If
        End If
    End Sub

    Private Sub SelectDirectory(ByVal path As String)
        If Directory.Exists(path) Then
            SelectDirectory(New DirectoryInfo(path))
        End If
    End Sub

    ''' <summary>
    ''' The drive path is tried first: the root of di, for example C:\, is matched against the
    ''' computer node's drive children, and only a single match is used. Anything else is treated as
    ''' a UNC path.
    ''' </summary>
    Private Sub SelectDirectory(ByVal di As DirectoryInfo)
        Dim cnt As Integer
        Dim rootDrive = di.Root

        ' First throws if there is no computer node, which is why both callers check that
        ' CloudPath is null before coming here.
        Dim computerTvItem = ExplorerItems.Where(
        Function(d) TypeOf d Is ComputerTreeViewItemModel).Select(Function(d) CType(d, ComputerTreeViewItemModel)).First()
        'select root
        cnt = computerTvItem.Children.Where(Function(d) TypeOf d Is DriveTreeViewItemModel AndAlso CType(d, DriveTreeViewItemModel).DriveInfo.Name.IsEqual(rootDrive.Name, True)).Count()
        If cnt = 1 Then
            Dim driveTvItem = CType(computerTvItem.Children.Where(
            Function(d) TypeOf d Is DriveTreeViewItemModel AndAlso CType(d, DriveTreeViewItemModel).DriveInfo.Name.IsEqual(rootDrive.Name, True)).Select(
                Function(d) d).First(), FileExplorerTreeViewItemModelBase)
            driveTvItem.IsSelected = True
            driveTvItem.IsExpanded = True
            SelectDirectory(di, driveTvItem)

            Exit Sub
        Else
            'network drive

            Dim pathParts() As String = di.FullName.Substring(2).Split("\"c)
            ' Substring(2) drops the two leading separators of a UNC path, so \\srv01\data\x
            ' splits into srv01, data and x, and the computer name is srv01 in lower case.
            Dim netComputerName = pathParts(0).ToLower()

            Dim netRootTvItem = ExplorerItems.Where(
            Function(d) TypeOf d Is NetworkRootTreeViewItemModel).Select(Function(d) CType(d, NetworkRootTreeViewItemModel)).First()

            netRootTvItem.IsExpanded = True
            'expand network AG

            Dim agList As IEnumerable(Of NetworkDomainTreeViewItemModel) = netRootTvItem.Children.Where(Function(d) TypeOf d Is NetworkDomainTreeViewItemModel).Select(Function(d) CType(d, NetworkDomainTreeViewItemModel))
            ' Each domain node is expanded to look for the computer. A domain without exactly one
            ' match is collapsed again, and the search stops at the first domain that has it.
            For Each baseItem In agList
                baseItem.IsExpanded = True

                cnt = baseItem.Children.Where(
                Function(d) TypeOf d Is NetworkComputerTreeViewItemModel AndAlso CType(d, NetworkComputerTreeViewItemModel).Computername.IsEqual(netComputerName, True)).Count()

                If cnt = 1 Then
                    Dim netComputerTvItem = CType(baseItem.Children.Where(
                    Function(d) TypeOf d Is NetworkComputerTreeViewItemModel AndAlso CType(d, NetworkComputerTreeViewItemModel).Computername.IsEqual(netComputerName, True)).Select(
                            Function(d) d).First(), FileExplorerTreeViewItemModelBase)

                    SelectDirectory(di, netComputerTvItem)

                    Exit For
                Else
                    baseItem.IsExpanded = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks one level per call. If a child folder is di itself, it is selected; otherwise the
    ''' single child whose path plus separator prefixes di is descended into. From the drive node
    ''' for C:\Projects\A, C:\Projects\ is a prefix, so it recurses, and there C:\Projects\A matches
    ''' and is selected. If no child fits, the walk stops and the nodes opened so far stay expanded.
    ''' </summary>
    Private Sub SelectDirectory(ByVal di As DirectoryInfo, ByVal tvItem As FileExplorerTreeViewItemModelBase)
        Dim cnt As Integer

        'maybe this tree is expanded with no children
        tvItem.IsExpanded = True

        'select Folder
        cnt = tvItem.Children.Where(Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso CType(d, DirectoryTreeViewItemModel).Directory.FullName.IsEqual(di.FullName, True)).Count()
        If cnt = 1 Then
            Dim folderTvItem = tvItem.Children.Where(
                                      Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso CType(d, DirectoryTreeViewItemModel).Directory.FullName.IsEqual(di.FullName, True)).Select(Function(d) d).First()
            folderTvItem.IsSelected = True

            Exit Sub
        End If

        'select highest level
        cnt = tvItem.Children.Where(Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso di.FullName.StartsWithIC(CType(d, DirectoryTreeViewItemModel).Directory.FullName & Path.DirectorySeparatorChar)).Count()
        ' The prefix test appends the separator so that a folder C:\Data does not match a target
        ' C:\Data2\x.
        If cnt = 1 Then
            Dim lowerTvItem = CType(tvItem.Children.Where((Function(d) TypeOf d Is DirectoryTreeViewItemModel AndAlso di.FullName.StartsWithIC(CType(d, DirectoryTreeViewItemModel).Directory.FullName & Path.DirectorySeparatorChar))).Select(Function(d) d).First(),
                                    FileExplorerTreeViewItemModelBase)

            SelectDirectory(di, lowerTvItem)

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' No drag or drop logic runs here; subscribers to DoDragOver and DoDrop get the drop info
    ''' unchanged and decide the effect.
    ''' </summary>
    Public Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver
        RaiseEvent DoDragOver(dropInfo)
    End Sub

    Public Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop
        RaiseEvent DoDrop(dropInfo)
    End Sub
End Class
End Namespace
