' Implements IPlugIn with empty members: InitializeKarteiBl keeps no reference and ExecuteFunction
' does nothing. PlugInFactory falls back to it whenever no plug-in instance was created.
Namespace Developer.PlugIn
''' <summary>
''' Class zum unveränderten durchreichen von Daten
''' </summary>
Friend Class DummyPlugIn
    Implements Contracts.Developer.PlugIn.IPlugIn


    Sub New()

    End Sub

    Public Sub InitializeKarteiBl(karteiBL As Contracts.Developer.IKarteiBl) Implements Contracts.Developer.PlugIn.IPlugIn.InitializeKarteiBl

    End Sub
    Public Sub ExecuteFunction(functionName As String) Implements Contracts.Developer.PlugIn.IPlugIn.ExecuteFunction

    End Sub

End Class
End Namespace
