' Returns control entries matching a filter string as an array, and gives the file path.
Option Explicit On
Option Strict On

Namespace Developer
    <CLSCompliant(True)>
    Public Interface IGcfInfo

#Region "Methoden"
        Function GetControlInfos(ByVal filter As String) As IGcfControlInfo()

        Function GetGcfPath() As String
#End Region

    End Interface
End Namespace
