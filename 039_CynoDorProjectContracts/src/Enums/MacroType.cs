using System.ComponentModel;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    /// Der Typ aues Eintrags in der Metadatentabelle
    /// </summary>
    public enum MacroType
    {
        /// <summary>
        /// Unbekannt
        /// </summary>
        [Description("Unbekannt")]
        Unknown = 0,

        /// <summary>
        /// Ein Mapbasic Makro
        /// </summary>
        [Description("Makro")]
        Macro = 1,

        /// <summary>
        /// Ein Thema
        /// </summary>
        [Description("Thema")]
        Theme = 2,

        /// <summary>
        /// Eine Mapinfo-Sicht
        /// </summary>
        [Description("Ansicht")]
        NamedView = 3,

        /// <summary>
        /// Eine neue Legenden-Darstellung
        /// </summary>
        [Description("Darstellung")]
        Style = 5,

        /// <summary>
        /// die neue Suchmakrofunktion
        /// </summary>
        [Description("Suche")]
        Search = 7,

        /// <summary>
        /// Mapinfo-Fenstersatz
        /// </summary>
        [Description("Fenster-Set")]
        WindowSet = 8,

        /// <summary>
        /// Ploteinstellungen
        /// </summary>
        [Description("Plotkonfiguration")]
        PlotConfig = 10
    }
}
