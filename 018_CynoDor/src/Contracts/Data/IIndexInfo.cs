using System;
using System.Collections.Generic;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface IIndexInfo
  {
    string TableName { get; set; }

    /// <summary>
    /// Schema der Tabelle (SQLServer)
    /// </summary>
    string TableSchema { get; set; }

    string IndexName { get; set; }

    Boolean Unique { get; set; }

    Boolean PrimaryKey { get; set; }

    Boolean Clustered { get; set; }

    Boolean Spatial { get; set; }

    /// <summary>
    /// Gibt optional die Begrenzung für den Spatial Index an. 
    /// Ist kein Bound vorhanden wird es nicht verwendet.
    /// </summary>
    Bounds Bounds { get; set; }

    /// <summary>
    /// Get-only list, so callers add columns to the existing instance rather than replace it.
    /// </summary>
    List<IColumnInfo> ColumnInfos { get; }
  }
}
