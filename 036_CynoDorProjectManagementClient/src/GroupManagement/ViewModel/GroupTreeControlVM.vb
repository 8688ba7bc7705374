Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' View model of the group tree of the group management (folders, groups, tables).
  ''' </summary>
  Public Class GroupTreeControlVM
    Inherits ViewModelBase

    Public Property Owner As GroupTreeControl

  End Class
End Namespace
