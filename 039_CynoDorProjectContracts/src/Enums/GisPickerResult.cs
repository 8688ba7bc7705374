namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    /// Ergebnis GisPicker
    /// </summary>
    public enum GisPickerResult
    {
        /// <summary>
        /// Fehler
        /// </summary>
        Unknown,
        /// <summary>
        /// Göffnet als Developer
        /// </summary>
        Developer,
        /// <summary>
        /// Legacy geöffnet
        /// </summary>
        Legacy,
        /// <summary>
        /// Karteikarte abgebrochen
        /// </summary>
        GisPicker,
    }
}
