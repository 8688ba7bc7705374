' Exposes one settable IGisData and one read-only IGisApplication through a single interface.
Option Strict On
Option Explicit On

Namespace Gis
    <CLSCompliant(True)>
    Public Interface IGisMain

        Property GisData As IGisData
        ReadOnly Property GisApplication As IGisApplication
    End Interface
End Namespace
