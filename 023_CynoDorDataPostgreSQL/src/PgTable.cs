/*
 * Describes one table or view of a schema. The raw type name in TableTypeName is turned into a
 * DbTableType on each read, and TableTypeDescription builds a fixed label on top of it.
 */
using CynoDor.Contracts.Data;
using CynoDor.Contracts;
using CynoDor.Data.PostgreSQL;

namespace CynoDor.Data.PostgreSQL
{
    public class PgTable : ITable
    {
        public string Name { get; set; }
        public string Schema { get; set; }
        public string TableTypeName { get; set; }
        public DbTableType TableType
        {
            get
            {
                // Matching is exact and case-sensitive: only "BASE TABLE" and "VIEW" are
                // recognized. "view", or a null TableTypeName, falls to UNKNOWN without an
                // exception.
                switch (TableTypeName)
                {
                    case "BASE TABLE":
                        return DbTableType.TABLE;
                    case "VIEW":
                        return DbTableType.VIEW;
                    default:
                        return DbTableType.UNKNOWN;
                }
            }
        }

        public string TableTypeDescription
        {
            get
            {
                switch (TableType)
                {
                    case DbTableType.TABLE:
                        return "PostGis Tabelle";
                    case DbTableType.VIEW:
                        return "PostGis Sicht";
                    default:
                        return "PostGis Unbekannt";
                }
            }
        }
        public override string ToString()
        {
            return Name;
        }
    }
}
