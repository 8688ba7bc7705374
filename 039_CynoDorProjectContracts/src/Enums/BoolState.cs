using System;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Bool-State für Meta-Data
    /// </summary>
    [Flags]
    public enum BoolState
    {
        /// <summary>
        ///     Nicht definiert
        /// </summary>
        Undefined,

        /// <summary>
        ///     False
        /// </summary>
        False,

        /// <summary>
        ///     True
        /// </summary>
        True,

        /// <summary>
        ///     Ist gesperrt
        /// </summary>
        Locked = 4,

        /// <summary>
        ///     Gesperrt bei False
        /// </summary>
        FalseLocked = False | Locked,

        /// <summary>
        ///     Gesperrt bei True
        /// </summary>
        TrueLocked = True | Locked
    }
}
