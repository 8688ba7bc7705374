using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IGcfFApplicationInfo
  {
    long Id { get; set; }
    string Name { get; set; }
    /// <summary>
    /// Version is a double, so 2.10 and 2.1 are the same value; compare versions as numbers, not as
    /// text.
    /// </summary>
    double Version { get; set; }
    string Icon { get; set; }
    string HelpFile { get; set; }
    string CopyRight { get; set; }
    string Company { get; set; }
    string PlugIn { get; set; }
    bool NoStartUpdate { get; set; }
    bool ShowControlId { get; set; }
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
