using System;
using System.Collections.Generic;

namespace CynoDor.Contracts.Data
{
  /// <summary>
  /// Backed by a byte. None is 0 and is therefore the default.
  /// </summary>
  [CLSCompliant(true)]
  public enum RelationShipType : byte
  {
    None,

    /// <summary>
    ///  Besteht zwischen einer Primärschlüssel- und einer Fremdschlüsseltabelle
    ///  RefInt (Primärtabelle muss vor Schlüssel vorhanden sein)
    /// </summary>
    ReferentielleIntegritaet,

    AktualisierungsWeitergabe,

    LoeschWeitergabe,

    LoeschUndAktualisierungsWeitergabe
  }

  [CLSCompliant(true)]
  public interface IRelationShipInfo
  {
    String PrimaryKeyTableName { get; set; }

    String PrimaryKeyTableSchema { get; set; }

    String ForeignKeyTableName { get; set; }

    String ForeignKeyTableSchema { get; set; }

    /// <summary>
    /// RelationShipType defaults to None when left unset.
    /// </summary>
    RelationShipType RelationShipType { get; set; }

    // CynoDor: sollte man nicht brauchen, weil immer automatisch vergeben wird
    /// <summary>
    /// Firebird Constraint Namen (status2 50602 Beschränkungsname ist null
    /// dynamische Beschränkung IC-15387114) nötigen wenn Beschränkungsname null
    /// also wenn wir keinen besonderen Beschränkungsnamen übergeben möchten
    /// </summary>
    String RelationShipName { get; set; }

    /// <summary>
    /// Both key column lists are get-only, so callers fill the existing instances.
    /// </summary>
    List<String> PrimaryKeyColumns { get; }

    List<String> ForeignKeyColumns { get; }
  }
}
