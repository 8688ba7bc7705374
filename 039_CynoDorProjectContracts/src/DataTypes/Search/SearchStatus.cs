namespace CynoDor.Project.Contracts.DataTypes.Search
{
    /// <summary>
    /// The states follow in the order the search runs: NotStarted first, then InProgress, then
    /// Complete.
    /// </summary>
    public enum SearchStatus
    {
        /// <summary>
        ///     Nicht gestartet
        /// </summary>
        NotStarted,

        /// <summary>
        ///     Gestartet aber nicht fertig
        /// </summary>
        InProgress,

        /// <summary>
        ///     Abgeschlossen
        /// </summary>
        Complete
    }
}
