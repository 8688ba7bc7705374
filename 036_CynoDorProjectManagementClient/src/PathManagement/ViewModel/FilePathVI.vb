Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace PathManagement.ViewModel
  ''' <summary>
  ''' View item over a FilePath row of the path management.
  ''' </summary>
  Public Class FilePathVI
    Inherits ViewModelBase

    Public Sub New(source As FilePath)
      Me.Source = source
    End Sub

    Public Property Source As FilePath

  End Class
End Namespace
