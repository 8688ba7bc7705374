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
        ' The kinds the schema definitions of the project management (041 Tables.*) give their relations
        Identification = 5
        ForeignKey = 6
        TabDef = 7
        BasedOn = 8
        ParentChild = 9
        OneToOne = 10
        OneToOneWithParent = 11
        OneToN = 12
        OneToMany = 13
        OneToManyWithParent = 14
        ManyToOne = 15
        ManyToManyWithParent = 16
    End Enum
End Namespace
