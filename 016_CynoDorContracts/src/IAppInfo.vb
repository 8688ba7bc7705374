' Read-only identity of the running application, computer, user and session, plus the log path;
' IGlobals extends it.
Option Explicit On
Option Strict On

<CLSCompliant(True)>
Public Interface IAppInfo
#Region "Properties"
    ReadOnly Property AppName() As String
    ReadOnly Property AppVersion() As String
    ReadOnly Property LogPath() As String
    ReadOnly Property ComputerName() As String
    ReadOnly Property UserName() As String
    ReadOnly Property SessionId() As String
#End Region
End Interface
