namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    /// Welcher VideoPlayer wird genutzt wurde implementiert und konnte nicht zugewiesen werden. Kann überschrieben werden.
    /// </summary>
    public enum GroupMetaDataPlayerControlKey
    {
        /// <summary>
        /// Stored by name, so the spelling matters more than the numeric value.
        /// </summary>
        WM,
        VLC
    }
}
