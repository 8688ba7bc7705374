/*
 * Declares three nested enums inside one class, giving shared numeric codes for table back ends,
 * GIS kinds and projections.
 */
namespace CynoDor.Contracts.Gis
{
    [System.CLSCompliant(true)]
    public class IGis
    {
        public enum TableType
        {
            MapInfo = 0,
            SQLServer = 1,
            Oracle = 2,
            PostGis = 3,
            Unknown = 100
        }
        /// <summary>
        /// Byte-backed with implicit numbering, so Oracle is 4 here but 2 in TableType, and Unknown
        /// is 0 here but 100 there; casting one enum to the other by number mismatches names.
        /// </summary>
        public enum GisType : byte
        {
            Unknown = 0,
            MapInfo,
            SQLServer,
            MapInfoMix,
            Oracle,
            PostGis,
            
        }
        /// <summary>
        /// Byte-backed, with each member given its value explicitly, from 0 through 4.
        /// </summary>
        public enum GisProjection : byte
        {
            NichtWeltMeter = 0,
            Gk1 = 1,
            Gk2 = 2,
            Gk3 = 3,
            Gk4 = 4,
        }

    }
}
