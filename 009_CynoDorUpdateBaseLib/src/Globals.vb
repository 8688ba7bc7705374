Imports System.IO
Imports System.ServiceModel
Imports CynoDor.Contracts
Imports CynoDor.UpdateBaseLib.UpdateService

''' <summary>
''' Globale Daten der UpdateBaseLib: Debug-/Protokollausgabe und der Client des Update-Dienstes.
''' Die Anwendung (040 ApplicationInfo) setzt beim Start GetInfo.Debug/Protocol auf ihre eigenen;
''' ohne sie schreibt die Bibliothek in UpdateClient.log (ClientConfig.GetLogFilePath).
''' </summary>
Public Module Globals

    Private ReadOnly _info As New UpdateLibInfo

    Public Function GetInfo() As UpdateLibInfo
        Return _info
    End Function

    ''' <summary>
    ''' Jeder Zugriff liefert einen neuen Client (der Aufrufer gibt ihn mit Using frei). Die Adresse kommt aus
    ''' ClientConfig.UpdateServiceUrl; ist sie leer, gilt der Client-Endpunkt aus der Anwendungskonfiguration.
    ''' </summary>
    Public ReadOnly Property UpdateServiceClient As UpdateServiceClient
        Get
            Dim url As String = Config.Client.UpdateServiceUrl
            If String.IsNullOrEmpty(url) Then Return New UpdateServiceClient()
            Return New UpdateServiceClient(New BasicHttpBinding With {.MaxReceivedMessageSize = 131072}, New EndpointAddress(url))
        End Get
    End Property

End Module

''' <summary>
''' Debug- und Protokollziel der UpdateBaseLib.
''' </summary>
Public Class UpdateLibInfo
    Public Property Debug As IDebug = New UpdateClientLog
    Public Property Protocol As IProtocol = New UpdateClientLog
End Class

''' <summary>
''' Schreibt Meldungen und Fehler in UpdateClient.log im Anwendungsverzeichnis (ohne Anwendungsverzeichnis in den Trace).
''' </summary>
Public Class UpdateClientLog
    Implements IDebug, IProtocol

    Public Sub Write(ex As Exception, Optional category As String = Nothing) Implements IDebug.Write
        Write(ex.ToString, category)
    End Sub

    Public Sub Write(message As String, Optional category As String = Nothing) Implements IDebug.Write
        Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", Now, If(String.IsNullOrEmpty(category), "", category & ": "), message)
        If String.IsNullOrEmpty(Config.ApplicationPath) Then
            Trace.WriteLine(line)
        Else
            SyncLock Me
                File.AppendAllText(Config.Client.GetLogFilePath, line & Environment.NewLine)
            End SyncLock
        End If
    End Sub

    Private Sub WriteProtocol(ex As Exception) Implements IProtocol.Write
        Write(ex, "Fehler")
    End Sub

End Class
