using System.Diagnostics.CodeAnalysis;

namespace CynoDor.Project.Contracts.Constants
{
    /// <summary>
    ///     Messages
    /// </summary>
    [SuppressMessage("ReSharper", "InconsistentNaming")]
    public static class Messages
    {
        /*Error*/

        /// <summary>
        ///     Folgende Information wurde in der Konfigurationsdatei nicht gefunden: Tabelle {0}: {1}
        /// </summary>
        public const string Err0018 = "Folgende Information wurde in der Konfigurationsdatei nicht gefunden:{0}" +
                                      "Tabelle {1}: {2}";

        /// <summary>
        ///     {0} ist ungültig. Nur {1}, {2}, {3}, {4}, {5} und {6} sind erlaubt!
        /// </summary>
        public const string Err0041 = "{0} ist ungültig. Nur {1}, {2}, {3}, {4}, {5} und {6} sind erlaubt!";

        /// <summary>
        ///     {0} ist nicht im Link {1} vorhanden!
        /// </summary>
        public const string Err0042 = "{0} ist nicht im Link {1} vorhanden!";

        /// <summary>
        ///     Die im MultiJoin angebebene Tabelle {0} wurde nicht gefunden!
        /// </summary>
        public const string Err0043 = "Die im MultiJoin angebebene Tabelle {0} wurde nicht gefunden!";
    }
}
