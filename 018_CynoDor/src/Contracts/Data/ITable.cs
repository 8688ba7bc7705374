using System;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface ITable
  {
    string Name { get; set; }

    string Schema { get; set; }

    /// <summary>
    /// TableTypeName is settable, while TableType and its description are read-only.
    /// </summary>
    string TableTypeName { get; set; }

    /// <summary>
    /// Gibt zurück ob es sich bei dem Objekt in der Datenbank um eine Tabelle oder
    /// um eine Sicht handelt.
    /// </summary>
    DbTableType TableType { get; }

    /// <summary>
    /// Gibt den Wert als anzeigbare Description zurück, ob es sich bei dem Objekt
    /// in der Datenbank um eine Tabelle oder um eine Sicht handelt.
    /// </summary>
    string TableTypeDescription { get; }
  }
}
