' Process-wide static holder that lazily builds the single ClientConfig: from files when
' ConfigFile is set, otherwise from the byte arrays. All source properties must be assigned before
' Client is first read.
Imports CynoDor.Contracts.Update.Config

Public Class Config

    Public Shared Property ApplicationPath As String

    Public Shared ReadOnly Property Client As ClientConfig
        Get
            ' A Nothing result from loading is not cached, so the next read retries. Once an
            ' instance exists, later changes to the source properties are ignored.
            If _client Is Nothing Then
                If ConfigFile.IsNotEmpty(True) Then
                    _client = ClientConfig.Deserialize(CommonConfigFile, ConfigFile)
                Else
                    _client = ClientConfig.DeserializeBytes(CommonConfigBytes, ConfigBytes)
                End If
            End If
            Return _client
        End Get
    End Property
    Private Shared _client As ClientConfig

    Public Shared Property ConfigFile As String

    Public Shared Property CommonConfigFile As String

    Public Shared Property ConfigBytes As Byte()

    Public Shared Property CommonConfigBytes As Byte()

End Class
