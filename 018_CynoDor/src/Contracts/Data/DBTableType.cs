/*
 * Classifies a database object as unknown, table or view, each with a German display description.
 */
using System;
using System.ComponentModel;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public enum DbTableType
  {
    [Description("Unbekannt")]
    Unknown,

    [Description("Tabelle")]
    Table,

    [Description("Sicht")]
    View
  }
}
