Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Tree node of a group folder; its children are the sub folders and the groups of the folder.
  ''' </summary>
  Public Class GroupFolderTreeViewItem
    Inherits BaseGroupTreeViewItem

    Private _isChecked As Boolean?

    Public Sub New()
      MyBase.New(Nothing, True)
    End Sub

    Public Sub New(lazyLoad As Boolean)
      MyBase.New(Nothing, lazyLoad)
    End Sub

    Public Sub New(lazyLoad As Boolean, userNameToReplace As String)
      MyBase.New(Nothing, lazyLoad)
      Me.UserNameToReplace = userNameToReplace
    End Sub

    Public Property UserNameToReplace As String

    Private _groupFolder As GroupFolder
    Public Property GroupFolder As GroupFolder
      Get
        Return _groupFolder
      End Get
      Set(value As GroupFolder)
        _groupFolder = value
        RaisePropertyChanged("GroupFolder")
        RaisePropertyChanged("Name")
      End Set
    End Property

    Public Overrides Property AliasName As String = String.Empty

    Public Overrides Property Name As String
      Get
        If GroupFolder Is Nothing Then Return BaseTreeViewItem.EmptyItemName
        Return GroupFolder.Name
      End Get
      Set(value As String)
        ' Empty names are ignored, as for groups.
        If GroupFolder IsNot Nothing AndAlso Not String.IsNullOrEmpty(value) Then
          GroupFolder.Name = value
          RaisePropertyChanged("Name")
        End If
      End Set
    End Property

    Public Overrides Property Order As Integer
      Get
        If GroupFolder Is Nothing Then Return -1
        Return GroupFolder.Order
      End Get
      Set(value As Integer)
        If GroupFolder IsNot Nothing Then GroupFolder.Order = value
      End Set
    End Property

    Public Overrides ReadOnly Property Id As Guid
      Get
        If GroupFolder Is Nothing Then Return Guid.Empty
        Return GroupFolder.GroupFolderID
      End Get
    End Property

    Public Overrides ReadOnly Property Hierarchy As Integer = 1

    Public Overrides ReadOnly Property ImgSource As String
      Get
        Return "pack://application:,,,/CynoDor.Management;component/Images/workbook.png"
      End Get
    End Property

    ''' <summary>
    ''' Sub folders and groups of the folder, ordered together by Order.
    ''' </summary>
    Protected Overrides Sub LoadChildren()
      If GroupFolder Is Nothing Then Exit Sub
      Using helper As New GroupManagement.ViewModel.GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)
        For Each child In helper.GetChildrenOf(GroupFolder, LoadHiddenTables)
          child.Parent = Me
          Children.Add(child)
        Next
      End Using
    End Sub

    ''' <summary>
    ''' Numbers the sub folders and groups in their tree order, starting at firstOrder, and saves.
    ''' </summary>
    Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
      Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Dim bl As New GroupAndFolderBL(store)
        Dim order = firstOrder
        For Each child In Children.OfType(Of BaseGroupTreeViewItem)()
          If child.Parent IsNot Me Then child.Parent = Me
          If TypeOf child Is GroupFolderTreeViewItem Then
            Dim gf = bl.GetGroupFolder(child.Id)
            If gf IsNot Nothing Then gf.Order = order
          ElseIf TypeOf child Is GroupTreeViewItem Then
            Dim grp = bl.GetGroup(child.Id)
            If grp IsNot Nothing Then grp.Order = order
          End If
          child.Order = order
          order += 1
        Next
        store.SaveChanges()
      End Using
      RaisePropertyChanged("Children")
    End Sub

    ''' <summary>
    ''' Checked when all children are checked, unchecked when none is, else undetermined (Nothing).
    ''' </summary>
    Public Sub VerifyCheckStateAsync()
      Dim states = Children.OfType(Of BaseGroupTreeViewItem)().Select(Function(c) c.IsChecked).Distinct().ToList()
      Dim state As Boolean? = If(states.Count = 1, states(0), Nothing)
      SetIsChecked(state, False, True)
    End Sub

    Protected Overrides Function GetIsChecked() As Boolean?
      Return _isChecked
    End Function

    Protected Overrides Sub SetIsChecked(value As Boolean?)
      SetIsChecked(value, True, True)
    End Sub

    Protected Friend Overrides Sub SetIsChecked(value As Boolean?, updateChildren As Boolean, updateParent As Boolean)
      If Nullable.Equals(value, _isChecked) Then Exit Sub
      _isChecked = value
      If updateChildren AndAlso value.HasValue Then
        For Each child In Children.OfType(Of BaseGroupTreeViewItem)()
          child.SetIsChecked(value, True, False)
        Next
      End If
      If updateParent AndAlso TypeOf Parent Is GroupFolderTreeViewItem Then CType(Parent, GroupFolderTreeViewItem).VerifyCheckStateAsync()
      RaisePropertyChanged("IsChecked")
    End Sub

  End Class
End Namespace
