Imports CynoDor.Contracts

''' <summary>
''' Leitet die Debug- und Protokollausgabe der UpdateBaseLib (009 Globals.GetInfo) an Debug und
''' Protocol der ApplicationInfo weiter; ApplicationInfo.GetInfo setzt sie beim Start.
''' </summary>
Friend Class UpdateLibLog
    Implements IDebug, IProtocol

    Private ReadOnly _appInfo As ApplicationInfo

    Public Sub New(appInfo As ApplicationInfo)
        _appInfo = appInfo
    End Sub

    Public Sub Write(ex As Exception, Optional category As String = Nothing) Implements IDebug.Write
        _appInfo.Debug.Write(ex, category)
    End Sub

    Public Sub Write(message As String, Optional category As String = Nothing) Implements IDebug.Write
        _appInfo.Debug.Write(message, category)
    End Sub

    Private Sub WriteProtocol(ex As Exception) Implements IProtocol.Write
        _appInfo.Protocol.Write(ex)
    End Sub
End Class
