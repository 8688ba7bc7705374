Imports CynoDor.Project.ManagementData

Namespace ImExport.BL
  ''' <summary>
  ''' Filter of the data files exported with a group: a list of entries (name and file patterns).
  ''' </summary>
  Public Class ExportDataFileFilter

    Public Sub New(group As Group)
    End Sub

  End Class

  ''' <summary>
  ''' One named entry of the data file filter.
  ''' </summary>
  Public Class ExportDataFileFilterEntry

    Public Sub New(name As String)
      Me.Name = name
    End Sub

    Public Property Name As String

  End Class
End Namespace
