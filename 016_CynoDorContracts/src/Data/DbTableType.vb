' Kind of database object that ITable.TableType reports; each value's Description attribute holds
' its display text.
Option Explicit On
Option Strict On

Namespace Data
    <CLSCompliant(True)>
    Public Enum DbTableType As Integer
        <System.ComponentModel.Description("Unbekannt")> Unknown = 0
        <System.ComponentModel.Description("Tabelle")> Table = 1
        <System.ComponentModel.Description("Sicht")> View = 2
    End Enum
End Namespace
