/*
 * Describes a link between two tables through their key columns, made either by an equality join
 * or by a spatial relation. It is modelled as a LinkInfo struct and a LinkVerbindung enum nested
 * inside the ILink interface, and IsSpatial, the one computed member, splits the link kinds into
 * these two groups.
 */
using System;

namespace CynoDor.Data.Tables
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface ILink
    {
        /// <summary>
        /// Verknüpfung zweier Tabellen über ihre Schlüsselspalten
        /// </summary>
        public struct LinkInfo
        {
            public string vonTab;
            public string vonTabKey;
            public string nachTab;
            public string nachTabKey;
            public LinkVerbindung Verbindung;
            public bool KeineLoeschWeitergabe;

            /// <summary>
            /// True, wenn die Verknüpfung räumlich ist
            /// </summary>
            public bool IsSpatial
            {
                get
                {
                    // Spatial is decided by exclusion, so any kind other than JOIN, BASE and
                    // MULTIJOIN counts. OVERLAPS (8) gives true, while a default LinkInfo, whose
                    // Verbindung is JOIN (0), gives false; an undefined number cast to the enum
                    // also gives true.
                    return Verbindung != LinkVerbindung.JOIN
                        && Verbindung != LinkVerbindung.BASE
                        && Verbindung != LinkVerbindung.MULTIJOIN;
                }
            }
        }

        /// <summary>
        /// Arten der Verknüpfung
        /// </summary>
        public enum LinkVerbindung
        {
            [System.ComponentModel.Description("=")]
            JOIN = 0,
            [System.ComponentModel.Description("Mehrfachverküpfung")]
            MULTIJOIN = 1,
            [System.ComponentModel.Description("berührt/überlappt")]
            INTERSECTS = 2,
            [System.ComponentModel.Description("enthält")]
            CONTAINS = 3,
            [System.ComponentModel.Description("ist innerhalb")]
            WITHIN = 4,
            [System.ComponentModel.Description("CENTROIDWITHIN")]
            CENTROIDWITHIN = 5,
            [System.ComponentModel.Description("CONTAINSCENTROID")]
            CONTAINSCENTROID = 6,
            [System.ComponentModel.Description("Basisverknüpfung")]
            BASE = 7,
            [System.ComponentModel.Description("überlappt")]
            OVERLAPS = 8
        }
    }
}
