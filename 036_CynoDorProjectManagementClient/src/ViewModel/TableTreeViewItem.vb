Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Tree node of a table (layer) of a group.
  ''' </summary>
  Public Class TableTreeViewItem
    Inherits BaseGroupTreeViewItem

    Private _isChecked As Boolean?

    Public Sub New()
      MyBase.New(Nothing, False)
    End Sub

    Public Sub New(tbl As Table, parent As TreeViewItemViewModel)
      MyBase.New(parent, False)
      Table = tbl
    End Sub

    Public Property Table As Table

    Protected Overrides Function GetIsChecked() As Boolean?
      Return _isChecked
    End Function

    Protected Overrides Sub SetIsChecked(value As Boolean?)
      SetIsChecked(value, False, True)
    End Sub

    Protected Friend Overrides Sub SetIsChecked(value As Boolean?, updateChildren As Boolean, updateParent As Boolean)
      _isChecked = value
      RaisePropertyChanged("IsChecked")
    End Sub

  End Class
End Namespace
