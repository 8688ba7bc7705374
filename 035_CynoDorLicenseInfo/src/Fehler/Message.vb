Imports CynoDor.Project.Management.Shared

Namespace Fehler
Public Class Message
  ''' <summary>
  ''' Forwards to the shared display.
  ''' </summary>
  Public Shared Sub Show(ByVal ex As Exception)
    ApplicationInfo.GetInfo.Message.Show(ex)
  End Sub
End Class
End Namespace
