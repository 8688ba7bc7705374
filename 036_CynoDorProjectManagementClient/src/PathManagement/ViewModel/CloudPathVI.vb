Imports System.Collections.ObjectModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace PathManagement.ViewModel
  ''' <summary>
  ''' View item over a CloudPath row (FTP path) of the path management.
  ''' </summary>
  Public Class CloudPathVI
    Inherits ViewModelBase

    Public Sub New(source As CloudPath)
      Me.Source = source
    End Sub

    Public Property Source As CloudPath

  End Class
End Namespace
