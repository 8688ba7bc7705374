/*
 * Supplies the names under which a column type counts as geometry: the short name first, then
 * three fully qualified provider type names, all in lower case.
 */
using System.Runtime.InteropServices;

namespace CynoDor.Data
{
    [ComVisible(false)]
    public class DataTypeNames
    {
        public const string GeometryTypeName = "geometry";

        public static readonly string[] GeometryTypeFullNames = new string[4] { GeometryTypeName.ToLower(), "microsoft.sqlserver.types.sqlgeometry", "oracle.types.sdogeometry", "devart.data.oracle.oracleobject" };
    }
}
