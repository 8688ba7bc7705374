Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' View model over one group (settings of the group control).
  ''' </summary>
  Public Class GroupVM
    Inherits ViewModelBase

  End Class
End Namespace
