Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace PathManagement.ViewModel
  ''' <summary>
  ''' Row of the file path list in the path management.
  ''' </summary>
  Public Class FilePathItem
    Inherits ViewModelBase

    Public Property FilePath As FilePath

  End Class
End Namespace
