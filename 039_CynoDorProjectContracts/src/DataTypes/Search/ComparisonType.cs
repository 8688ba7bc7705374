using System.ComponentModel;
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    /// <summary>
    ///     Arten von Suchabfragen
    /// </summary>
    public enum ComparisonType
    {
        /// <summary>
        ///     ==
        /// </summary>
        [ToolTip("=", "gleich")]
        Equals,

        /// <summary>
        ///     Ungleich
        /// </summary>
        [ToolTip("≠", "ungleich")]
        NotEquals,

        /// <summary>
        ///     Größer als
        /// </summary>
        [ToolTip(">", "größer")]
        GreaterThen,

        /// <summary>
        ///     Größer oder Gleich
        /// </summary>
        [ToolTip("≥", "größer oder gleich")]
        GreaterOrEquals,

        /// <summary>
        ///     Kleiner als
        /// </summary>
        [ToolTip("<", "kleiner")]
        LessThen,

        /// <summary>
        ///     Kleiner als
        /// </summary>
        [ToolTip("≤", "kleiner oder gleich")]
        LessOrEquals,

        /// <summary>
        ///     LIKE
        /// </summary>
        [ToolTip("≈", "enthält")]
        Like,

        /// <summary>
        ///     NOT LIKE
        /// </summary>
        [ToolTip("!»", "nicht enthalten")]
        NotLike,

        /// <summary>
        ///     IN
        /// </summary>
        [ToolTip("in", "in")]
        In,

        /// <summary>
        ///     BETWEEN oder AND
        /// </summary>
        [ToolTip("↔", "von - bis")]
        Range,

        /// <summary>
        ///     INTERSECTS?
        /// </summary>
        [Description("berührt/überlappt")]
        Intersects,

        /// <summary>
        ///     Contains?
        /// </summary>
        [Description("enthält")]
        Contains,

        /// <summary>
        ///     Within?
        /// </summary>
        [Description("ist innerhalb")]
        Within,

        /// <summary>
        ///     Overlaps?
        /// </summary>
        [Description("überlappt")]
        Overlaps
    }
}
