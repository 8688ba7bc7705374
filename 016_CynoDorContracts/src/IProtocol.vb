' Protocol sink whose one member, Write, takes an exception.
Option Explicit On
Option Strict On

<CLSCompliant(True)>
Public Interface IProtocol
#Region "Properties"

#End Region

#Region "Methoden"

    Sub Write(ByVal ex As Exception)

#End Region

End Interface
