' Adds IsNull to every type; it returns True only when the value is Nothing.
Imports System.Runtime.CompilerServices

Public Module ObjectExtensions

    <Extension()>
    Public Function IsNull(Of T)(o As T) As Boolean
        Return o Is Nothing
    End Function

End Module
