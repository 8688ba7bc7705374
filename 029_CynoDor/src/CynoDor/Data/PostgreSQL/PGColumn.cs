/*
 * Holds metadata for one PostgreSQL table column and derives typing details from its type name.
 * Assigning DataType immediately runs GetFormat, which fills in Type and Searchable, and also
 * Format for date and timestamp names. PgColType maps the same name to an NpgsqlDbType each time
 * it is read, and IsGeom builds on that mapping. For the "number" name, GetFormat reads
 * DataTypeLength and DataTypeDecimalplaces, so those must be set before DataType for them to take
 * effect. Equality and hashing use only Name, so columns compare by name regardless of type or
 * display name.
 */
using System;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using NpgsqlTypes;

namespace CynoDor.Data.PostgreSQL
{
    /// <summary>
    /// PostgreSQL column
    /// </summary>
    [ComVisible(false)]
    public class PgColumn : IColumn
    {
        /// <summary>
        /// Name field
        /// </summary>
        public String Name { get; set; }

        /// <summary>
        /// Display name field
        /// </summary>
        public String DisplayName { get; set; }

        /// <summary>
        /// Backing field for DataType, kept separate so the setter can run GetFormat after storing
        /// the value.
        /// </summary>
        private String _dataType;

        /// <summary>
        /// Type of column data
        /// </summary>
        public String DataType
        {
            get => _dataType;
            set
            {
                _dataType = value;
                // Runs after the assignment because GetFormat reads DataType. A null value throws
                // NullReferenceException inside GetFormat, after the field has already been
                // stored.
                GetFormat();
            }
        }

        /// <summary>
        /// PGDb column type
        /// </summary>
        public NpgsqlDbType PgColType
        {
            get
            {
                // Computed on every read, not cached. Matching is case-insensitive through
                // ToLower, so "INTEGER" also yields Integer, and a null DataType throws. Serial
                // kinds map to their integer width, e.g. "bigserial" gives Bigint, and both
                // "numeric" and "decimal" give Numeric.
                switch (DataType.ToLower())
                {
                    case "character":
                        return NpgsqlDbType.Char;
                    case "character varying":
                        return NpgsqlDbType.Varchar;
                    case "national character varying":
                        return NpgsqlDbType.Varchar;
                    case "text":
                        return NpgsqlDbType.Text;
                    case "bytea":
                        return NpgsqlDbType.Bytea;
                    case "smallint":
                        return NpgsqlDbType.Smallint;
                    case "smallserial":
                        return NpgsqlDbType.Smallint;
                    case "integer":
                        return NpgsqlDbType.Integer;
                    case "serial":
                        return NpgsqlDbType.Integer;
                    case "bigint":
                        return NpgsqlDbType.Bigint;
                    case "bigserial":
                        return NpgsqlDbType.Bigint;
                    case "real":
                        return NpgsqlDbType.Real;
                    case "double precision":
                        return NpgsqlDbType.Double;
                    case "numeric":
                        return NpgsqlDbType.Numeric;
                    case "decimal":
                        return NpgsqlDbType.Numeric;
                    case "date":
                        return NpgsqlDbType.Date;
                    case "time with time zone":
                        return NpgsqlDbType.TimeTZ;
                    case "time without time zone":
                        return NpgsqlDbType.Time;
                    case "timestamp without time zone":
                        return NpgsqlDbType.Timestamp;
                    case "timestamp with time zone":
                        return NpgsqlDbType.TimestampTZ;
                    case "interval":
                        return NpgsqlDbType.Interval;
                    case "boolean":
                        return NpgsqlDbType.Boolean;
                    case "bit":
                        return NpgsqlDbType.Bit;
                    case "uuid":
                        return NpgsqlDbType.Uuid;
                    case "inet":
                        return NpgsqlDbType.Inet;
                    case "macaddr":
                        return NpgsqlDbType.MacAddr;
                    case "box":
                        return NpgsqlDbType.Box;
                    case "circle":
                        return NpgsqlDbType.Circle;
                    case "lseg":
                        return NpgsqlDbType.LSeg;
                    case "path":
                        return NpgsqlDbType.Path;
                    case "point":
                        return NpgsqlDbType.Point;
                    case "polygon":
                        return NpgsqlDbType.Polygon;
                    case "array":
                        return NpgsqlDbType.Array;
                    case "xml":
                        return NpgsqlDbType.Xml;
                    case "postgisgeometry":
                        return NpgsqlDbType.Geometry;
                    case "geometry":
                        return NpgsqlDbType.Geometry;
                    // "user-defined" and any unlisted name, such as "json", both give Unknown.
                    case "user-defined":
                        return NpgsqlDbType.Unknown;
                    default:
                        return NpgsqlDbType.Unknown;
                }
            }
        }

        /// <summary>
        /// Type of column
        /// </summary>
        public Type Type { get; set; }

        /// <summary>
        /// Length of column data type
        /// </summary>
        public Int32 DataTypeLength { get; set; }

        /// <summary>
        /// Column data type precision
        /// </summary>
        public Int32 DataTypeDecimalplaces { get; set; }

        /// <summary>
        /// Default selected column order
        /// </summary>
        public Int32 DefaultOrder { get; set; }

        /// <summary>
        /// Is column primary key
        /// </summary>
        public Boolean IsPrimaryKey { get; set; }

        /// <summary>
        /// Format
        /// </summary>
        public String Format { get; set; }

        /// <summary>
        /// Searchable
        /// </summary>
        public Boolean Searchable { get; set; }


        /// <summary>
        /// Default constructor
        /// </summary>
        public PgColumn()
            : this("")
        {
        }

        /// <summary>
        /// Column constructor with no alias
        /// </summary>
        /// <param name="name">We will use this as basis for UI display-name also</param>
        public PgColumn(String name)
            : this(name, name)
        {
        }

        /// <summary>
        /// Column constructor
        /// </summary>
        /// <param name="displayName">Override display-name</param>
        public PgColumn(String name, String displayName)
        {
            Name = name;
            DisplayName = displayName;
            // All three constructors end here through chaining, so DefaultOrder always starts at
            // -1 instead of the Int32 default of 0. The parameterless constructor leaves Name and
            // DisplayName as empty strings.
            DefaultOrder = -1;
        }


        /// <summary>
        /// Display name
        /// </summary>
        public override String ToString()
        {
            // Returns DisplayName, which the single-name constructor sets equal to Name.
            return DisplayName;
        }


        /// <summary>
        /// Equals
        /// </summary>
        public Boolean Equals(IColumn col)
        {
            // Comparison is by Name only, using the ordinal, case-sensitive string ==. DataType,
            // DisplayName and the other fields are ignored, so two columns named "id" with
            // different types are equal.
            if (col == null)
                return false;
            if (ReferenceEquals(this, col))
                return true;
            return col.Name == Name;
        }

        /// <summary>
        /// Get hash code
        /// </summary>
        public override int GetHashCode()
        {
            // Hashes Name alone to stay consistent with the Equals overloads. A null Name hashes
            // to 0 instead of throwing.
            return Name == null ? 0 : Name.GetHashCode();
        }


        /// <summary>
        /// Equals
        /// </summary>
        public Boolean Equals(String col)
        {
            // Two nulls compare equal, so a column with a null Name equals a null string.
            return col == Name;
        }

        /// <summary>
        /// Equals
        /// </summary>
        public override Boolean Equals(Object obj)
        {
            // A string argument is compared with Name, so a column named "id" equals "id". A
            // PgColumn goes through the IColumn overload. Any other object, including other
            // IColumn implementations, returns false.
            if (obj is String s)
                return Equals(s);
            if (obj is PgColumn column)
                return Equals((IColumn)column);
            return false;
        }

        /// <summary>
        /// Is this column geometry type
        /// </summary>
        public Boolean IsGeom => PgColType == NpgsqlDbType.Geometry;

        /// <summary>
        /// Get format 
        /// </summary>
        private void GetFormat()
        {
            // Each matched case sets Type and Searchable and returns. Only the date and timestamp
            // cases write Format, so any other name leaves the previous Format in place. Names
            // such as "datetime2", "number" and "varchar2" are accepted alongside the PostgreSQL
            // names.
            switch (DataType.ToLower())

            {
                case "date":
                    Type = typeof(DateTime);
                    // "{0:d}" is the short date pattern and "{0:G}" below is the general date and
                    // long time pattern, both written as composite format strings.
                    Format = "{0:d}";
                    Searchable = true;
                    return;
                case "datetime":
                    Type = typeof(DateTime);
                    Format = "{0:G}";
                    Searchable = true;
                    return;
                case "datetime2":
                case "timestamp without time zone":
                case "timestamp with time zone":
                    Type = typeof(DateTime);
                    Format = "{0:G}";
                    Searchable = true;
                    return;
                case "number":
                    // When this extension check passes, the column becomes Decimal without looking
                    // at DataTypeLength. Both values are read as they stand at the moment DataType
                    // is assigned.
                    if (DataTypeDecimalplaces.IsNotEmpty())
                    {
                        Type = typeof(Decimal);
                        Searchable = true;
                        return;
                    }
                    // Length selects the type: 1 gives Boolean, 3 Byte, 6 Int16, 10 Int32 and 19
                    // Int64. Any other length, e.g. 5, matches no case, and the return below skips
                    // the fallback. Type and Searchable then keep their earlier values, which are
                    // null and false on a new column.
                    switch (DataTypeLength)
                    {
                        case 1:
                            Type = typeof(Boolean);
                            Searchable = true;
                            break;
                        case 3:
                            Type = typeof(Byte);
                            Searchable = true;
                            break;
                        case 6:
                            Type = typeof(Int16);
                            Searchable = true;
                            break;
                        case 10:
                            Type = typeof(Int32);
                            Searchable = true;
                            break;
                        case 19:
                            Type = typeof(Int64);
                            Searchable = true;
                            break;
                    }
                    return;
                case "decimal":
                case "numeric":
                    Type = typeof(Decimal);
                    Searchable = true;
                    return;
                case "float":
                case "real":
                case "double precision":
                    // All three floating-point names map to Double, so single-precision "real" is
                    // widened to Double here.
                    Type = typeof(Double);
                    Searchable = true;
                    return;
                // Integer widths up to 32 bits are displayed as Int32, and bigint as Int64.
                case "int":
                case "smallint":
                case "integer":
                    Type = typeof(Int32);
                    Searchable = true;
                    return;
                case "bigint":
                    Type = typeof(Int64);
                    Searchable = true;
                    return;
                case "boolean":
                    Type = typeof(Boolean);
                    Searchable = true;
                    return;
                case "varchar2":
                case "char":
                case "varchar":
                case "nchar":
                case "nvarchar":
                case "nvarchar2":
                case "character":
                case "character varying":
                case "text":
                    // Every listed character type becomes a searchable String, whatever its
                    // declared length.
                    Type = typeof(String);
                    Searchable = true;
                    return;
                case "sdo_geometry":
                // Spatial names get String and are not searchable. This is the same outcome as the
                // fallback, but these names are matched explicitly and return early.
                case "geometry":
                case "geography":
                case "st_annotation_text":
                    Type = typeof(String);
                    Searchable = false;
                    return;
            }
            // This is the fallback for every name not listed, such as "uuid" or "interval".
            // The column is shown as a string and cannot be searched.
            Type = typeof(String);
            Searchable = false;
        }
    }
}
