namespace CynoDor.MapBasicHelper.Gis.MapInfo
{
    /// <summary>
    /// MapInfo Pro, the host that calls this helper, reached through the GIS layer (CynoDor.Gis, MapInfo.Common).
    /// </summary>
    public class MiGis
    {
        /// <summary>
        /// Führt einen MapBasic-Befehl aus. With showErrMsg the MapInfo error is protocolled and thrown.
        /// </summary>
        public bool MIdo(string kom, bool showErrMsg)
        {
            return new CynoDor.Gis.MapInfo.Common().MiDo(kom, showErrMsg);
        }
    }
}
