namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Der Objektzustand von EF-Entities
    /// </summary>
    public enum ObjectState
    {
        /// <summary>
        ///     Entität unverändert.
        /// </summary>
        Unchanged,

        /// <summary>
        ///     Entität ist neu.
        /// </summary>
        Added,

        /// <summary>
        ///     Entität ist verändert.
        /// </summary>
        Modified,

        /// <summary>
        ///     Entität ist gelöscht.
        /// </summary>
        Deleted
    }
}
