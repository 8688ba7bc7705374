Imports System.Runtime.CompilerServices
Imports MapInfo.Types

Namespace Extensions
Public Module MapBasicApplicationExtensions
    <Extension>
    Public Sub SetGlobalVariable(mbApp As IMapBasicApplication, name As String, value As String)
        ' Any failure is passed on, so the caller knows when the value was not set.
        Try
            mbApp.GetGlobalVariable(name).Value = value
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Module
End Namespace
