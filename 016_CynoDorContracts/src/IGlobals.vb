' Adds the application path and the message, protocol and debug services to IAppInfo;
' IKarteiBl.Globals exposes it.
Option Explicit On
Option Strict On

<CLSCompliant(True)>
Public Interface IGlobals
    Inherits IAppInfo

#Region "Properties"
    ReadOnly Property AppPath() As String
    ReadOnly Property Message() As IMessage
    ReadOnly Property Protocol() As IProtocol
    ReadOnly Property Debug() As IDebug
#End Region
End Interface
