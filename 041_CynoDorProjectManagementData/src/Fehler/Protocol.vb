' Passes each exception to the Write method of a new shared Error.Protocol instance.
Namespace Fehler
Friend Class Protocol

  Public Shared Sub Write(ex As Exception)
    Dim p As New [Shared].Error.Protocol()
    p.Write(ex)
  End Sub

End Class
End Namespace
