/*
 * Describes a database function to create or drop: name, schema, parameter text, return type with
 * size and decimals, body SQL and language.
 */
using System;
namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface IFunctionInfo
  {
    String Name { get; set; }

    String Schema { get; set; }

    String Params { get; set; }

    String ReturnDataTypeFullName { get; set; }

    int ReturnDataTypeColumnSize { get; set; }

    int ReturnDataTypeDecimalPlaces { get; set; }

    String SQL { get; set; }

    String Language { get; set; }
  }
}
