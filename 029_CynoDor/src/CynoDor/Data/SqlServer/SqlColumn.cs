/*
 * Describes one SQL Server column for listing and searching: its name, display name, declared type
 * text, and the .NET type and SqlDbType derived from that text. Setting DataType runs GetFormat,
 * which lowercases the text and fills Type, SqlType, Searchable and, for date types, Format.
 * Assigning DataType therefore overwrites those values, and any override must come after it.
 * Equality depends only on Name, compared case-sensitively, and works against another column or a
 * plain string. GetHashCode uses the same Name, so equal columns hash alike.
 */
using System;
using System.Linq;
using System.Data;
using Microsoft.VisualBasic.CompilerServices;
using CynoDor.Contracts.Data;

namespace CynoDor.Data.SqlServer
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class SqlColumn : IColumn
    {
        
        private string _Name;

        private string _DisplayName;

        /// <summary>
        /// Holds the raw type text; the derived fields are computed from it, not stored
        /// independently.
        /// </summary>
        private string _dataType;

        private Type _Type;

        private int _DataTypeLength;

        private int _DataTypeDecimalplaces;

        private int _DefaultOrder;

        private bool _IsPrimaryKey;

        private string _Format;

        private bool _Searchable;

        private SqlDbType _SqlType;

        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }

        public string DisplayName
        {
            get
            {
                return _DisplayName;
            }
            set
            {
                _DisplayName = value;
            }
        }

        public string DataType
        {
            get
            {
                return _dataType;
            }
            set
            {
                _dataType = value;
                // Each assignment re-derives the type fields, replacing any values set through
                // their own setters.
                GetFormat();
            }
        }

        public Type Type
        {
            get
            {
                return _Type;
            }
            set
            {
                _Type = value;
            }
        }

        public int DataTypeLength
        {
            get
            {
                return _DataTypeLength;
            }
            set
            {
                _DataTypeLength = value;
            }
        }

        public int DataTypeDecimalplaces
        {
            get
            {
                return _DataTypeDecimalplaces;
            }
            set
            {
                _DataTypeDecimalplaces = value;
            }
        }

        public int DefaultOrder
        {
            get
            {
                return _DefaultOrder;
            }
            set
            {
                _DefaultOrder = value;
            }
        }

        public bool IsPrimaryKey
        {
            get
            {
                return _IsPrimaryKey;
            }
            set
            {
                _IsPrimaryKey = value;
            }
        }

        public string Format
        {
            get
            {
                return _Format;
            }
            set
            {
                _Format = value;
            }
        }

        public bool Searchable
        {
            get
            {
                return _Searchable;
            }
            set
            {
                _Searchable = value;
            }
        }

        public SqlDbType SqlType
        {
            get
            {
                return _SqlType;
            }
            set
            {
                _SqlType = value;
            }
        }


        public SqlColumn() : this("")
        {
        }

        public SqlColumn(string name) : this(name, name)
        {
        }

        public SqlColumn(string name, string displayName)
        {
            this.Name = name;
            this.DisplayName = displayName;
            // The constructors never set DataType. Until it is assigned, Type and Format are null,
            // Searchable is false and SqlType holds enum value 0, which is SqlDbType.BigInt.
            this.DefaultOrder = -1;
        }

        public override string ToString()
        {
            // Returns the display name, which is the name unless the two-argument constructor was
            // given a different one.
            return DisplayName;
        }

        #region Interface-Implementations
        
        public bool Equals(IColumn col)
        {
            if ((object.ReferenceEquals(null, col)))
                return false;
            if ((object.ReferenceEquals(this, col)))
                return true;
            // CompareString with false compares binary and case-sensitively, and treats null as an
            // empty string. So "Id" and "ID" differ, while a null Name equals an empty one.
            return Operators.CompareString(col.Name, Name, false) == 0;
        }
        
        public bool Equals(string col)
        {
            // Same rule for a plain string: Equals("") is true for a column whose Name is null or
            // empty.
            return Operators.CompareString(col, Name, false) == 0;
        }
        
        public override bool Equals(object obj)
        {
            // A string argument goes to the string overload. Any other object counts only if it is
            // a SqlColumn, so another IColumn type returns false here even though Equals(IColumn)
            // would compare its name.
            if (obj is string)
            {
                return Equals(((string)obj).ToString());
            }
            else
            {
                var column = (obj as SqlColumn);
                if ((column).IsNotNull())
                    return Equals((IColumn)column);
                else
                    return false;
            }
        }

        public override int GetHashCode()
        {
            // A null Name hashes like "", matching how CompareString treats null. This keeps equal
            // columns on equal hash codes.
            return (Name ?? "").GetHashCode();
        }
        #endregion
        

        /// <summary>
        /// Runs from the DataType setter. A null DataType throws at the ToLower call, so null
        /// cannot be assigned.
        /// </summary>
        private void GetFormat()
        {
            // Matching is case-insensitive here, as in IsGeom below.
            string ToLower = DataType.ToLower();
            string t = ToLower;
            // Branches are tried in order and the first match wins. Only the date branches set
            // Format, so a column retyped from "date" to "int" keeps "{0:d}".
            if (Operators.CompareString(t, "datetime", false) == 0 || Operators.CompareString(t, "datetime2", false) == 0)
            {
                Type = typeof(DateTime);
                SqlType = SqlDbType.DateTime;
                // "{0:G}" is the general date-and-time pattern, while "date" below uses "{0:d}",
                // the short date pattern only.
                Format = "{0:G}";
                Searchable = true;
            }
            else if (Operators.CompareString(t, "date", false) == 0)
            {
                Type = typeof(DateTime);
                SqlType = SqlDbType.Date;
                Format = "{0:d}";
                Searchable = true;
            }
            else if (Operators.CompareString(t, "bit", false) == 0 || Operators.CompareString(t, "logical", false) == 0)
            {
                // "logical" is accepted as a synonym for bit.
                Type = typeof(bool);
                SqlType = SqlDbType.Bit;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "decimal", false) == 0 || Operators.CompareString(t, "numeric", false) == 0)
            {
                Type = typeof(decimal);
                SqlType = SqlDbType.Decimal;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "float", false) == 0)
            {
                Type = typeof(double);
                SqlType = SqlDbType.Float;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "int", false) == 0 || Operators.CompareString(t, "smallint", false) == 0 || Operators.CompareString(t, "integer", false) == 0)
            {
                // smallint is widened to int and reported as SqlDbType.Int, like int and integer.
                Type = typeof(int);
                SqlType = SqlDbType.Int;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "bigint", false) == 0)
            {
                Type = typeof(long);
                SqlType = SqlDbType.BigInt;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "char", false) == 0 || Operators.CompareString(t, "varchar", false) == 0)
            {
                // char and varchar both map to VarChar, and nchar and nvarchar below to NVarChar;
                // the fixed-length variants are not kept apart.
                Type = typeof(string);
                SqlType = SqlDbType.VarChar;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "nchar", false) == 0 || Operators.CompareString(t, "nvarchar", false) == 0)
            {
                Type = typeof(string);
                SqlType = SqlDbType.NVarChar;
                Searchable = true;
            }
            else if (Operators.CompareString(t, "geometry", false) == 0 || Operators.CompareString(t, "geography", false) == 0)
            {
                // Spatial types are carried as strings, marked Udt and excluded from search.
                // IsGeom tests the same two names.
                Type = typeof(string);
                SqlType = SqlDbType.Udt;
                Searchable = false;
            }
            else
            {
                // Any unlisted type text, such as "uniqueidentifier" or "text", becomes a
                // non-searchable VarChar string.
                Type = typeof(string);
                SqlType = SqlDbType.VarChar;
                Searchable = false;
            }
        }
        
        /// <summary>
        /// Unlike GetFormat, this does not throw on a null DataType; it returns false.
        /// </summary>
        public bool IsGeom
        {
            get
            {
                // This compares case-insensitively, matching the lowercasing GetFormat applies.
                return new string[] {
					"geometry",
					"geography"
				}.Contains(DataType, StringComparer.OrdinalIgnoreCase);
            }
        }
    }
    
}
