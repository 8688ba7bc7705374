using System.ComponentModel;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Liste aller Linktypen
    /// </summary>
    public enum LinkType
    {
        /// <summary>
        ///     Keine Verknüpfungsartangegeben
        /// </summary>
        [Description("")] None,

        /// <summary>
        ///     IS EQUAL TO
        /// </summary>
        [Description("=")] Join,

        /// <summary>
        ///     MULTI JOIN CLAUSE
        /// </summary>
        [Description("Mehrfachverküpfung")] MultiJoin,

        /// <summary>
        ///     INTERSECTS?
        /// </summary>
        [Description("berührt/überlappt")] Intersects,

        /// <summary>
        ///     Contains?
        /// </summary>
        [Description("enthält")] Contains,

        /// <summary>
        ///     Within?
        /// </summary>
        [Description("ist innerhalb")] Within,

        /// <summary>
        ///     Within with Centroid?
        /// </summary>
        [Description("CentroidWithin")] CentroidWithin,

        /// <summary>
        ///     Contains with Centroid?
        /// </summary>
        [Description("ContainsCentroid")] ContainsCentroid,

        /// <summary>
        ///     Basislink (wird nicht benutzt)
        /// </summary>
        [Description("Basisverknüpfung")] Base,

        /// <summary>
        ///     Overlaps?
        /// </summary>
        [Description("überlappt")] Overlaps,
        /// <summary>
        /// InnerJoin, OuterJoin, LeftJoin and RightJoin have no Description, unlike the earlier
        /// members.
        /// </summary>
        InnerJoin,
        OuterJoin,
        /// <summary>
        /// The implicit values continue after Overlaps (9), so InnerJoin is 10, OuterJoin 11,
        /// LeftJoin 12 and RightJoin 13.
        /// </summary>
        LeftJoin,
        /// <summary>
        /// Inserting a member before this point shifts every later value.
        /// </summary>
        RightJoin
    }
}
