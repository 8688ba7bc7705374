namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     ApplikationType
    /// </summary>
    public enum ApplicationType
    {
        /// <summary>
        ///     Unbekannt.
        /// </summary>
        Unknown,

        /// <summary>
        ///     CynoDor-Project.
        /// </summary>
        CynoDorProject,

        /// <summary>
        ///     CynoDor-Porject-ALKIS.
        /// </summary>
        CynoDorProjectAlkis,

        /// <summary>
        ///     CynoDor-City.
        /// </summary>
        CynoDorCity,

        /// <summary>
        ///     CynoDor-CityFloating.
        /// </summary>
        CynoDorCityFloating,

        /// <summary>
        ///     CynoDor-Management.
        /// </summary>
        CynoDorManagement,

        /// <summary>
        ///     Internet-Anwendung.
        /// </summary>
        InternetCity,
    }
}
