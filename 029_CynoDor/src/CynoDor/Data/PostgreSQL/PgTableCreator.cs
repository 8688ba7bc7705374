/*
 * Builds a PostgreSQL CREATE TABLE statement from the columns and primary key of a DataTable and
 * runs it. CreateFromDataTable fills in a default schema when none is set and gets the statement
 * text from the static GetCreateFromDataTableSql. It then runs the statement on the held
 * connection, joining the held transaction only when that transaction still has a connection.
 * Column types come from SqlGetType. It maps the column's .NET type name first by TypeCode, then
 * by a short list of named types, and otherwise returns the name unchanged. Connection and
 * DestinationTableName must be set before CreateFromDataTable is called.
 */
using System;
using System.Linq;
using NpgsqlTypes;
using System.Data;
using System.Data.Common;
using Npgsql;


namespace CynoDor.Data.PostgreSQL
{
    internal class PgTableCreator
    {
        public NpgsqlConnection Connection { get; set; }
        public NpgsqlTransaction Transaction { get; set; }

        /// <summary>
        /// The table name is double-quoted in the generated SQL, which keeps its case in
        /// PostgreSQL. The schema is inserted exactly as given.
        /// </summary>
        public string DestinationTableName { get; set; }
        public string DestinationTableSchema { get; set; }

        /// <summary>
        /// Creates a new table based on the structure of the datatable.
        /// </summary>
        /// <param name="table">The DataTable.</param>
        public int CreateFromDataTable(DataTable table)
        {
            // An empty schema is replaced by the default and stored back in the property, so later
            // calls on this instance reuse it.
            if (DestinationTableSchema.IsEmpty()) DestinationTableSchema = DefaultSchema();
            string sql = GetCreateFromDataTableSql(DestinationTableName, DestinationTableSchema, table);
            using (NpgsqlCommand cmd = new NpgsqlCommand(sql, Connection))
            {
                // A transaction whose Connection is null is skipped, and the command then runs
                // without any transaction.
                if (Transaction.IsNotNull() && Transaction.Connection.IsNotNull())
                {
                    cmd.Transaction = this.Transaction;
                }
                return cmd.ExecuteNonQuery();
            }
        }

        public string DefaultSchema()
        {
            return PgDatabase.DefaultSchemaName;
        }

        public static string GetCreateFromDataTableSql(string tableName, string tableSchema, DataTable table)
        {
            // Each column becomes its double-quoted name followed by its mapped type, joined by
            // commas. For example, Id (Int32) and Name (String, MaxLength 50) give "Id"
            // integer,"Name" character varying (50).
            string columns = table.Columns.Cast<DataColumn>().Select(c =>
                $"{c.ColumnName.Quote("\"", "\"")} {SqlGetType(c)}").ToList().Join(",");

            // The key clause is added only when the DataTable defines primary key columns, e.g. ,
            // PRIMARY KEY("Id"). A table without a key gets none.
            string primaryKeys = table.PrimaryKey.Any() ? $", PRIMARY KEY({table.PrimaryKey.Select(c => c.ColumnName.Quote("\"", "\"")).ToList().Join(",")})" : "";

            string sql = $"CREATE TABLE {tableSchema}.{tableName.Quote("\"", "\"")} ({columns}{primaryKeys})";
            return sql;
        }

        public static string SqlGetType(DataColumn column)
        {
            // The column's MaxLength is used as the length for char and string columns. A
            // DataColumn's default MaxLength of -1 leaves the length off. Decimal columns always
            // get precision 10 and scale 2 from this overload, giving numeric (10, 2).
            return SqlGetType(column.DataType.ToString(), column.MaxLength, 10, 2);
        }

        public static string SqlGetType(string dataTypeFullName, int columnSize, int numericPrecision, int numericDecimalPlaces)
        {
            // Type.GetType returns null for a name it cannot resolve, and GetTypeCode(null) is
            // TypeCode.Empty. Guid, TimeSpan and byte[] have TypeCode.Object. None of these match
            // a case here, so they go on to the name-based switch below.
            switch (Type.GetTypeCode(Type.GetType(dataTypeFullName)))
            {
                case TypeCode.Boolean:
                    return "boolean";

                case TypeCode.Char:
                    return "character" + (columnSize > 0 ? string.Format(" ({0})", columnSize) : "");

                // smallint covers the 0 to 255 range of a byte.
                case TypeCode.Byte:
                    return "smallint";

                case TypeCode.DateTime:
                    // Both the date and the time of day in a DateTime are kept by this column type.
                    return "timestamp";

                case TypeCode.Decimal:
                    // Precision and scale are written when either is positive. With 10 and 2 this
                    // gives "numeric (10, 2)"; with 0 and 0 it gives plain "numeric".
                    return "numeric" + ((numericDecimalPlaces > 0 || numericPrecision > 0) ? string.Format(" ({0}, {1})", numericPrecision, numericDecimalPlaces) : "");

                case TypeCode.Double:
                    return "double precision";

                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                    // Integer widths up to 32 bits map to the 32-bit integer type; wider ones below.
                    return "integer";

                // UInt32 values can exceed integer's signed 32-bit range, so they go to bigint
                // together with Int64.
                case TypeCode.UInt32:
                case TypeCode.Int64:
                    return "bigint";

                // UInt64 values can exceed bigint's range, so an unconstrained numeric is used.
                case TypeCode.UInt64:
                    return "numeric";

                case TypeCode.Single:
                    return "real";

                case TypeCode.String:
                    return "character varying" + ((columnSize > 0) ? string.Format(" ({0})", columnSize) : "");
            }

            // The name is lowercased before matching. The bare name "guid" is accepted as well as
            // "system.guid".
            switch (dataTypeFullName.ToLower())
            {
                case "system.xml.linq.xelement":
                    return "xml";
                case "guid":
                case "system.guid":
                    return "uuid";
                case "system.byte[]":
                    return "bytea";
                case "system.timespan":
                    return "interval";
            }

            // Any other name, resolved or not, is returned unchanged and ends up verbatim as the
            // column type in the SQL.
            return dataTypeFullName;
        }
    }
}
