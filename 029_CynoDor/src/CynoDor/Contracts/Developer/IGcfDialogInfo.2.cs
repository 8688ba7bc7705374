/*
 * Describes one dialog: title, bound table, row and column spacing, heading, read-only and
 * main-dialog switches, docking, key column, zoom limit, help id and report settings.
 * GetReportItemValue returns one report setting, chosen by the nested ReportItemType.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IGcfDialogInfo
  {
    long Id { get; set; }
    string Titel { get; set; }
    string Tabelle { get; set; }
    byte ZeilenAbstand { get; set; }
    /// <summary>
    /// A get-only companion to the settable ZeilenAbstand, so callers can read it but cannot change
    /// it through this interface.
    /// </summary>
    byte ZeilenAbstandOriginal { get; }
    byte SpaltenAbstand { get; set; }
    bool LfdNrUeberschrift { get; set; }
    string Ueberschrift { get; set; }
    bool NurLesen { get; set; }
    bool HauptDialog { get; set; }
    string Style { get; set; }
    DockingType Docking { get; set; }
    string Schluesselspalte { get; set; }
    string Grafiktabelle { get; set; }
    bool NoDialogOpenUpdate { get; set; }
    string AutoStyleSpalte { get; set; }
    bool HasReport { get; set; }
    bool Deletable { get; set; }
    int HelpId { get; set; }
    long MinZoom { get; set; }
    bool Sizable { get; set; }
    bool UeberschriftImmer { get; set; }
    string Condition { get; set; }
    string Report { get; set; }

    string GetReportItemValue(ReportItemType itemName);

    /// <summary>
    ///   Docking
    /// </summary>
    public enum DockingType : byte
    {
      /// <summary>
      /// Dock is zero, so a default DockingType is Dock.
      /// </summary>
      Dock = 0x00,
      NoDocked = 0x01
    }

    /// <summary>
    ///   ReportItemType
    /// </summary>
    public enum ReportItemType : byte
    {
      Template = 0x00,
      Dpi = 0x01,
      Values = 0x02
    }
  }
}
