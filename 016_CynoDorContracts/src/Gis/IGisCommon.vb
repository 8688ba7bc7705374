Option Explicit On
Option Strict On

Namespace Gis
    ''' <summary>
    ''' IGisApplication inherits this interface, so HandleQuotes is available on every
    ''' IGisApplication.
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IGisCommon

        Function HandleQuotes(ByVal val As String) As String

    End Interface
End Namespace
