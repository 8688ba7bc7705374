namespace CynoDor.Shared
{
    /// <summary>
    /// Fixed settings of CynoDor (CynoDor.Gis's MapInfo.Application imports them as CynoDor.Shared.Settings).
    /// </summary>
    public static class Settings
    {
        /// <summary>
        /// Name of CynoDor's MapBasic application in MapInfo (029's Gis/MapInfo/Application.cs names it so).
        /// </summary>
        public const string CynoDorName = "CynoDor";
    }
}
