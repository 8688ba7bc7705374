Option Explicit On
Option Strict On

''' <summary>
''' Interface for Messaging
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)>
Public Interface IMessage
#Region "Properties"

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Show error
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Sub Show(ByVal ex As Exception)

    ''' <summary>
    ''' Show error
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <param name="hWnd"></param>
    ''' <remarks></remarks>
    Sub Show(ByVal ex As Exception, ByVal hWnd As IntPtr)

#End Region

End Interface
