' Combinable trigger events: the values are powers of two, so Insert Or Update gives 3.
Option Explicit On
Option Strict On

Namespace Data
    <CLSCompliant(True), Flags>
    Public Enum TriggerType As Byte
        Insert = 1
        Update = 2
        Delete = 4
    End Enum
End Namespace
