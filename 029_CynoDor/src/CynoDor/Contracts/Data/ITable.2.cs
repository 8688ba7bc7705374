/*
 * Describes a database table by name and schema. TableTypeName can be set, while TableType and
 * TableTypeDescription are read-only.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true), ComVisible(false)]
  public interface ITable
  {
    string Name { get; set; }
    string Schema { get; set; }
    string TableTypeName { get; set; }
    DbTableType TableType { get; }

    string TableTypeDescription { get; }
  }
}
