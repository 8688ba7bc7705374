namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    /// Der Benutzer-Zustand in der Gruppe
    /// </summary>
    public enum GroupUserState
    {
        /// <summary>
        /// Ändern, Schreiben und Lesen
        /// </summary>
        Modify = 1,
        /// <summary>
        /// Schreiben und Lesen
        /// </summary>
        Write = 2,
        /// <summary>
        /// Lesen
        /// </summary>
        Read = 3
    }
}
