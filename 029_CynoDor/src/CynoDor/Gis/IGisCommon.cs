/*
 * Base contract shared by the GIS interfaces. It reports name, type and version strings and the
 * running applications, and runs command strings either for a bool result or for a single string
 * result.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CynoDor.Gis
{
    [CLSCompliant(true)]
    [ComVisible(false)]
    public interface IGisCommon
    {
        #region Enumeration GisTypeEnum

        /// <summary>
        /// Byte-backed with explicit numbers 0 to 4; Unknown is 0, so a defaulted value is Unknown.
        /// </summary>
        public enum GisTypeEnum : byte
        {
            Unknown = 0,
            MapInfo = 1,
            SQLServer = 2,
            MapInfoMix = 3,
            Oracle = 4
        }

        #endregion

        #region Enumeration GisProjection

        public enum GisProjektion : byte
        {
            NichtWeltMeter = 0,
            GK1 = 1,
            Gk2 = 2,
            GK3 = 3,
            GK4 = 4
        }

        #endregion

        #region Properties

        string Name { get; }

        GisTypeEnum GisType { get; }

        string Version { get; }

        string FullVersion { get; }

        List<string> RunningApplications { get; }

        #endregion

        #region Methods

        bool Execute(string command);

        /// <summary>
        /// Each pair has a second overload that adds showErrMsg as a bool.
        /// </summary>
        bool Execute(string command, bool showErrMsg);


        string ExecuteScalar(string command);

        string ExecuteScalar(string command, bool showErrMsg);

        string HandleQuotes(string val);

        #endregion
    }
}
