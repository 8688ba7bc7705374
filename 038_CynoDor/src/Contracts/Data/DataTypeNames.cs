using System;
using System.Collections.Generic;

namespace CynoDor.Contracts.Data
{
  /// <summary>
  /// Data types defined by for the CAD product.
  /// </summary>
  public class DataTypeNames
  {
    /// <summary>
    /// Geometry.
    /// </summary>
    public const string GeometryTypeName = "geometry";

    /// <summary>
    /// List of all the supported types.
    /// </summary>
    public static readonly string[] GeometryTypeFullNames = new string[]
        {
                GeometryTypeName.ToLower(),
                "microsoft.sqlserver.types.sqlgeometry",
                "oracle.types.sdogeometry",
                "devart.data.oracle.oracleobject",
                "npgsqldbtype.geometry",
                "npgsqltypes.postgisgeometry"
        };
  }
}
