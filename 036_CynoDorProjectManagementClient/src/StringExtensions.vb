' Adds IsEmpty to strings; it returns True both for Nothing and for the empty string.
Imports System.Runtime.CompilerServices

Public Module StringExtensions

#Region "Extensions List(Of String)"

    <Extension()>
    Public Function IsEmpty(o As String) As Boolean
        Return String.IsNullOrEmpty(o)
    End Function

#End Region

End Module
