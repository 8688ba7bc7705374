using System.ComponentModel;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Sondertabellen.
    /// </summary>
    public enum TableType
    {
        /// <summary>
        ///     Leer, wie alle anderen Tabellen.
        /// </summary>
        [Description("")] None,

        /// <summary>
        ///     Eine Dokumentverwaltungstabelle.
        /// </summary>
        [Description("Dokumentverwaltung")] Dokumentverwaltung,

        /// <summary>
        ///     Wird bis CynoDor-Project 7.2 benutzt (die neuen Steuertabellen sind statt Tabelle Metadaten)
        /// </summary>
        [Description("Steuertabelle")] Steuertabelle,

        /// <summary>
        ///     DV - CAD - Bibliothek
        /// </summary>
        [Description("Zellbibliothek")] Zellbibliothek,

        /// <summary>
        ///     Styles
        /// </summary>
        [Description("Styles")] Styles
    }
}
