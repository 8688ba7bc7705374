' No-op IPlugIn that PlugInFactory substitutes when no plug-in could be created, so
' ExecutePlugInFunction always has an object to call.
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Developer.PlugIn

Namespace PlugIn
Friend Class DummyPlugIn
    Implements IPlugIn

    Public Sub InitializeKarteiBl(ByVal karteiBL As IKarteiBl) Implements IPlugIn.InitializeKarteiBl

    End Sub

    Public Sub ExecuteFunction(ByVal functionName As String) Implements IPlugIn.ExecuteFunction

    End Sub
End Class
End Namespace
