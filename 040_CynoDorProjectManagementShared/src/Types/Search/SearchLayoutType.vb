' Names the layout choices for a search, labelled in German: automatic, single-column or
' multi-column.
Imports System.ComponentModel

Namespace Types.Search
    Public Enum SearchLayoutType
        <Description("Automatisch")> Auto
        <Description("Einspaltig")> SingleColumn
        <Description("Mehrspaltig")> MultiColumn
    End Enum
End Namespace
