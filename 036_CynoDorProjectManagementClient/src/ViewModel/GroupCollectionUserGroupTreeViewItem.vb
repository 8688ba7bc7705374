Imports CynoDor.Project.ManagementData

Namespace ViewModel
  ''' <summary>
  ''' Group collection of a user group in the user management tree.
  ''' </summary>
  Public Class GroupCollectionUserGroupTreeViewItem
    Inherits GroupCollectionTreeViewItem

    Public Sub New(groupCollection As GroupCollection, userGroup As UserGroup)
      MyBase.New(groupCollection)
      Me.UserGroup = userGroup
    End Sub

    ' 042's group collection chooser: the item filled through its properties, and the collection it leaves out (the open one).
    Public Sub New()
    End Sub

    Public Property ExcludingCollectionId As Guid

    ''' <summary>
    ''' Loads the user group's collections, without ExcludingCollectionId, as children (once).
    ''' </summary>
    Public Sub LoadChildrenIfNotLoaded()
      If Children.OfType(Of GroupCollectionTreeViewItem)().Any() Then Return
      Children.Clear()
      Using bl As CynoDor.Project.Management.Shared.ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        For Each gc In bl.GetGroupCollections(Nothing, UserGroup).Where(Function(c) c.GroupCollectionID <> ExcludingCollectionId).OrderBy(Function(c) c.Name)
          Children.Add(New GroupCollectionTreeViewItem(gc) With {.User = User, .UserGroup = UserGroup})
        Next
      End Using
    End Sub

  End Class
End Namespace
