using System.ComponentModel;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Enthält die Berechtigungs-Context-Typen
    /// </summary>
    public enum ContextType
    {
        /// <summary>
        ///     Enthält Berechtigungs-Contexttypen
        /// </summary>
        None,

        /// <summary>
        ///     Administrator
        /// </summary>
        [Description("Admin")]
        Admin,

        /// <summary>
        ///     Gruppen
        /// </summary>
        [Description("Gruppe")]
        Group,

        /// <summary>
        ///     Ordner
        /// </summary>
        [Description("Ordner")]
        GroupFolder,

        /// <summary>
        ///     Benutzer
        /// </summary>
        [Description("Benutzer")]
        User,

        /// <summary>
        ///     Aufruf aus MapInfo (Kontextmenü, MapBasic): die Manager von 042
        /// </summary>
        ContextClick
    }
}
