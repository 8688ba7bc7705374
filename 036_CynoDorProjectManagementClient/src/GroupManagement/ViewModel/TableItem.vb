Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' Entry of the table browser list: a file in a managed file path (FilePath, FileName) or a
  ''' table of a database path (DatabasePath, Schema).
  ''' </summary>
  Public Class TableItem
    Inherits ViewModelBase

    Public Property Name As String
    ''' <summary>
    ''' Full file name for a file entry.
    ''' </summary>
    Public Property FileName As String
    Public Property FilePath As FilePath
    Public Property DatabasePath As DatabasePath
    Public Property Schema As String

    Public Overrides Function ToString() As String
      Return Name
    End Function

  End Class
End Namespace
