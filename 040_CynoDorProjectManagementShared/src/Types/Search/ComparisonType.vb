' Lists the comparison operators a search condition can pick, each tagged through attributes with
' a short symbol and a German label for display.
Imports System.ComponentModel
Imports CynoDor.Project.ManagementData

Namespace Types.Search
    Public Enum ComparisonType
        <ToolTip("=", "gleich")> Equals
        <ToolTip("≠", "ungleich")> NotEquals
        <ToolTip(">", "größer")> GreaterThen
        <ToolTip("≥", "größer oder gleich")> GreaterOrEquals
        <ToolTip("<", "kleiner")> LessThen
        <ToolTip("≤", "kleiner oder gleich")> LessOrEquals
        <ToolTip("≈", "enthält")> [Like]
        <ToolTip("!»", "nicht enthalten")> NotLike
        <ToolTip("in", "in")> [In]
        <ToolTip("↔", "von - bis")> Range
        ''' <summary>
        ''' From here on the members carry only a Description, with no ToolTip symbol; their labels
        ''' name overlap and containment relations.
        ''' </summary>
        <Description("berührt/überlappt")> Intersects
        <Description("enthält")> Contains
        <Description("ist innerhalb")> Within
        <Description("überlappt")> Overlaps
    End Enum
End Namespace
