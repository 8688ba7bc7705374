Imports CynoDor.Project.Management.Shared

Namespace Fehler
Public Class Protocol
  ''' <summary>
  ''' Forwards to the shared protocol.
  ''' </summary>
  Public Shared Sub Write(ByVal ex As Exception)
    ApplicationInfo.GetInfo.Protocol.Write(ex)
  End Sub
End Class
End Namespace
