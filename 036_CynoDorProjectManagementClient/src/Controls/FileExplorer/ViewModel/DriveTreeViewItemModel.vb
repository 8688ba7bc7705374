' Tree node for one drive, created under a computer node. Its display name, icon and directory all
' come from the DriveInfo it wraps, and the name is worked out once and then cached. The first
' read of Children runs LoadFilesAndDirectories on the drive's root directory. Subfolders without
' the System attribute become DirectoryTreeViewItemModel nodes. If DoLoadFiles is set, root files
' become FileTreeViewItemModel nodes. Both groups are sorted by name. A failure shows up in the
' tree as an error node rather than as an exception.
Imports System.Collections.ObjectModel
Imports System.IO
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.Windows.ViewModel

Namespace Controls.FileExplorer.ViewModel
Public Class DriveTreeViewItemModel : inherits FileExplorerTreeViewItemModelBase

#Region "Constructors"

    ''' <summary>
    ''' Defaults: files are not loaded, names are editable and there is no filter. The base
    ''' constructor gets False for isExpandedInitialy.
    ''' </summary>
    Public Sub New(drive As DriveInfo, parent As ComputerTreeViewItemModel)
        Me.New(drive, parent, False, True, String.Empty)
    End Sub

    Public Sub New(drive As DriveInfo, parent As ComputerTreeViewItemModel, loadFiles As Boolean, isEditable As Boolean, filter As String)
        MyBase.New(parent, False, loadFiles, isEditable, filter)
        Me.DriveInfo = drive
    End Sub

#End Region

#Region "Properties"

    Private _driveInfo As DriveInfo
    Public Property DriveInfo As DriveInfo
        Get
            Return Me._driveInfo
        End Get
        Set(ByVal value As DriveInfo)
            Me._driveInfo = value
        End Set
    End Property

    Public ReadOnly Property ImageSource() As String
        Get
            ' The icon path depends only on DriveType. CDRom and Network have their own images,
            ' and every other type uses the generic drive image.
            Select Case DriveInfo.DriveType
                Case DriveType.CDRom
                    Return "..\..\Images\drive_cd.png"
                Case DriveType.Network
                    Return "..\..\Images\drive_network.png"
                Case Else
                    Return "..\..\Images\drive.png"
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' The name is cached after the first read, so a later change to the volume label does
            ' not show.
            If Me._name Is Nothing Then

                Dim label As String = Nothing
                ' Reading VolumeLabel can fail with an IOException, for example on a drive that is
                ' not ready. The node then falls back to the bare drive name. Other exception
                ' types propagate.
                Try
                    label = DriveInfo.VolumeLabel
                Catch ex As IOException
                    label = Nothing
                End Try
                If Not String.IsNullOrEmpty(label) Then
                    ' For example, label "Data" on drive "D:\" gives "Data (D:\)".
                    Me._name = String.Format("{0} ({1})", label, DriveInfo.Name)
                Else
                    Me._name = DriveInfo.Name
                End If
            End If
            Return Me._name
        End Get
    End Property

    Public Overrides ReadOnly Property Directory As DirectoryInfo
        Get
            Return DriveInfo.RootDirectory
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Sub LoadFilesAndDirectories()
        Try
            ' The collection has to be assigned before any read of Children. The Children getter
            ' calls this method while the stored collection is Nothing, so reading it first would
            ' recurse.
            Children = New ObservableCollection(Of TreeViewItemViewModel)()

            'dirs
            For Each itm As DirectoryInfo In DriveInfo.RootDirectory.GetDirectories() _
            .Where(Function(di1) Not (di1.Attributes And FileAttributes.System) = FileAttributes.System) _
            .OrderBy(Function(d) d.Name)
                ' Each subfolder node inherits this node's filter, file-loading and editability
                ' settings.
                Children.Add(New DirectoryTreeViewItemModel(itm, Me) With {.FileFilter = FileFilter, .DoLoadFiles = DoLoadFiles, .IsEditable = IsEditable})
            Next

            If DoLoadFiles = True Then

                'files
                Dim files As IOrderedEnumerable(Of FileInfo)

                ' IsEmpty is True for both Nothing and "". In either case all files are listed;
                ' otherwise FileFilter is used as the GetFiles search pattern.
                If FileFilter.IsEmpty = True Then
                    files = DriveInfo.RootDirectory.GetFiles().OrderBy(Function(d) d.Name)
                Else
                    files = DriveInfo.RootDirectory.GetFiles(FileFilter).OrderBy(Function(d) d.Name)
                End If

                For Each file As FileInfo In files
                    Children.Add(New FileTreeViewItemModel(file, Me) With {.DoLoadFiles = DoLoadFiles, .IsEditable = IsEditable})
                Next
            End If

        Catch ex As Exception
            ' Children added before the failure stay in place, so the list may be partial with the
            ' error node at its end.
            Children.Add(New ErrorMessageTreeViewItemModel(ex, Me))
        End Try
    End Sub

#End Region

End Class
End Namespace
