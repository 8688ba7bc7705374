' Static helpers that pass an exception to a new instance of the shared error Message or Protocol
' class.
Namespace Fehler
Friend Class Message
    Protected Friend Shared Sub Show(ByVal ex As System.Exception)
        Dim ehm As New [Shared].[Error].Message
        ehm.Show(ex)
    End Sub

    Protected Friend Shared Sub Write(ByVal ex As System.Exception)
        Dim ehp As New [Shared].[Error].Protocol
        ehp.Write(ex)
    End Sub
End Class
End Namespace
