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

  End Class
End Namespace
