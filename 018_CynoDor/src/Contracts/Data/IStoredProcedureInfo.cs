/*
 * Describes a stored procedure by name, schema, parameter text and body SQL.
 */
using System;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface IStoredProcedureInfo
  {
    String Name { get; set; }

    String Schema { get; set; }

    String Params { get; set; }

    String Sql { get; set; }
  }
}
