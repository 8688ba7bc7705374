' Adds a DebugInfo extension to GcfControlInfo that formats the control's type and ID as a message
' prefix.
Imports CynoDor.Developer
Imports System.Runtime.CompilerServices

Namespace Extensions
Public Module DeveloperExtensions

    <Extension()>
    Public Function DebugInfo(info As GcfControlInfo) As String
        ' The text ends with a colon and a space so a message can be appended directly.
        Return String.Format("Control [Typ: {0}, ID {1}]: ", info.Typ, info.Id)
    End Function


End Module
End Namespace
