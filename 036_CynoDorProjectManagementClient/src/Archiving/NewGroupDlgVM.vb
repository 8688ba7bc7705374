Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Archiving
  ''' <summary>
  ''' New group folder below a parent folder (or at the root): OK creates it with the next free
  ''' order of the parent and saves it.
  ''' </summary>
  Public Class NewGroupDlgVM
    Inherits ViewModelBase

    Private _parentFolder As GroupFolderTreeViewItem

    Private _name As String
    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)
        _name = value
        RaisePropertyChanged("Name")
      End Set
    End Property

    ''' <summary>
    ''' The folder OK created; Nothing until then.
    ''' </summary>
    Public Property NewGroupFolder As GroupFolder

    Public Sub Init(proposalName As String, parentFolder As GroupFolderTreeViewItem)
      Name = proposalName
      _parentFolder = parentFolder
    End Sub

    Public Sub ExecuteOkCommand()
      If String.IsNullOrWhiteSpace(Name) Then Throw New ArgumentException("Bitte einen Namen eingeben.")
      Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Dim bl As New GroupAndFolderBL(store)
        Dim parent As GroupFolder = If(_parentFolder Is Nothing OrElse _parentFolder.GroupFolder Is Nothing, Nothing, bl.GetGroupFolder(_parentFolder.GroupFolder.GroupFolderID))
        Dim siblings = If(parent Is Nothing, bl.GetGroupFolders().Where(Function(gf) gf.Parent Is Nothing), bl.GetGroupFoldersByParent(parent)).ToList()
        Dim folder = GroupFolder.CreateGroupFolder(Guid.NewGuid, Name.Trim, If(siblings.Count = 0, 1, siblings.Max(Function(gf) gf.Order) + 1))
        folder.Parent = parent
        store.AddToGroupFolder(folder)
        store.SaveChanges()
        NewGroupFolder = folder
      End Using
    End Sub

  End Class
End Namespace
