/*
 * Describes a PostgreSQL table or view by name and schema, and derives both its DbTableType and a
 * display label from the raw table type text.
 */
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;

namespace CynoDor.Data.PostgreSQL
{
    [ComVisible(false)]
    public class PgTable : ITable
    {

        public string Name { get; set; }    
        public string Schema { get; set; }
        public string TableTypeName { get; set; }
        public DbTableType TableType
        {
            get
            {
                // Matches the exact, case-sensitive strings "BASE TABLE" and "VIEW", the values
                // PostgreSQL's information_schema uses; any other text, including null, yields
                // Unknown.
                switch (TableTypeName)
                {
                    case "BASE TABLE":
                        {
                            return DbTableType.Table;
                        }

                    case "VIEW":
                        {
                            return DbTableType.View;
                        }

                    default:
                        {
                            return DbTableType.Unknown;
                        }
                }
            }
        }

        public string TableTypeDescription
        {
            get
            {
                // Follows TableType, so the label changes whenever TableTypeName does; the labels
                // are German display text.
                switch (this.TableType)
                {
                    case DbTableType.Table:
                        {
                            return "PostGis Tabelle";
                        }

                    case DbTableType.View:
                        {
                            return "PostGis Sicht";
                        }

                    default:
                        {
                            return "PostGis Unbekannt";
                        }
                }
            }
        }

        /// <summary>
        /// Returns only the name, without the schema, so tables of the same name in different
        /// schemas print alike.
        /// </summary>
        public override string ToString()
        {
            return this.Name;
        }
    }
}
