/*
 * Describes one PostgreSQL column and derives its driver type and CLR type from a single type-name
 * string. Setting DataType runs GetFormat at once, which fills Type, Format and Searchable.
 * PgColType and IsGeom work the NpgsqlDbType out again from the same string on every read.
 * GetFormat reads DataTypeLength and DataTypeDecimalplaces at the moment DataType is assigned, so
 * those two must be set first for the "number" branch to see them. Equality and hashing use Name
 * alone; DisplayName only affects ToString.
 */
using System;
using CynoDor.Contracts.Data;
using Npgsql;
using NpgsqlTypes;

namespace CynoDor.Data.PostgreSQL
{
    public class PgColumn : IColumn
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }

        /// <summary>
        /// Backing field for DataType. No constructor sets it, so it stays null until DataType is
        /// assigned, and PgColType or IsGeom must not be read before then.
        /// </summary>
        private string _dataType;
        public string DataType
        {
            get { return _dataType; }
            set
            {
                _dataType = value;
                // Type, Format and Searchable are recomputed on every assignment. Assigning the
                // same name again reruns the mapping, which picks up later changes to
                // DataTypeLength or DataTypeDecimalplaces.
                GetFormat();
            }
        }
        public NpgsqlDbType PgColType
        {
            get
            {
                // Lower-casing makes the match case-insensitive, so "INTEGER" and "integer" both
                // give Integer. Spelling and spacing must still match exactly: "timestamp(3)"
                // falls to Unknown.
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
                    // Serial names share the storage type of their integer width here. GetFormat
                    // lists none of them, so they end up as non-searchable strings there.
                    case "smallserial":
                        return NpgsqlDbType.Smallint;
                    case "integer":
                    case "serial":
                        return NpgsqlDbType.Integer;
                    case "bigint":
                    case "bigserial":
                        return NpgsqlDbType.Bigint;
                    case "real":
                        return NpgsqlDbType.Real;
                    case "double precision":
                        return NpgsqlDbType.Double;
                    case "numeric":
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
                    case "geometry":
                        return NpgsqlDbType.Geometry;
                    // User-defined types and every unlisted name both give Unknown, so PgColType
                    // alone cannot tell them apart.
                    case "user-defined":
                        return NpgsqlDbType.Unknown;
                    default:
                        return NpgsqlDbType.Unknown;
                }
            }
        }
        public Type Type { get; set; }
        public int DataTypeLength { get; set; }
        public int DataTypeDecimalplaces { get; set; }
        public int DefaultOrder { get; set; }
        public bool IsPrimaryKey { get; set; }
        public string Format { get; set; }
        public bool Searchable { get; set; }

        /// <summary>
        /// Chains through the one-argument form, so Name and DisplayName both become the empty
        /// string.
        /// </summary>
        public PgColumn() : this("") { }
        public PgColumn(string name) : this(name, name) { }

        /// <summary>
        /// Every constructor path ends here, so each new column starts with DefaultOrder -1 and
        /// DataType unset.
        /// </summary>
        public PgColumn(string name, string displayName)
        {
            Name = name;
            DisplayName = displayName;
            DefaultOrder = -1;
        }

        public override string ToString()
        {
            return DisplayName;
        }
        public bool Equals(IColumn col)
        {
            if (col is null)
                return false;

            // Optimization for a common success case.
            if (ReferenceEquals(this, col))
                return true;

            // The comparison uses Name only and is ordinal and case-sensitive, so "Id" and "id"
            // differ. A PgColumn equals any other IColumn implementation that has the same Name.
            return col.Name == Name;

        }
        /// <summary>
        /// The hash is derived from Name, matching Equals, so equal columns hash alike in
        /// hash-based collections.
        /// </summary>
        public override int GetHashCode() => Name?.GetHashCode() ?? 0;

        public bool Equals(string col)
        {
            // Compares the column directly with a bare name, using the same case-sensitive rule as
            // the IColumn overload.
            return col == Name;
        }

        public override bool Equals(object obj)
        {
            // Strings go to the string overload, so column.Equals("id") is true for a column named
            // "id". The reverse, "id".Equals(column), stays false, because string's own Equals
            // only accepts strings.
            if (obj is String)
                return Equals(Convert.ToString(obj));

            // Any object that is not a PgColumn, including another IColumn implementation, becomes
            // null here. Otherwise the call resolves to Equals(IColumn).
            PgColumn c = obj as PgColumn;
            return c.IsNotNull() && Equals(c);
        }

        /// <summary>
        /// True for "geometry" and "postgisgeometry". GetFormat gives "geometry" Type string with
        /// Searchable false.
        /// </summary>
        public bool IsGeom => PgColType == NpgsqlDbType.Geometry;

        private void GetFormat()
        {
            // Format is assigned only in the date and timestamp cases. Changing DataType from
            // "date" to "text" therefore leaves Format at "{0:d}".
            switch (DataType.ToLower())
            {
                case "date":
                    Type = typeof(DateTime);
                    // These are composite-format patterns for one value: {0:d} gives the culture's
                    // short date, and {0:G} below gives the general date and long time.
                    Format = "{0:d}";
                    Searchable = true;
                    break;
                case "datetime":
                case "datetime2":
                case "timestamp without time zone":
                case "timestamp with time zone":
                    Type = typeof(DateTime);
                    Format = "{0:G}";
                    Searchable = true;
                    break;
                case "number":
                    // When IsNotEmpty accepts the decimal-places value, the column becomes decimal
                    // whatever its length, and this branch leaves Format untouched.
                    if (DataTypeDecimalplaces.IsNotEmpty())
                    {
                        Type = typeof(decimal);
                        Searchable = true;
                    }
                    else
                    {
                        // Only lengths 1, 3, 6, 10 and 19 are mapped; for example, length 10 gives
                        // int. Any other length, such as 5, matches no case and leaves Type and
                        // Searchable as they were.
                        switch (DataTypeLength)
                        {
                            case 1:
                                Type = typeof(bool);
                                Searchable = true;
                                break;
                            case 3:
                                Type = typeof(byte);
                                Searchable = true;
                                break;
                            case 6:
                                Type = typeof(Int16);
                                Searchable = true;
                                break;
                            case 10:
                                Type = typeof(int);
                                Searchable = true;
                                break;
                            case 19:
                                Type = typeof(Int64);
                                Searchable = true;
                                break;
                        }
                    }
                    break;
                case "decimal":
                case "numeric":
                    Type = typeof(decimal);
                    Searchable = true;
                    break;
                case "float":
                case "real":
                case "double precision":
                    Type = typeof(double);
                    Searchable = true;
                    break;
                // Integer widths up to 32 bits map to int, and bigint to long.
                case "int":
                case "smallint":
                case "integer":
                    Type = typeof(int);
                    Searchable = true;
                    break;
                case "bigint":
                    Type = typeof(long);
                    Searchable = true;
                    break;
                case "boolean":
                    Type = typeof(bool);
                    Searchable = true;
                    break;
                case "varchar2":
                case "char":
                case "varchar":
                case "nchar":
                case "nvarchar":
                case "nvarchar2":
                case "character":
                case "character varying":
                case "text":
                    Type = typeof(string);
                    Searchable = true;
                    break;
                case "sdo_geometry":
                // Spatial and annotation names are listed explicitly but get the same result as
                // the default case: Type string with Searchable false.
                case "geometry":
                case "geography":
                case "st_annotation_text":
                    Type = typeof(string);
                    Searchable = false;
                    break;
                // Unlisted names, such as "uuid" or "interval", are treated as non-searchable
                // strings.
                default:
                    Type = typeof(string);
                    Searchable = false;
                    break;
            }
        }

    }
}
