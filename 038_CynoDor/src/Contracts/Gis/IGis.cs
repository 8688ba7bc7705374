/*
 * Holds the GIS enumerations; GisType and GisProjection are stored as bytes, and TableType's
 * Unknown is 100, the value Extensions tests for an unset table.
 */
using System;

namespace CynoDor.Contracts.Gis {
[CLSCompliant(true)]
    public class IGis {
        #region enumerations
        public enum GisType : byte { Unknown = 0, MapInfo = 1, SQLServer = 2, MapInfoMix = 3, Oracle = 4, PostGis = 5, SQLite = 6 }
        public enum TableType { MapInfo=0, SQLServer=1, Oracle=2, PostGis=3, SQLite=4, Unknown=100 }
        public enum GisProjection : byte { NichtWeltMeter = 0, Gk1 = 1, Gk2 = 2, Gk3 = 3, Gk4 = 4 }
        #endregion
    }
}
