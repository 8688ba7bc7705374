namespace CynoDor.Project.Contracts.Constants
{
    /// <summary>
    /// Tool and command codes are passed as decimal strings, not as integers.
    /// </summary>
    public static class MapInfoCallings
    {
        /// <summary>
        ///     DBA=1701 Select-Objekte
        /// </summary>
        public const string Select = "1701";

        /// <summary>
        ///     DBA= 1703 Radius-Select-Werkzeug
        /// </summary>
        public const string SelectCircle = "1703";

        /// <summary>
        ///     DBA= 1722 Select-Rechteck-Werkzeug
        /// </summary>
        public const string SelectRectangle = "1722";

        /// <summary>
        ///     DBA= 1733 Umriss-Select-Werkzeug
        /// </summary>
        public const string SelectPolygon = "1733";

        /// <summary>
        ///     DBA= 1704 Region-Select-Werkzeug
        /// </summary>
        public const string SelectRegion = "1704";

        /// <summary>
        ///     DBA=304 UnSelect
        /// </summary>
        public const string UnSelect = "304";

        /// <summary>
        ///     DBA=311 Invertiert Selektion
        /// </summary>
        public const string InvertSelect = "311";

        /// <summary>
        ///     DBA=306 Find Selection
        /// </summary>
        public const string FindSelection = "306";
    }
}
