using System.ComponentModel;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    /// <summary>
    ///     Layout-Typen see Metadaten
    /// </summary>
    public enum SearchLayoutType
    {
        /// <summary>
        ///     Abhängig von Anzahl der Felder ein oder zweispaltig anzeigen
        /// </summary>
        [Description("Automatisch")]
        Auto,

        /// <summary>
        ///     Nur einspaltig anzeigen
        /// </summary>
        [Description("Einspaltig")]
        SingleColumn
    }
}
