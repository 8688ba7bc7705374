/*
 * Builds and runs the SQL that creates a SQLite table from a DataTable's schema.
 * GetCreateFromDataTableSql maps each column's CLR type to a SQL type and an FDO data type. It
 * returns a CREATE TABLE statement followed by one fdo_columns INSERT per column, and
 * CreateFromDataTable executes that list in order on Connection. SqlGetType is a separate mapping
 * from a type name to a lowercase type name and is not used by the creation path.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System;

namespace CynoDor.Data.SQLite
{
    internal class SqliTableCreator
    {
        public SQLiteConnection Connection { get; set; }
        public SQLiteTransaction Transaction { get; set; }
        public string DestinationTableName { get; set; }

        /// <summary>
        /// Runs every statement on a single command object and returns the sum of the
        /// ExecuteNonQuery results. The order matters because the CREATE TABLE sits at index 0 and
        /// must exist before the metadata inserts run; if any statement throws, the remaining ones
        /// are not executed.
        /// </summary>
        public int CreateFromDataTable(DataTable table)
        {
            var sql = GetCreateFromDataTableSql(this.DestinationTableName, table);
            using (var cmd = new SQLiteCommand(Connection))
            {
                // The command joins Transaction only when one is set and it still has a
                // connection. Otherwise the statements run on Connection without an explicit
                // transaction.
                if (this.Transaction.IsNotNull() && this.Transaction.Connection.IsNotNull())
                {
                    cmd.Transaction = this.Transaction;
                }
                var result = 0;
                foreach (var item in sql)
                {
                    cmd.CommandText = item;
                    result += cmd.ExecuteNonQuery();
                }
                return result;
            }
        }

        public static List<string> GetCreateFromDataTableSql(string tableName, DataTable table)
        {
            var listOfColumns = new List<string>();
            var fdoColumns = new List<string>();

            foreach (DataColumn column in table.Columns)
            {  
                // A column is a key column when its name appears in table.PrimaryKey. A single key
                // column gets PRIMARY KEY on its own definition; a multi-column key is declared once.
                var isPK = table.PrimaryKey.Any(pk => pk.ColumnName == column.ColumnName);
                
                string propertyType;
                int fdoDataType;
                // Key columns get 2 and all other columns get 0. This value is written to
                // fdo_data_details in the column's metadata row.
                var dataDetails = isPK ? 2 : 0;
                var dataLength = 0;
                var precision = 0;
                var scale = 0;

                // GetTypeCode returns Object for types such as Guid or byte[], and SByte has no
                // case here. All of these fall to the default branch and become VARCHAR with
                // dtString.
                switch (Type.GetTypeCode(column.DataType))
                {
                    case TypeCode.Byte:
                        propertyType = "SMALLINT";
                        fdoDataType = (int) Contracts.FdoDataType.dtI32;
                        break;
                    case TypeCode.Boolean:
                        propertyType = "BOOLEAN";
                        fdoDataType = (int)Contracts.FdoDataType.dtBoolean;
                        break;
                    case TypeCode.Char:
                        // DataColumn.MaxLength is -1 when it is unset, so no length is added to
                        // the type. In that case dataLength also records -1; a MaxLength of 10
                        // gives CHAR(10) with dataLength 10.
                        propertyType = column.MaxLength > 0 ? $"CHAR({column.MaxLength})" : "CHAR";
                        fdoDataType = (int)Contracts.FdoDataType.dtString;
                        dataLength = column.MaxLength;
                        break;
                    case TypeCode.String:
                        propertyType = column.MaxLength > 0 ? $"VARCHAR({column.MaxLength})" : "VARCHAR";
                        fdoDataType = (int)Contracts.FdoDataType.dtString;
                        dataLength = column.MaxLength;
                        break;
                    case TypeCode.Decimal:
                        // Every decimal column gets the same fixed DECIMAL(7, 2), whatever its
                        // data holds. The recorded precision 7 and scale 2 match that declaration.
                        propertyType = "DECIMAL(7, 2)";
                        fdoDataType = (int)Contracts.FdoDataType.dtDecimal;
                        precision = 7;
                        scale = 2;
                        break;
                    case TypeCode.Single:
                        propertyType = "REAL";
                        fdoDataType = (int)Contracts.FdoDataType.dtDouble;
                        break;
                    case TypeCode.DateTime:
                        propertyType = "DATE";
                        fdoDataType = (int)Contracts.FdoDataType.dtDateTime;
                        break;
                    case TypeCode.Int16:
                    case TypeCode.UInt16:
                    case TypeCode.Int32:
                    case TypeCode.UInt32:
                    case TypeCode.Int64:
                    case TypeCode.UInt64:
                        propertyType = "INTEGER";
                        fdoDataType = (int)Contracts.FdoDataType.dtI32;
                        break;
                    case TypeCode.Double:
                        propertyType = "DOUBLE";
                        fdoDataType = (int)Contracts.FdoDataType.dtDouble;
                        break;
                    default:
                        propertyType = "VARCHAR";
                        fdoDataType = (int)Contracts.FdoDataType.dtString;
                        break;
                }

                // The column name has its double quotes doubled before Quote is applied. PRIMARY
                // KEY is added inline only when the table's key has exactly one column.
                listOfColumns.Add($"{EscapeIdentifier(column.ColumnName).Quote("\"", "\"")} {propertyType} { (isPK && table.PrimaryKey.Length == 1 ? " PRIMARY KEY" : "")}");
                // The metadata values are built by string interpolation, with each name escaped by
                // EscapeLiteral. The numeric fields are also written inside single quotes, for
                // example '0' for precision.
                fdoColumns.Add("INSERT INTO fdo_columns (f_table_name, f_column_name, f_column_desc, fdo_data_type, fdo_data_details, fdo_data_length, fdo_data_precision, fdo_data_scale) " +
                    $"VALUES ('{EscapeLiteral(tableName)}','{EscapeLiteral(column.ColumnName)}','','{fdoDataType}','{dataDetails}','{dataLength}','{precision}','{scale}');");
            }
            // A composite key becomes a table-level constraint listing the columns in PrimaryKey
            // order. For example, keys A then B give PRIMARY KEY ("A","B") after the column
            // definitions.
            if (table.PrimaryKey.Length > 1)
            {
                listOfColumns.Add($"PRIMARY KEY ({string.Join(",", table.PrimaryKey.Select(pk => EscapeIdentifier(pk.ColumnName).Quote("\"", "\"")))})");
            }
            // The CREATE TABLE statement is inserted at index 0 so it comes before all the
            // per-column inserts. The returned list always holds one more statement than the table
            // has columns.
            fdoColumns.Insert(0, $"CREATE TABLE {EscapeIdentifier(tableName).Quote("\"", "\"")} ({listOfColumns.Join(",")});");

            return fdoColumns;
        }

        /// <summary>
        /// DataType.ToString() yields the type's full name, such as System.String, which the
        /// overload below resolves with Type.GetType.
        /// </summary>
        public static string SqlGetType(DataColumn column)
        {
            return SqlGetType(column.DataType.ToString(), column.MaxLength);
        }

        /// <summary>
        /// When a name does not resolve, Type.GetType returns null and GetTypeCode gives Empty,
        /// which leads to the name-based switch. For example, "guid" becomes uuid and any unknown
        /// name is returned unchanged. For decimals, the defaults give "numeric (10, 2)", and only
        /// when both arguments are zero or less does it return plain "numeric".
        /// </summary>
        public static string SqlGetType(string dataTypeFullName, int columnSize, int numericPrecision = 10, int numericDecimalPlaces = 2)
        {
            switch (Type.GetTypeCode(Type.GetType(dataTypeFullName)))
            {
                case TypeCode.Byte:
                    return "smallint";
                case TypeCode.Boolean:
                    return "boolean";
                case TypeCode.Char:
                    return columnSize <= 0 ? "character" : $"character ({columnSize})";
                case TypeCode.String:
                    return columnSize <= 0 ? "character varying" : $"character varying ({columnSize})";
                case TypeCode.Decimal:
                    return numericDecimalPlaces <= 0 && numericPrecision <= 0 ? "numeric" : $"numeric ({numericPrecision}, {numericDecimalPlaces})";
                case TypeCode.Single:
                    return "real";
                case TypeCode.DateTime:
                    return "date";
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                    return "integer";
                case TypeCode.Double:
                    return "double";
                default:
                    switch (dataTypeFullName.ToLower())
                    {
                        case "system.xml.linq.xelement":
                            return "xml";
                        case "system.guid":
                        case "guid":
                            return "uuid";
                        default:
                            return dataTypeFullName;
                    }
            }
        }

        /// <summary>
        /// Doubles single quotes so a name can sit inside a SQL string literal; for example,
        /// O'Brien becomes O''Brien. A null value is returned as null.
        /// </summary>
        private static string EscapeLiteral(string value)
        {
            return value?.Replace("'", "''");
        }

        /// <summary>
        /// Doubles double quotes so a name can sit inside a quoted identifier; for example, a"b
        /// becomes a""b. A null value is returned as null.
        /// </summary>
        private static string EscapeIdentifier(string value)
        {
            return value?.Replace("\"", "\"\"");
        }
    }
}
