' Enumerates the kinds of link a search can use: joins, overlap and containment relations, and
' further named kinds. German Description labels sit on the first ten members only.
Imports System.ComponentModel
Namespace Types.Search
    Public Enum LinkType
        <Description("")> None
        <Description("=")> JOIN
        <Description("Mehrfachverküpfung")> MULTIJOIN
        <Description("berührt/überlappt")> INTERSECTS
        <Description("enthält")> CONTAINS
        <Description("ist innerhalb")> WITHIN
        <Description("CENTROIDWITHIN")> CENTROIDWITHIN
        <Description("CONTAINSCENTROID")> CONTAINSCENTROID
        <Description("Basisverknüpfung")> BASE
        <Description("überlappt")> OVERLAPS
        ''' <summary>
        ''' Members from here on have no Description attribute, so a lookup of that attribute finds
        ''' nothing for them.
        ''' </summary>
        InnerJoin
        OuterJoin
        LeftJoin
        RightJoin
        ' Names 036 (CynoDor.Management) uses.
        SELF_REFERENCING
        SINGLE_VALUE
        SPATIAL
        SPATIAL2
        POLYGON
        POLYGON_REVERSE
        Table
        List
        Self
        BaseRelations
        Undefined
    End Enum
End Namespace
