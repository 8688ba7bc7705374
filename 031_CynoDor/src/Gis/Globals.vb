' Holds shared state for the Gis namespace: a table manager, a session id, an en-US culture, a
' temp folder and a logging protocol. TempPath and Protocol build their value on first read and
' reuse it afterwards.
Imports System.IO
Imports System.Globalization
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Extensions
Imports CynoDor.Shared.Tools

Namespace Gis
Public Class Globals

    Private Shared _tempPath As String
    Private Shared _protocol As Protocol

    Protected Friend Shared ReadOnly Property TableManager As New TableManager()
    Protected Friend Shared Property SessionId As String
    Protected Friend Shared ReadOnly Property CultureInfoEn As CultureInfo = CultureInfo.GetCultureInfo("en-US")

    Public Shared ReadOnly Property TempPath As String
        Get
            ' The folder is created only on the first read. If it is deleted later, it is not
            ' recreated, because the cached path is no longer empty.
            If _tempPath.IsNullOrEmpty Then
                _tempPath = Path.Combine(Path.GetTempPath(), "AGIS")
                If Not Directory.Exists(_tempPath) Then Directory.CreateDirectory(_tempPath)
            End If
            Return _tempPath
        End Get
    End Property

    Friend Shared ReadOnly Property Protocol As Protocol
        Get
            If _protocol.IsNull() Then _protocol = New Protocol()
            Return _protocol
        End Get
    End Property

End Class
End Namespace
