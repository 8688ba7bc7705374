namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    /// Explicit numbers keep the stored values stable if members are reordered.
    /// </summary>
    public enum CityLicenseType
    {
        /// <summary>
        /// Für die Arbeitsplatzlizenzen
        /// </summary>
        Workplace = 0,
        /// <summary>
        /// Für den CynoDor-City Floating
        /// </summary>
        Floating = 1,
    }
}
