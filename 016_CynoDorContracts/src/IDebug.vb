' Debug output for an exception or a message, each with an optional category that defaults to
' Nothing.
Option Explicit On
Option Strict On

<CLSCompliant(True)>
Public Interface IDebug

#Region "Methoden"

    Sub Write(ByVal ex As Exception, Optional ByVal category As String = Nothing)

    Sub Write(ByVal message As String, Optional ByVal category As String = Nothing)

#End Region

End Interface
