' A plug-in receives an IKarteiBl for dialog, GIS and global access, and runs functions by name.
Option Explicit On
Option Strict On

Namespace Developer.PlugIn
    <CLSCompliant(True)>
    Public Interface IPlugIn

#Region "Methoden"

        Sub InitializeKarteiBl(ByVal karteiBl As IKarteiBl)

        Sub ExecuteFunction(ByVal functionName As String)

#End Region

    End Interface
End Namespace
