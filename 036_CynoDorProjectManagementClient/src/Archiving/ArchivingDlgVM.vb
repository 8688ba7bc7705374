Imports System.ComponentModel
Imports System.IO
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Archiving
  ''' <summary>
  ''' Archiving of a group collection: every group of the collection is exported (group, config,
  ''' macros) into a .geozip in the chosen data directory, and the groups are then moved into the
  ''' chosen group folder. The directory must lie in a path of the path management; for another
  ''' directory a new file path is offered first (OpenDialog).
  ''' </summary>
  Public Class ArchivingDlgVM
    Inherits ViewModelBase

    Public Event OpenDialog(ByRef path As FilePathVI, ByRef result As Boolean)
    Public Event CloseCallingDialog()

    Public Property Owner As ArchivingDlg

    Public Property GroupCollection As GroupCollection

    Private _groupFolder As GroupFolder
    Public Property GroupFolder As GroupFolder
      Get
        Return _groupFolder
      End Get
      Set(value As GroupFolder)
        _groupFolder = value
        RaisePropertyChanged("GroupFolder")
      End Set
    End Property

    Private _dataDirectory As DirectoryInfo
    Public Property DataDirectory As DirectoryInfo
      Get
        Return _dataDirectory
      End Get
      Set(value As DirectoryInfo)
        _dataDirectory = value
        RaisePropertyChanged("DataDirectory")
      End Set
    End Property

    ''' <summary>
    ''' The managed file paths as roots of the directory tree the archive folder is chosen in.
    ''' </summary>
    Public ReadOnly Property Directories As List(Of Controls.FileExplorer.ViewModel.DirectoryTreeViewItemModel)
      Get
        Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
          Return bl.GetFilePath.ToList().Where(Function(fp) fp.NetworkPath.IsNotEmpty AndAlso Directory.Exists(fp.NetworkPath)).
            Select(Function(fp) New Controls.FileExplorer.ViewModel.DirectoryTreeViewItemModel(New DirectoryInfo(fp.NetworkPath), Nothing)).ToList()
        End Using
      End Get
    End Property

    Private _isWorking As Boolean
    Public Property IsWorking As Boolean
      Get
        Return _isWorking
      End Get
      Set(value As Boolean)
        _isWorking = value
        RaisePropertyChanged("IsWorking")
      End Set
    End Property

    ''' <summary>
    ''' Files written by the last Archive run.
    ''' </summary>
    Public ReadOnly Property ArchiveFiles As New List(Of String)

    Public Sub ArchiveAsync()
      If GroupCollection Is Nothing OrElse DataDirectory Is Nothing Then
        Helper.MessageBoxWarning("Bitte ein Verzeichnis für das Archiv wählen.")
        Return
      End If
      If Not EnsureManagedPath() Then Return
      IsWorking = True
      Dim worker As New BackgroundWorker
      AddHandler worker.DoWork, Sub(s, e) Archive()
      AddHandler worker.RunWorkerCompleted, Sub(s, e)
                                              IsWorking = False
                                              If e.Error IsNot Nothing Then
                                                Fehler.Message.Show(e.Error)
                                              Else
                                                RaiseEvent CloseCallingDialog()
                                              End If
                                            End Sub
      worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Exports each group of the collection to "&lt;collection&gt;_&lt;group&gt;.geozip" in DataDirectory and
    ''' moves the groups into GroupFolder (when one is chosen).
    ''' </summary>
    Public Sub Archive()
      ArchiveFiles.Clear()
      Dim groupIds As List(Of Guid)
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        Dim gc = bl.GetGroupCollection(GroupCollection.GroupCollectionID)
        gc.GroupCollectionGroup.LazyLoad()
        groupIds = gc.GroupCollectionGroup.Where(Function(gcg) gcg.Group IsNot Nothing).Select(Function(gcg) gcg.Group.GroupID).ToList()
      End Using
      For Each groupId In groupIds
        Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
          Dim grp = bl.GetGroup(groupId)
          Dim settings As New ExportSettings(GroupCollection.Name & "_" & grp.Name) With {.DoOverwriteExport = True}
          Dim fileName = Path.Combine(DataDirectory.FullName, settings.Filename)
          Dim exp As New Exporter With {.Settings = settings, .Filename = fileName}
          exp.ExportGroup(grp, fileName)
          ArchiveFiles.Add(fileName)
          If GroupFolder IsNot Nothing Then
            grp.GroupFolder = bl.DataStore.GroupFolder.First(Function(gf) gf.GroupFolderID = GroupFolder.GroupFolderID)
            bl.SaveChanges()
          End If
        End Using
      Next
    End Sub

    ''' <summary>
    ''' True when DataDirectory lies in a path of the path management, or the user added one for it.
    ''' </summary>
    Private Function EnsureManagedPath() As Boolean
      Using bl As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        If bl.GetFilePath.ToList().Any(Function(fp) fp.NetworkPath.IsNotEmpty AndAlso DataDirectory.FullName.StartsWithIC(fp.NetworkPath)) Then Return True
      End Using
      Dim newPath = New FilePathVI(FilePath.CreateFilePath(Guid.NewGuid, DataDirectory.Name, DataDirectory.FullName))
      Dim result As Boolean
      RaiseEvent OpenDialog(newPath, result)
      Return result
    End Function

  End Class
End Namespace
