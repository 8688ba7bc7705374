Imports System.IO
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel

Namespace ImExport.ViewModel
  ''' <summary>
  ''' Drag and drop of the import/export panel: a group dropped on a local folder is exported into
  ''' it (or on an FTP folder: exported and uploaded), a .geozip file dropped on the group tree is
  ''' imported. The dialogs (export/import choices) are opened by the control through the events.
  ''' The selected tab and explorer entries are kept for the next visit of the panel.
  ''' </summary>
  Public Class ImExportControlVM
    Inherits ViewModelBase

    Public Event OpenExportDialog(group As Group, ByRef settings As ExportSettings, path As DirectoryInfo, ByRef result As Boolean)
    Public Event OpenExportFtpDialog(group As Group, ByRef settings As ExportSettings, path As CloudTreeViewItemModelBase, ByRef result As Boolean)
    Public Event OpenImportDialog(reader As Importer, ByRef settings As ImportSettings, ByRef result As Boolean)

    Public Shared Property SelectedExplorerTab As Integer = -1
    Public Shared Property SelectedLocalExplorerEntry As FileExplorerTreeViewItemModelBase
    Public Shared ReadOnly Property SelectedCloudExplorerEntries As New List(Of CloudTreeViewItemModelBase)

    ''' <summary>
    ''' Messages of the last export or import.
    ''' </summary>
    Public ReadOnly Property Messages As New List(Of String)

#Region "Export"
    Public Sub LocalTree_DragOver(dropInfo As IDropInfo)
      If TypeOf dropInfo.Data Is GroupTreeViewItem AndAlso TypeOf dropInfo.TargetItem Is FileExplorerTreeViewItemModelBase Then
        dropInfo.Effects = System.Windows.DragDropEffects.Copy
      End If
    End Sub

    Public Sub LocalTree_Drop(dropInfo As IDropInfo)
      Dim groupItem = TryCast(dropInfo.Data, GroupTreeViewItem)
      Dim target = TryCast(dropInfo.TargetItem, FileExplorerTreeViewItemModelBase)
      If groupItem Is Nothing OrElse target Is Nothing OrElse target.Directory Is Nothing Then Return
      Dim settings As New ExportSettings(groupItem.Group.Name)
      Dim result As Boolean
      RaiseEvent OpenExportDialog(groupItem.Group, settings, target.Directory, result)
      If result Then ExportGroup(groupItem.Group, settings, target.Directory.FullName)
    End Sub

    Public Sub CloudTree_DragOver(dropInfo As IDropInfo)
      If TypeOf dropInfo.Data Is GroupTreeViewItem AndAlso TypeOf dropInfo.TargetItem Is CloudTreeViewItemModelBase Then
        dropInfo.Effects = System.Windows.DragDropEffects.Copy
      End If
    End Sub

    ''' <summary>
    ''' Exports into the temp folder and uploads the package into the FTP folder.
    ''' </summary>
    Public Sub CloudTree_Drop(dropInfo As IDropInfo)
      Dim groupItem = TryCast(dropInfo.Data, GroupTreeViewItem)
      Dim target = TryCast(dropInfo.TargetItem, CloudTreeViewItemModelBase)
      If groupItem Is Nothing OrElse target Is Nothing Then Return
      Dim settings As New ExportSettings(groupItem.Group.Name)
      Dim result As Boolean
      RaiseEvent OpenExportFtpDialog(groupItem.Group, settings, target, result)
      If Not result Then Return
      Dim fileName = ExportGroup(groupItem.Group, settings, Path.GetTempPath())
      Dim cp = target.CloudPath
      Dim ftp As New CynoDor.Shared.Tools.FtpHelper(fileName, Path.Combine(target.FullPath, settings.Filename).Replace("\", "/"), cp.Username, cp.PasswordDecrypt, cp.UseSSL, cp.UsePassive)
      ftp.UploadAsync()
    End Sub

    ''' <summary>
    ''' Writes the package of the group into the folder; returns its file name.
    ''' </summary>
    Public Function ExportGroup(group As Group, settings As ExportSettings, folder As String) As String
      Dim fileName = Path.Combine(folder, settings.Filename)
      Dim exp As New Exporter With {.Settings = settings, .Filename = fileName}
      exp.ExportGroup(group, fileName)
      Messages.Clear()
      Messages.AddRange(exp.Messages)
      Return fileName
    End Function
#End Region

#Region "Import"
    Public Sub GroupTree_DragOver(dropInfo As IDropInfo)
      Dim file = TryCast(dropInfo.Data, FileTreeViewItemModel)
      If file IsNot Nothing AndAlso file.FileInfo.Extension.Equals(".geozip", StringComparison.OrdinalIgnoreCase) Then
        dropInfo.Effects = System.Windows.DragDropEffects.Copy
      End If
    End Sub

    ''' <summary>
    ''' Imports the dropped package into the folder it was dropped on (or at the root).
    ''' </summary>
    Public Sub GroupTree_Drop(info As DragAndDropInfo)
      Dim file = TryCast(info.DropInfo.Data, FileTreeViewItemModel)
      If file Is Nothing Then Return
      Dim reader As New Importer(file.FileInfo.FullName)
      If Not reader.HasImportZipPassword Then Return
      Dim settings As New ImportSettings(Path.GetFileNameWithoutExtension(file.FileInfo.Name))
      Dim result As Boolean
      RaiseEvent OpenImportDialog(reader, settings, result)
      If Not result Then Return
      ImportGroup(reader, settings, TryCast(info.DropInfo.TargetItem, GroupFolderTreeViewItem))
    End Sub

    Public Function ImportGroup(reader As Importer, settings As ImportSettings, targetFolder As GroupFolderTreeViewItem) As Group
      reader.Settings = settings
      If targetFolder IsNot Nothing Then reader.DestinationGroupFolder = targetFolder.GroupFolder
      reader.ImportGroup()
      Messages.Clear()
      Messages.AddRange(reader.Messages)
      Return reader.ImportedGroup
    End Function
#End Region

  End Class
End Namespace
