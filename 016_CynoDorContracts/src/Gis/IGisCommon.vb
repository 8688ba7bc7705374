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

        ''' <summary>
        ''' Is GIS initialized? Both GIS layer versions (031 BaseCommonGis, 032 Common) implement it.
        ''' </summary>
        Property IsInitialized As Boolean

    End Interface
End Namespace
