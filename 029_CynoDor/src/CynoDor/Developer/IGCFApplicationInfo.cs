/*
 * Contract for application settings: identity and branding, help and plug-in locations, a set of
 * boolean feature switches, the Historie options and a start macro, all readable and writable.
 */
using System;
namespace CynoDor.Developer
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IGCFApplicationInfo
    {
        long ID { get; set; }
        string Name { get; set; }
        /// <summary>
        /// Version is a double, so 1.10 reads back as 1.1 and a multi-part version cannot be
        /// stored.
        /// </summary>
        double Version { get; set; }
        string Icon { get; set; }
        string HelpFile { get; set; }
        string CopyRight { get; set; }
        string Company { get; set; }
        string PlugIn { get; set; }
        bool NoStartUpdate { get; set; }
        bool ShowControlID { get; set; }
        bool KarteiDirektButton { get; set; }
        bool CopyNewObject { get; set; }
        bool ObjektgestaltungKartei { get; set; }
        bool Objektgestaltung { get; set; }
        bool KeineBemInLegende { get; set; }
        string HistorieTabelle { get; set; }
        bool HistorieManuell { get; set; }
        string HistorieBearbeiterSpalten { get; set; }
        string Projektverwaltung { get; set; }
        bool MultiUserMapEdit { get; set; }
        string StartMakro { get; set; }
    }
}
