namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Legt fest, was nach Anmeldung aus den Metadaten passieren soll
    /// </summary>
    public enum LoginType
    {
        /// <summary>
        ///     Abbruch.
        /// </summary>
        None = -1,

        /// <summary>
        ///     Zeige Login-Fenster
        /// </summary>
        ShowLogin = 0,

        /// <summary>
        ///     Benutze User-Namen, Zeige Oberfläche und tue nichts
        /// </summary>
        ShowNoLoginMakeUI = 1,

        /// <summary>
        ///     Anmeldung und tue nichts
        /// </summary>
        MakeUI = 2
    }
}
