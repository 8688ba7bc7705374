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

    Public Property GroupFolder As GroupFolder

    Protected Overrides Function GetIsChecked() As Boolean?
      Return _isChecked
    End Function

    Protected Overrides Sub SetIsChecked(value As Boolean?)
      SetIsChecked(value, True, True)
    End Sub

    Protected Friend Overrides Sub SetIsChecked(value As Boolean?, updateChildren As Boolean, updateParent As Boolean)
      _isChecked = value
      RaisePropertyChanged("IsChecked")
    End Sub

  End Class
End Namespace
