/*
 * Describes a column by name, display name, data type with length and decimals, default order, key
 * flag, format and searchability, and compares it with another column or a plain name.
 */
using System;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface IColumn
  {
    string Name { get; set; }
    string DisplayName { get; set; }
    string DataType { get; set; }
    Type Type { get; set; }
    int DataTypeLength { get; set; }
    int DataTypeDecimalplaces { get; set; }
    int DefaultOrder { get; set; }
    bool IsPrimaryKey { get; set; }
    string Format { get; set; }
    bool Searchable { get; set; }

    // Methoden
    String ToString();
    bool Equals(IColumn col);
    bool Equals(String col);
    bool Equals(object obj);
  }
}
