namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Karteikarte Enum. Enthällt den Returnwert von der KK.
    /// </summary>
    public enum KarteiResult
    {
        /// <summary>
        ///     Problem
        /// </summary>
        GisPicker = -2,
        /// <summary>
        /// This value lies below None (-1) next to GisPicker, so a check such as "result &lt; 0"
        /// treats it as a non-OK outcome too.
        /// </summary>
        GisPickerLegacy = -3,

        /// <summary>
        ///     Problem
        /// </summary>
        None = -1,

        /// <summary>
        ///     Abbrechen
        /// </summary>
        Cancel = 0,

        /// <summary>
        ///     Speichern
        /// </summary>
        Ok = 1,
        /// <summary>
        /// An explicit value far outside the -3..1 range.
        /// </summary>
        AutoKartei = 600
    }
}
