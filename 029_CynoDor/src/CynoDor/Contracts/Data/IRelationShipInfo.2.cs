using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Data
{
  /// <summary>
  /// Describes one foreign-key relation between a primary-key table and a referencing table, each
  /// named by schema plus table name.
  /// </summary>
  [CLSCompliant(true), ComVisible(false)]
  public interface IRelationShipInfo
  {
    string PrimaryKeyTableName { get; set; }
    string PrimaryKeyTableSchema { get; set; }
    string ForeignKeyTableName { get; set; }
    string ForeignKeyTableSchema { get; set; }
    /// <summary>
    /// The values are distinct states rather than flags: 0x04 means both update and delete cascade,
    /// never 0x02 | 0x03.
    /// </summary>
    RelationShipType RelationShipType { get; set; }
    string RelationShipName { get; set; }
    /// <summary>
    /// Read-only list reference; callers fill it in place, and columns pair by position with
    /// ForeignKeyColumns.
    /// </summary>
    List<string> PrimaryKeyColumns { get; }
    List<string> ForeignKeyColumns { get; }
  }

  /// <summary>
  ///   RelationShip Type
  /// </summary>
  [CLSCompliant(true), ComVisible(false)]
  public enum RelationShipType : byte
  {
    /// <summary>
    ///   Keine.
    /// </summary>
    None = 0x00,

    /// <summary>
    ///   Referentielle Integrität.
    /// </summary>
    ReferentielleIntegritaet = 0x01,

    /// <summary>
    ///   Nur Aktualisierungs Weitergabe.
    /// </summary>
    AktualisierungsWeitergabe = 0x02,

    /// <summary>
    ///   Nur Lösch Weitergabe.
    /// </summary>
    LoeschWeitergabe = 0x03,

    /// <summary>
    ///   Aktualisierungs- und Lösch Weitergabe.
    /// </summary>
    LoeschUndAktualisierungsWeitergabe = 0x04
  }
}
