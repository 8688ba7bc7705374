Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Archiving
  Public Class NewGroupDlgVM
    Inherits ViewModelBase

  End Class
End Namespace
