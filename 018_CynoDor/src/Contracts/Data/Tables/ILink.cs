using System;
using System.ComponentModel;

namespace CynoDor.Contracts.Data.Tables
{
  /// <summary>
  /// Beschreibt den Link zwischen 2 Tabellen.
  /// </summary>
  [CLSCompliant(true)]
  public interface ILink
  {
  /// <summary>
  /// Hilfsklasse zum einfachen übernehmen von Informationen aus einer Tabelle.
  /// </summary>
    public class LinkInfo
    {
    /// <summary>
    /// Standardkonstruktor.
    /// </summary>
      public LinkInfo()
      {
      }
      /// <summary>
      /// Gibt an, ob der Link räumlich ist.
      /// </summary>
      public bool IsSpatial
      {
        // Every connection other than Join, Multijoin and Base counts as spatial. A new enum value
        // is therefore spatial unless it is added to this check.
        get { return (Verbindung != LinkVerbindung.Join && Verbindung != LinkVerbindung.Multijoin && Verbindung != LinkVerbindung.Base); }
      }
      /// <summary>
      /// Klont den Link.
      /// </summary>
      public LinkInfo Clone()
      {
        // Copies field by field. A field added to this class without a line here is lost in the
        // copy.
        return new LinkInfo()
        {
          Id = this.Id,
          VonTab = this.VonTab,
          VonTabKey = this.VonTabKey,
          NachTab = this.NachTab,
          NachTabKey = this.NachTabKey,
          Verbindung = this.Verbindung,
          LinkTyp = this.LinkTyp,
          KeineLoeschWeitergabe = this.KeineLoeschWeitergabe
        };
      }

      public int Id;
      public String VonTab;
      public String VonTabKey;
      public String NachTab;
      public String NachTabKey;
      public LinkVerbindung Verbindung;
      /// <summary>
      /// This field is a string, not the LinkTyp enum declared below.
      /// </summary>
      public String LinkTyp;
      public bool KeineLoeschWeitergabe;
    }

    /// <summary>
    /// Gibt an, ob es sich um eine räumliche Abfrage handelt.
    /// </summary>
    public enum LinkVerbindung
    {
      /// <summary>
      /// Each Description attribute holds the text for its value. IsSpatial depends on these member
      /// names.
      /// </summary>
      [Description("=")]
      Join,
      [Description("Mehrfachverküpfung")]
      Multijoin,
      [Description("berührt/überlappt")]
      Intersects,
      [Description("enthält")]
      Contains,
      [Description("ist innerhalb")]
      Within,
      [Description("CENTROIDWITHIN")]
      CentroidWithin,
      [Description("CONTAINSCENTROID")]
      ContainsCentroid,
      [Description("Basisverknüpfung")]
      Base,
      [Description("überlappt")]
      Overlaps,
    }

    /// <summary>
    /// Gibt den Typ des Links an.
    /// CynoDor: Für DAP-Arbeit wichtig:
    /// Damit Daten nicht beschädigt wird!!
    /// </summary>
    [Flags]
    public enum LinkTyp
    {
      /// <summary>
      /// Flags enum, so values must stay powers of two to combine. None is 0 and is the default.
      /// </summary>
      None = 0,
      /// <summary>
      /// Das update des Primärschlüssel auf der linken Seite wird auf der rechte Seite nicht nachgeführt
      /// </summary>
      NoPrimaryKeyUpdate = 1
    }
  }
}
