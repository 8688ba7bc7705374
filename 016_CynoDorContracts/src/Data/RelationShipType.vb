Option Explicit On
Option Strict On

Namespace Data
    <CLSCompliant(True)>
    Public Enum RelationShipType As Byte
        ''' <summary>
        ''' Stored as Byte. None is 0, which is also the value of an unset field.
        ''' </summary>
        None = 0
        ReferentielleIntegritaet = 1
        AktualisierungsWeitergabe = 2
        LoeschWeitergabe = 3
        LoeschUndAktualisierungsWeitergabe = 4
    End Enum
End Namespace
