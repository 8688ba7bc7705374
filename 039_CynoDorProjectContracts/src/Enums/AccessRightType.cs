using System;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Enthält die Zugriffsrechte
    /// </summary>
    [Flags]
    public enum AccessRightType
    {
        /// <summary>
        ///     Enthält die Zugriffsrechte, wenn keine vorhanden sind
        /// </summary>
        None,

        /// <summary>
        ///     Enthält die Berechtigung zum Lesen des entsprechenden Elements
        /// </summary>
        Read = 1,

        /// <summary>
        ///     Enthält die Berechtigung zum Schreiben des entsprechenden Elements
        /// </summary>
        Write = 2,

        /// <summary>
        ///     Enthält die Berechtigung zum Vererben der Zugriffsrechte
        /// </summary>
        Modify = 4
    }
}
