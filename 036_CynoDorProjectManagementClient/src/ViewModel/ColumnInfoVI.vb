Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' View item over a ColumnInfo row (column settings of a table).
  ''' </summary>
  Public Class ColumnInfoVI
    Inherits ViewModelBase

    Public Sub New(columnInfo As ColumnInfo)
      Me.ColumnInfo = columnInfo
    End Sub

    Public Property ColumnInfo As ColumnInfo

  End Class
End Namespace
