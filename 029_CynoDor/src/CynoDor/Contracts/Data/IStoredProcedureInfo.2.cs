/*
 * Describes a stored procedure through four settable strings: its name, schema, parameter text and
 * SQL text.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IStoredProcedureInfo
  {
    string Name { get; set; }
    string Schema { get; set; }
    string Params { get; set; }
    string Sql { get; set; }
  }
}
