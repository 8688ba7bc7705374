/*
 * Reads, writes and converts ADO.NET row values, and holds nested classes that describe database
 * schema objects. The static helpers read a cell and return a typed value, using an empty string,
 * 0 or false when the cell is DBNull. They write a cell only when the new value differs from the
 * stored one. They also set zero defaults on columns, detect pending changes, compute column
 * maxima, and convert user text to a column's type, truncating or clamping and reporting the
 * adjustment through errMsg. The nested classes (tables, columns, constraints, indexes,
 * relationships, triggers, views, procedures and functions) are property holders that implement
 * contract interfaces, create their lists on first read, and match names case-insensitively.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using CynoDor.Contracts.Data;

namespace CynoDor.Data
{
    /// <summary>
    /// Stateless static helpers with nested metadata classes; ComVisible(false) keeps the class out
    /// of COM type export.
    /// </summary>
    [ComVisible(false)]
    public class DataTools
    {
        /// <summary>
        /// A DBNull cell and a cell holding only blanks both come back as "", so callers cannot
        /// tell them apart; for example "  abc " becomes "abc".
        /// </summary>
        public static string GetTrimmedRecValueS(DataRow rec, string columnName)
        {
            if (!rec.IsNull(columnName))
            {
                return Strings.Trim(rec[columnName].ToString());
            }
            return "";
        }

        /// <summary>
        /// Compares the view's indexer result directly with DBNull.Value instead of going through
        /// Row, and otherwise behaves like the DataRow overload.
        /// </summary>
        public static string GetTrimmedRecValueS(DataRowView rec, string columnName)
        {
            if (rec[columnName] != DBNull.Value)
            {
                return Strings.Trim(rec[columnName].ToString());
            }
            return "";
        }

        /// <summary>
        /// Reads by ordinal position; a colNum outside the row's columns makes the DataRow indexer
        /// throw.
        /// </summary>
        public static string GetTrimmedRecValueS(DataRow rec, int colNum)
        {
            if (!rec.IsNull(colNum))
            {
                return Strings.Trim(rec[colNum].ToString());
            }
            return "";
        }

        /// <summary>
        /// Unlike the GetTrimmedRecValueS overloads, leading and trailing whitespace is kept;
        /// DBNull still gives "".
        /// </summary>
        public static string GetRecValueS(DataRow row, string columnName)
        {
            if (!row.IsNull(columnName))
            {
                return row[columnName].ToString();
            }
            return "";
        }

        public static string GetRecValueS(DataRow row, int colNum)
        {
            if (!row.IsNull(colNum))
            {
                return row[colNum].ToString();
            }
            return "";
        }

        /// <summary>
        /// Forwards to the DataRow overload through rowView.Row, so null handling and the result
        /// are the same as for the row.
        /// </summary>
        public static string GetRecValueS(DataRowView rowView, string columnName)
        {
            return GetRecValueS(rowView.Row, columnName);
        }

        public static long GetRecValueL(DataRowView rowView, string columnName)
        {
            return GetRecValueL(rowView.Row, columnName);
        }

        /// <summary>
        /// A DBNull cell gives 0L, so 0 and "no value" look the same to the caller. Otherwise the
        /// cell's text is parsed with long.Parse, and text that is not a whole number in the long
        /// range throws FormatException or OverflowException.
        /// </summary>
        public static long GetRecValueL(DataRow row, string columnName)
        {
            if (!row.IsNull(columnName))
            {
                return long.Parse(row[columnName].ToString());
            }
            return 0L;
        }

        public static int GetRecValueI(DataRowView rowView, string columnName)
        {
            return GetRecValueI(rowView.Row, columnName);
        }

        /// <summary>
        /// Tests for DBNull with the VB Information helper rather than DataRow.IsNull, with the
        /// same effect. int.Parse then throws OverflowException for a stored value beyond the int
        /// range, such as a long cell holding 3000000000.
        /// </summary>
        public static int GetRecValueI(DataRow row, string columnName)
        {
            if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[columnName])))
            {
                return int.Parse(row[columnName].ToString());
            }
            return 0;
        }

        public static double GetRecValueDbl(DataRowView rowView, string columnName)
        {
            return GetRecValueDbl(rowView.Row, columnName);
        }

        /// <summary>
        /// The cell's ToString and double.Parse both use the current culture, so the decimal
        /// separator written is the one read back; DBNull gives 0.0.
        /// </summary>
        public static double GetRecValueDbl(DataRow row, string columnName)
        {
            if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[columnName])))
            {
                return double.Parse(row[columnName].ToString());
            }
            return 0.0;
        }

        public static bool GetRecValueB(DataRowView rowView, string columnName)
        {
            return GetRecValueB(rowView.Row, columnName);
        }

        /// <summary>
        /// bool.Parse accepts only "True" or "False" (case-insensitive, surrounding whitespace
        /// allowed). A Boolean column's ToString yields these, but a text cell holding "1" or "yes"
        /// throws FormatException.
        /// </summary>
        public static bool GetRecValueB(DataRow row, string columnName)
        {
            if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[columnName])))
            {
                return bool.Parse(row[columnName].ToString());
            }
            return false;
        }

        /// <summary>
        /// Sets DefaultValue to 0 on every non-auto-increment column of the listed types, so new
        /// rows start with zero instead of DBNull in those columns. The table is changed in place,
        /// and existing defaults on matching columns are overwritten.
        /// </summary>
        public static void SetNumericDefaultValues(ref DataTable dt)
        {
            IEnumerator enumerator = null;
            try
            {
                enumerator = dt.Columns.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    var current = (DataColumn)enumerator.Current;
                    // Auto-increment columns take their values from seed and step, so they are
                    // left alone.
                    if (current.AutoIncrement)
                    {
                        continue;
                    }

                    // The short type name is compared in binary (case-sensitive) mode. Int64,
                    // Single, String, DateTime and any other unlisted type keep their current
                    // default.
                    string name = current.DataType.Name;
                    if (Operators.CompareString(name, "Decimal", false) == 0 || Operators.CompareString(name, "Int32", false) == 0 || Operators.CompareString(name, "Int16", false) == 0 || Operators.CompareString(name, "Double", false) == 0 || Operators.CompareString(name, "Byte", false) == 0 || Operators.CompareString(name, "Boolean", false) == 0)
                    {
                        current.DefaultValue = 0;
                    }
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }
        }

        /// <summary>
        /// Applies the per-table overload to each table of the set; the local variable exists only
        /// because the table overload takes its argument by ref.
        /// </summary>
        public static void SetNumericDefaultValues(ref DataSet ds)
        {
            IEnumerator enumerator = null;
            try
            {
                enumerator = ds.Tables.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    var table = (DataTable)enumerator.Current;
                    SetNumericDefaultValues(ref table);
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }
        }

        /// <summary>
        /// Writes only when the cell is DBNull or its text differs in a binary, case-sensitive
        /// comparison. For example, a stored "abc" with value "abc" is left untouched, while "ABC"
        /// is written. Skipping equal values means this call leaves the row's cells and state as
        /// they were when nothing differs.
        /// </summary>
        public static void UpdateColumn(DataRow row, string colName, string value)
        {
            if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[colName])) || Operators.CompareString(row[colName].ToString(), value, false) != 0)
            {
                row[colName] = value;
            }
        }

        /// <summary>
        /// Converts the stored cell with the VB Conversions helper before comparing: a stored 5
        /// with value 5 is skipped, and a DBNull cell is always written.
        /// </summary>
        public static void UpdateColumn(DataRow row, string colName, int value)
        {
            if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[colName])) || Conversions.ToInteger(row[colName]) != value)
            {
                row[colName] = value;
            }
        }

        /// <summary>
        /// Same rule for booleans: DBNull or a different stored truth value leads to a write.
        /// </summary>
        public static void UpdateColumn(DataRow row, string colName, bool value)
        {
            if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[colName])) || Conversions.ToBoolean(row[colName]) != value)
            {
                row[colName] = value;
            }
        }

        /// <summary>
        /// Long variant of the write-only-on-difference rule; the stored cell is converted with
        /// Conversions.ToLong before comparing.
        /// </summary>
        public static void UpdateColumn(DataRow row, string colName, long value)
        {
            if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[colName])) || Conversions.ToLong(row[colName]) != value)
            {
                row[colName] = value;
            }
        }

        /// <summary>
        /// Byte variant; Conversions.ToByte on the stored cell throws if the stored value does not
        /// fit in 0 to 255.
        /// </summary>
        public static void UpdateColumn(DataRow row, string colName, byte value)
        {
            if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[colName])) || Conversions.ToByte(row[colName]) != value)
            {
                row[colName] = value;
            }
        }

        /// <summary>
        /// Uses exact double equality, so a value that differs only in its last binary digits, such
        /// as 0.1 + 0.2 against a stored 0.3, counts as different and is written.
        /// </summary>
        public static void UpdateColumn(DataRow row, string colName, double value)
        {
            if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(row[colName])) || Conversions.ToDouble(row[colName]) != value)
            {
                row[colName] = value;
            }
        }

        /// <summary>
        /// Returns true at the first table that reports changes and does not look at later tables;
        /// a DataSet with no tables gives false.
        /// </summary>
        public static bool DataSetHasChanges(DataSet ds)
        {
            IEnumerator enumerator = null;
            try
            {
                enumerator = ds.Tables.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    if (DataTableHasChanges((DataTable)enumerator.Current))
                    {
                        return true;
                    }
                }
            }
            finally
            {
                (enumerator as IDisposable)?.Dispose();
            }

            return false;
        }

        public static bool DataTableHasChanges(DataTable dt)
        {
            // GetChanges returns null when the table has no added, modified or deleted rows, hence
            // the null test before Rows.Count; it builds a copy of the changed rows on each call.
            var changes = dt.GetChanges();
            return changes != null && changes.Rows.Count > 0;
        }

        /// <summary>
        /// Adds one to the current maximum, so a table with no matching rows gives 1 and a maximum
        /// of 41 gives 42. The checked context makes a maximum of int.MaxValue throw
        /// OverflowException instead of wrapping to int.MinValue.
        /// </summary>
        public static int GetNextMaxValue(DataTable dt, string colName, string filter)
        {
            return checked(GetMaxValue(dt, colName, filter) + 1);
        }

        /// <summary>
        /// Builds the aggregate expression by placing colName inside MAX(...) as is, so a column
        /// name that needs brackets in a DataTable expression must be passed with them. The filter
        /// restricts which rows are aggregated.
        /// </summary>
        public static int GetMaxValue(DataTable dt, string colName, string filter)
        {
            object objValue = RuntimeHelpers.GetObjectValue(dt.Compute("MAX(" + colName + ")", filter));
            // Compute yields DBNull when no row passes the filter or every value is null, and that
            // case is mapped to 0.
            if (objValue == DBNull.Value)
            {
                return 0;
            }

            // Conversions.ToInteger rounds a fractional maximum to the nearest even integer on a
            // tie, for example 2.5 gives 2 and 3.5 gives 4.
            return Conversions.ToInteger(objValue);
        }

        /// <summary>
        /// Turns user-entered text into a value matching the column's DataType, dispatching on the
        /// type's full name. errMsg is assigned only when the text is truncated or clamped;
        /// otherwise it keeps whatever the caller passed in, so callers should clear it first.
        /// Parse failures (FormatException) propagate to the caller.
        /// </summary>
        public static object ConvertValue(string value, string columnName, DataTable dt, ref string errMsg)
        {
            string fullName = dt.Columns[columnName].DataType.FullName;
            if (Operators.CompareString(fullName, typeof(string).FullName, false) == 0)
            {
                // A MaxLength of -1, the DataColumn default, means no limit and skips the check.
                // With MaxLength 5, "abcdefg" becomes "abcde" and errMsg names the column and the
                // limit.
                if (dt.Columns[columnName].MaxLength >= 0 && Strings.Len(value) > dt.Columns[columnName].MaxLength)
                {
                    errMsg = string.Concat(columnName, " wurde auf ", Conversions.ToString(dt.Columns[columnName].MaxLength), " Zeichen gekürzt!");
                    value = value.Substring(0, dt.Columns[columnName].MaxLength);
                }

                return value;
            }

            if (Operators.CompareString(fullName, typeof(DateTime).FullName, false) == 0)
            {
                // Empty text maps to DBNull so a date column can be cleared. Any other text goes
                // through DateTime.Parse with the current culture and throws FormatException if it
                // is not a date.
                if (Operators.CompareString(value, "", false) == 0)
                {
                    return DBNull.Value;
                }

                return DateTime.Parse(value);
            }

            if (Operators.CompareString(fullName, typeof(bool).FullName, false) == 0)
            {
                // Empty text means false; other text must be "True" or "False" for bool.Parse.
                if (Operators.CompareString(value, "", false) == 0)
                {
                    return false;
                }

                return bool.Parse(value);
            }

            if (Operators.CompareString(fullName, typeof(decimal).FullName, false) == 0)
            {
                // The empty case returns a boxed Int32 0, not a decimal, so the caller gets an int
                // object for this decimal column; non-empty text is parsed with decimal.Parse in
                // the current culture.
                if (Operators.CompareString(value, "", false) == 0)
                {
                    return 0;
                }

                return decimal.Parse(value);
            }

            if (Operators.CompareString(fullName, typeof(int).FullName, false) == 0)
            {
                if (Operators.CompareString(value, "", false) == 0)
                {
                    return 0;
                }

                // Parsing as double lets fractional or exponent text through, such as "1.5e3". The
                // range checks run before the int conversion so that out-of-range input is clamped
                // instead of throwing. For example, "3000000000" sets errMsg and returns
                // int.MaxValue.
                double value2 = double.Parse(value);
                if (value2 > 2147483647.0)
                {
                    errMsg = string.Concat(columnName, " muss kleiner oder gleich ", Conversions.ToString(int.MaxValue), " sein.");
                    return int.MaxValue;
                }

                if (value2 < -2147483648.0)
                {
                    errMsg = string.Concat(columnName, " muss größer oder gleich ", Conversions.ToString(int.MinValue), " sein.");
                    return int.MinValue;
                }

                // Within range, Conversions.ToInteger rounds half to even: "2.5" gives 2 and "3.5"
                // gives 4.
                return Conversions.ToInteger(value2);
            }

            if (Operators.CompareString(fullName, typeof(short).FullName, false) == 0)
            {
                if (Operators.CompareString(value, "", false) == 0)
                {
                    return 0;
                }

                // Conversion.Val reads the leading numeric part and ignores the rest, always
                // treats the period as the decimal point, and yields 0 for non-numeric text
                // instead of throwing. For example, "12abc" gives 12, and "40000" is clamped to
                // 32767 with errMsg set.
                double num = Conversion.Val(value);
                if (num > 32767.0)
                {
                    errMsg = string.Concat(columnName, " muss kleiner oder gleich ", Conversions.ToString(short.MaxValue), " sein.");
                    return short.MaxValue;
                }

                if (num < -32768.0)
                {
                    errMsg = string.Concat(columnName, " muss größer oder gleich ", Conversions.ToString(-32768), " sein.");
                    return short.MinValue;
                }

                // Rounds like the int branch, so "2.5" gives 2.
                return Conversions.ToShort(num);
            }

            if (Operators.CompareString(fullName, typeof(double).FullName, false) == 0)
            {
                if (Operators.CompareString(value, "", false) == 0)
                {
                    // As in the decimal branch, the empty case hands back a boxed Int32 0 rather
                    // than a double.
                    return 0;
                }

                return double.Parse(value);
            }

            // Column types not listed above (for example Int64, Byte or Guid) receive the input
            // string unchanged.
            return value;
        }

        /// <summary>
        /// Describes one table: name, schema, primary-key index, auto-column settings, and lists of
        /// columns, indexes, relationships, triggers and constraints. Each list is created on first
        /// read and has no setter, so callers fill the returned instance; name lookups ignore case.
        /// </summary>
        public class TableInfo : ITableInfo
        {
            private string _TableName;

            private string _TableSchema;

            private IIndexInfo _PrimaryKey;

            private bool _AutoColumns;

            private string _AutoColumnsTableName;

            private List<IColumnInfo> _columnInfos;

            private List<IIndexInfo> _indexInfos;

            private List<IRelationShipInfo> _relationShipInfos;

            private List<ITriggerInfo> _triggerInfos;

            private List<ConstraintInfo> _constraintInfos;

            public string TableName
            {
                get
                {
                    return _TableName;
                }
                set
                {
                    _TableName = value;
                }
            }

            public string TableSchema
            {
                get
                {
                    return _TableSchema;
                }
                set
                {
                    _TableSchema = value;
                }
            }

            public IIndexInfo PrimaryKey
            {
                get
                {
                    return _PrimaryKey;
                }
                set
                {
                    _PrimaryKey = value;
                }
            }

            public bool AutoColumns
            {
                get
                {
                    return _AutoColumns;
                }
                set
                {
                    _AutoColumns = value;
                }
            }

            public string AutoColumnsTableName
            {
                get
                {
                    return _AutoColumnsTableName;
                }
                set
                {
                    _AutoColumnsTableName = value;
                }
            }

            /// <summary>
            /// Never returns null: the first read creates the empty list that later reads and
            /// additions share.
            /// </summary>
            public List<IColumnInfo> ColumnInfos
            {
                get
                {
                    if (_columnInfos == null)
                    {
                        _columnInfos = new List<IColumnInfo>();
                    }

                    return _columnInfos;
                }
            }

            public List<IIndexInfo> IndexInfos
            {
                get
                {
                    if (_indexInfos == null)
                    {
                        _indexInfos = new List<IIndexInfo>();
                    }

                    return _indexInfos;
                }
            }

            public List<IRelationShipInfo> RelationShipInfos
            {
                get
                {
                    if (_relationShipInfos == null)
                    {
                        _relationShipInfos = new List<IRelationShipInfo>();
                    }

                    return _relationShipInfos;
                }
            }

            public List<ITriggerInfo> TriggerInfos
            {
                get
                {
                    if (_triggerInfos == null)
                    {
                        _triggerInfos = new List<ITriggerInfo>();
                    }

                    return _triggerInfos;
                }
            }

            public List<ConstraintInfo> ConstraintInfos
            {
                get
                {
                    if (_constraintInfos == null)
                    {
                        _constraintInfos = new List<ConstraintInfo>();
                    }

                    return _constraintInfos;
                }
            }

            /// <summary>
            /// Scans linearly and lowercases both names with the current culture, so "PK_Orders"
            /// matches "pk_orders"; the first match wins when names repeat.
            /// </summary>
            public bool ContainsConstraint(string constraintName)
            {
                foreach (ConstraintInfo constraintInfo in ConstraintInfos)
                {
                    if (Operators.CompareString(constraintInfo.Name.ToLower(), constraintName.ToLower(), false) == 0)
                    {
                        return true;
                    }
                }

                return false;
            }

            /// <summary>
            /// Uses the same case-insensitive matching as ContainsConstraint and returns null when
            /// nothing matches.
            /// </summary>
            public ConstraintInfo GetConstraintInfo(string constraintName)
            {
                foreach (ConstraintInfo constraintInfo in ConstraintInfos)
                {
                    if (Operators.CompareString(constraintInfo.Name.ToLower(), constraintName.ToLower(), false) == 0)
                    {
                        return constraintInfo;
                    }
                }

                return null;
            }

            /// <summary>
            /// The foreach casts each IColumnInfo entry to ColumnInfo, so every entry must be a
            /// ColumnInfo instance; any other implementation raises InvalidCastException here.
            /// </summary>
            public bool ContainsColumn(string columnName)
            {
                foreach (ColumnInfo columnInfo in ColumnInfos)
                {
                    if (Operators.CompareString(columnInfo.ColumnName.ToLower(), columnName.ToLower(), false) == 0)
                    {
                        return true;
                    }
                }

                return false;
            }

            /// <summary>
            /// Returns the first entry whose name matches case-insensitively, or null; it carries
            /// the same ColumnInfo cast requirement as ContainsColumn.
            /// </summary>
            public IColumnInfo GetColumnInfo(string columnName)
            {
                foreach (ColumnInfo columnInfo in ColumnInfos)
                {
                    if (Operators.CompareString(columnInfo.ColumnName.ToLower(), columnName.ToLower(), false) == 0)
                    {
                        return columnInfo;
                    }
                }

                return null;
            }

            /// <summary>
            /// Names come back in list order and in their stored casing, not lowercased.
            /// </summary>
            public List<string> GetColumnNames()
            {
                return ColumnInfos.Select(ci => ci.ColumnName).ToList();
            }
        }

        /// <summary>
        /// Holds a named table constraint with its kind, column names and constraint text; the name
        /// is fixed at construction.
        /// </summary>
        public class ConstraintInfo
        {
            /// <summary>
            /// Byte-backed kinds with PrimaryKey = 1 and Check = 2; a Type field that is never
            /// assigned stays 0, which matches neither member.
            /// </summary>
            public enum ConstraintType : byte
            {
                PrimaryKey = 1,

                Check
            }

            private List<string> _columnNames;

            public ConstraintType Type;

            private string _Name;

            private string _Constraint;

            public ConstraintInfo(string name)
            {
                _Name = name;
            }

            /// <summary>
            /// Created on first read when null; assigning null through the setter makes the next
            /// read start a new empty list.
            /// </summary>
            public List<string> ColumnNames
            {
                get
                {
                    if (_columnNames == null)
                    {
                        _columnNames = new List<string>();
                    }

                    return _columnNames;
                }
                set
                {
                    _columnNames = value;
                }
            }

            public string Name => _Name;

            public string Constraint
            {
                get
                {
                    return _Constraint;
                }
                set
                {
                    _Constraint = value;
                }
            }
        }

        /// <summary>
        /// Describes one column: name, .NET type full name, size, default text, nullability, auto
        /// value, decimal places and position. Equality compares only nullability, decimal places,
        /// name and type, plus size for string columns; DefaultValue, AutoValue and Position never
        /// take part.
        /// </summary>
        public class ColumnInfo : IComparable<ColumnInfo>, IEqualityComparer<ColumnInfo>, IEquatable<ColumnInfo>, IColumnInfo
        {
            private string _ColumnName;

            private string _DataTypeFullName;

            private int _ColumnSize;

            private string _DefaultValue;

            private bool _AllowNull;

            private bool _AutoValue;

            private int _ColumnDecimalPlaces;

            private int _Position;

            public string ColumnName
            {
                get
                {
                    return _ColumnName;
                }
                set
                {
                    _ColumnName = value;
                }
            }

            public string DataTypeFullName
            {
                get
                {
                    return _DataTypeFullName;
                }
                set
                {
                    _DataTypeFullName = value;
                }
            }

            public int ColumnSize
            {
                get
                {
                    return _ColumnSize;
                }
                set
                {
                    _ColumnSize = value;
                }
            }

            public string DefaultValue
            {
                get
                {
                    return _DefaultValue;
                }
                set
                {
                    _DefaultValue = value;
                }
            }

            public bool AllowNull
            {
                get
                {
                    return _AllowNull;
                }
                set
                {
                    _AllowNull = value;
                }
            }

            public bool AutoValue
            {
                get
                {
                    return _AutoValue;
                }
                set
                {
                    _AutoValue = value;
                }
            }

            public int ColumnDecimalPlaces
            {
                get
                {
                    return _ColumnDecimalPlaces;
                }
                set
                {
                    _ColumnDecimalPlaces = value;
                }
            }

            public int Position
            {
                get
                {
                    return _Position;
                }
                set
                {
                    _Position = value;
                }
            }

            /// <summary>
            /// Reports only whether the two columns match under Equals (0) or not (-1); it gives no
            /// ordering between columns.
            /// </summary>
            public int CompareTo(ColumnInfo ci)
            {
                if (!Equals(this, ci))
                {
                    return -1;
                }

                return 0;
            }

            /// <summary>
            /// Routes through the instance Equals with ignoreNullable false, so nullability
            /// differences make the columns unequal.
            /// </summary>
            public bool Equals(ColumnInfo x, ColumnInfo y)
            {
                return x.Equals(y, false);
            }

            /// <summary>
            /// Checks run in this order: nullability (unless ignored), decimal places, name, then
            /// type name, with name and type compared case-insensitively. "Name" and "name" of type
            /// "System.Int32" in both, with equal decimal places, are equal. Size is compared only
            /// for string columns, and for every other type it is ignored.
            /// </summary>
            public bool Equals(IColumnInfo x, IColumnInfo y, bool ignoreNullable)
            {
                if (!ignoreNullable && x.AllowNull != y.AllowNull)
                {
                    return false;
                }

                if (x.ColumnDecimalPlaces != y.ColumnDecimalPlaces)
                {
                    return false;
                }

                if (Operators.CompareString(x.ColumnName.ToLower(), y.ColumnName.ToLower(), false) != 0)
                {
                    return false;
                }

                if (Operators.CompareString(x.DataTypeFullName.ToLower(), y.DataTypeFullName.ToLower(), false) != 0)
                {
                    return false;
                }

                // For strings, sizes must match, with one exception: x at 2147483647 and y at 0
                // pass. The check runs in one direction only, so x at 0 and y at 2147483647 still
                // return false.
                if (Operators.CompareString(x.DataTypeFullName.ToLower(), typeof(string).FullName.ToLower(), false) == 0 && x.ColumnSize != y.ColumnSize)
                {
                    if (x.ColumnSize != 2147483647 || y.ColumnSize != 0)
                    {
                        return false;
                    }
                }

                return true;
            }

            public int GetHashCode(ColumnInfo obj)
            {
                return base.GetHashCode();
            }

            /// <summary>
            /// Resolves to the two-ColumnInfo overload, so nullability is compared.
            /// </summary>
            public bool Equals(ColumnInfo other)
            {
                return Equals(this, other);
            }

            public bool Equals(IColumnInfo other)
            {
                return Equals(this, other, false);
            }

            /// <summary>
            /// With ignoreNullable true, two columns that differ only in AllowNull are equal.
            /// </summary>
            public bool Equals(IColumnInfo other, bool ignoreNullable)
            {
                return Equals(this, other, ignoreNullable);
            }
        }

        /// <summary>
        /// Describes one index: table, schema, name, flags for unique, primary key, clustered and
        /// spatial, spatial bounds, and its columns. Static factories create single-column indexes
        /// with generated names and the matching flags; none of them set TableSchema.
        /// </summary>
        public class IndexInfo : IIndexInfo
        {
            private string _TableName;

            private string _TableSchema;

            private string _IndexName;

            private bool _Unique;

            private bool _PrimaryKey;

            private bool _Clustered;

            private bool _Spatial;

            private Bounds _Bounds;

            private List<IColumnInfo> _columnInfos;

            public string TableName
            {
                get
                {
                    return _TableName;
                }
                set
                {
                    _TableName = value;
                }
            }

            public string TableSchema
            {
                get
                {
                    return _TableSchema;
                }
                set
                {
                    _TableSchema = value;
                }
            }

            public string IndexName
            {
                get
                {
                    return _IndexName;
                }
                set
                {
                    _IndexName = value;
                }
            }

            public bool Unique
            {
                get
                {
                    return _Unique;
                }
                set
                {
                    _Unique = value;
                }
            }

            public bool PrimaryKey
            {
                get
                {
                    return _PrimaryKey;
                }
                set
                {
                    _PrimaryKey = value;
                }
            }

            public bool Clustered
            {
                get
                {
                    return _Clustered;
                }
                set
                {
                    _Clustered = value;
                }
            }

            public bool Spatial
            {
                get
                {
                    return _Spatial;
                }
                set
                {
                    _Spatial = value;
                }
            }

            public Bounds Bounds
            {
                get
                {
                    return _Bounds;
                }
                set
                {
                    _Bounds = value;
                }
            }

            public List<IColumnInfo> ColumnInfos
            {
                get
                {
                    if (_columnInfos == null)
                    {
                        _columnInfos = new List<IColumnInfo>();
                    }

                    return _columnInfos;
                }
            }

            /// <summary>
            /// Produces a clustered unique index named like a primary key but with PrimaryKey
            /// false; for table "Orders" the name is "PK_Orders".
            /// </summary>
            public static IndexInfo NewPrimaryKeyForViewIndex(string tableName, ColumnInfo colInfo)
            {
                IndexInfo indexInfo = NewPrimaryKeyIndex(tableName, $"PK_{tableName}", colInfo);
                indexInfo.PrimaryKey = false;
                indexInfo.Clustered = true;
                indexInfo.Unique = true;
                return indexInfo;
            }

            /// <summary>
            /// Uses the default name "PK_" plus the table name, for example "PK_Orders".
            /// </summary>
            public static IndexInfo NewPrimaryKeyIndex(string tableName, ColumnInfo colInfo)
            {
                return NewPrimaryKeyIndex(tableName, $"PK_{tableName}", colInfo);
            }

            /// <summary>
            /// Builds the single-column index through the column constructor, then sets only
            /// PrimaryKey; Unique and Clustered stay false.
            /// </summary>
            public static IndexInfo NewPrimaryKeyIndex(string tableName, string indexName, ColumnInfo colInfo)
            {
                IndexInfo indexInfo = new IndexInfo(tableName, indexName, colInfo);
                indexInfo.PrimaryKey = true;
                return indexInfo;
            }

            /// <summary>
            /// The default name joins table and column, so table "Orders" with column "Geom" gives
            /// "SI_Orders_Geom".
            /// </summary>
            public static IndexInfo NewSpatialIndex(string tableName, ColumnInfo colInfo, Bounds bounds)
            {
                return NewSpatialIndex(tableName, $"SI_{tableName}_{colInfo.ColumnName}", colInfo, bounds);
            }

            public static IndexInfo NewSpatialIndex(string tableName, string indexName, ColumnInfo colInfo, Bounds bounds)
            {
                IndexInfo indexInfo = new IndexInfo(tableName, indexName, colInfo);
                indexInfo.Spatial = true;
                indexInfo.Bounds = bounds;
                return indexInfo;
            }

            /// <summary>
            /// The default name "UI_" plus the table name does not include the column, so a second
            /// unique index on the same table needs the overload that takes an index name to get a
            /// distinct name.
            /// </summary>
            public static IndexInfo NewUniqueIndex(string tableName, ColumnInfo colInfo)
            {
                IndexInfo indexInfo = new IndexInfo(tableName, $"UI_{tableName}", colInfo);
                indexInfo.Unique = true;
                return indexInfo;
            }

            public static IndexInfo NewUniqueIndex(string tableName, string indexName, ColumnInfo colInfo)
            {
                IndexInfo indexInfo = new IndexInfo(tableName, indexName, colInfo);
                indexInfo.Unique = true;
                return indexInfo;
            }

            /// <summary>
            /// Starts with no columns; the ColumnInfos getter creates an empty list on first read.
            /// </summary>
            public IndexInfo()
            {
            }

            /// <summary>
            /// Sets the flags directly but adds no columns.
            /// </summary>
            public IndexInfo(string tableName, string indexName, bool unique, bool primaryKey)
            {
                TableName = tableName;
                IndexName = indexName;
                Unique = unique;
                PrimaryKey = primaryKey;
            }

            /// <summary>
            /// Seeds the column list with exactly the one given column; the factories then set
            /// flags on the result.
            /// </summary>
            public IndexInfo(string tableName, string indexName, ColumnInfo colInfo)
            {
                TableName = tableName;
                IndexName = indexName;
                _columnInfos = new List<IColumnInfo>() { colInfo };
            }
        }

        /// <summary>
        /// Describes a foreign-key relationship between a primary-key table and a foreign-key
        /// table, with its type, name and the column lists on each side. Both column lists are
        /// created on first read and filled by callers.
        /// </summary>
        public class RelationShipInfo : IRelationShipInfo
        {
            private string _PrimaryKeyTableName;

            private string _PrimaryKeyTableSchema;

            private string _ForeignKeyTableName;

            private string _ForeignKeyTableSchema;

            private RelationShipType _RelationShipType;

            private string _relationShipName;

            private List<string> _primaryKeyColumns;

            private List<string> _foreignKeyColumns;

            public string PrimaryKeyTableName
            {
                get
                {
                    return _PrimaryKeyTableName;
                }
                set
                {
                    _PrimaryKeyTableName = value;
                }
            }

            public string PrimaryKeyTableSchema
            {
                get
                {
                    return _PrimaryKeyTableSchema;
                }
                set
                {
                    _PrimaryKeyTableSchema = value;
                }
            }

            public string ForeignKeyTableName
            {
                get
                {
                    return _ForeignKeyTableName;
                }
                set
                {
                    _ForeignKeyTableName = value;
                }
            }

            public string ForeignKeyTableSchema
            {
                get
                {
                    return _ForeignKeyTableSchema;
                }
                set
                {
                    _ForeignKeyTableSchema = value;
                }
            }

            public RelationShipType RelationShipType
            {
                get
                {
                    return _RelationShipType;
                }
                set
                {
                    _RelationShipType = value;
                }
            }

            /// <summary>
            /// When unset or empty, the name is built once and cached, for example
            /// "FK_OrderLines_Orders" for foreign-key table "OrderLines" and primary-key table
            /// "Orders". Later changes to the table names do not alter a cached name; setting null
            /// or "" makes the next read rebuild it.
            /// </summary>
            public string RelationShipName
            {
                get
                {
                    if (string.IsNullOrEmpty(_relationShipName))
                    {
                        _relationShipName = string.Format("FK_{0}_{1}", ForeignKeyTableName, PrimaryKeyTableName);
                    }

                    return _relationShipName;
                }
                set
                {
                    _relationShipName = value;
                }
            }

            public List<string> PrimaryKeyColumns
            {
                get
                {
                    if (_primaryKeyColumns == null)
                    {
                        _primaryKeyColumns = new List<string>();
                    }

                    return _primaryKeyColumns;
                }
            }

            public List<string> ForeignKeyColumns
            {
                get
                {
                    if (_foreignKeyColumns == null)
                    {
                        _foreignKeyColumns = new List<string>();
                    }

                    return _foreignKeyColumns;
                }
            }
        }

        /// <summary>
        /// Describes a table trigger: table, schema, the events it fires on, its function and a
        /// name that is generated when none is set.
        /// </summary>
        public class TriggerInfo : ITriggerInfo
        {
            private string _TableName;

            private string _SchemaName;

            private TriggerType _TriggerType;

            private string _TriggerFunction;

            private string _triggerName;

            public string TableName
            {
                get
                {
                    return _TableName;
                }
                set
                {
                    _TableName = value;
                }
            }

            public string SchemaName
            {
                get
                {
                    return _SchemaName;
                }
                set
                {
                    _SchemaName = value;
                }
            }

            public TriggerType TriggerType
            {
                get
                {
                    return _TriggerType;
                }
                set
                {
                    _TriggerType = value;
                }
            }

            public string TriggerFunction
            {
                get
                {
                    return _TriggerFunction;
                }
                set
                {
                    _TriggerFunction = value;
                }
            }

            /// <summary>
            /// Built on first read only while the field is null, and then cached. TableName must
            /// already be set because it is uppercased as the start of the name.
            /// </summary>
            public string TriggerName
            {
                get
                {
                    if (_triggerName == null)
                    {
                        _triggerName = TableName.ToUpper();
                        // Each event flag present adds its suffix in the fixed order insert,
                        // update, delete. For example, table "orders" with Insert and Update gives
                        // "ORDERS_INSERT_UPDATE_TRIGGER".
                        if ((TriggerType & TriggerType.Insert) == TriggerType.Insert)
                        {
                            _triggerName += "_INSERT";
                        }

                        if ((TriggerType & TriggerType.Update) == TriggerType.Update)
                        {
                            _triggerName += "_UPDATE";
                        }

                        if ((TriggerType & TriggerType.Delete) == TriggerType.Delete)
                        {
                            _triggerName += "_DELETE";
                        }

                        _triggerName += "_TRIGGER";
                    }

                    return _triggerName;
                }
                set
                {
                    _triggerName = value;
                }
            }
        }

        /// <summary>
        /// Plain holder for a view's name, schema, index used as its key, defining SQL,
        /// schema-binding flag and auto-column settings; it has no logic of its own.
        /// </summary>
        public class ViewInfo : IViewInfo
        {
            private string _ViewName;

            private string _ViewSchema;

            private IIndexInfo _PrimaryKey;

            private string _ViewSQL;

            private bool _SchemaBinding;

            private bool _AutoColumns;

            private string _AutoColumnsTableName;

            private string _AutoColumnsSchema;

            public string ViewName
            {
                get
                {
                    return _ViewName;
                }
                set
                {
                    _ViewName = value;
                }
            }

            public string ViewSchema
            {
                get
                {
                    return _ViewSchema;
                }
                set
                {
                    _ViewSchema = value;
                }
            }

            public IIndexInfo PrimaryKey
            {
                get
                {
                    return _PrimaryKey;
                }
                set
                {
                    _PrimaryKey = value;
                }
            }

            public string ViewSql
            {
                get
                {
                    return _ViewSQL;
                }
                set
                {
                    _ViewSQL = value;
                }
            }

            public bool SchemaBinding
            {
                get
                {
                    return _SchemaBinding;
                }
                set
                {
                    _SchemaBinding = value;
                }
            }

            public bool AutoColumns
            {
                get
                {
                    return _AutoColumns;
                }
                set
                {
                    _AutoColumns = value;
                }
            }

            public string AutoColumnsTableName
            {
                get
                {
                    return _AutoColumnsTableName;
                }
                set
                {
                    _AutoColumnsTableName = value;
                }
            }

            public string AutoColumnsSchema
            {
                get
                {
                    return _AutoColumnsSchema;
                }
                set
                {
                    _AutoColumnsSchema = value;
                }
            }
        }

        /// <summary>
        /// Plain holder for a stored procedure's name, schema, parameter text and body SQL.
        /// </summary>
        public class StoredProcedureInfo : IStoredProcedureInfo
        {
            private string _Name;

            private string _Schema;

            private string _Params;

            private string _SQL;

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

            public string Schema
            {
                get
                {
                    return _Schema;
                }
                set
                {
                    _Schema = value;
                }
            }

            public string Params
            {
                get
                {
                    return _Params;
                }
                set
                {
                    _Params = value;
                }
            }

            public string Sql
            {
                get
                {
                    return _SQL;
                }
                set
                {
                    _SQL = value;
                }
            }
        }

        /// <summary>
        /// Plain holder for a function's name, schema, parameter text, return type (full name, size
        /// and decimal places), body SQL and language.
        /// </summary>
        public class FunctionInfo : IFunctionInfo
        {
            private string _Name;

            private string _Schema;

            private string _Params;

            private string _ReturnDataTypeFullName;

            private int _ReturnDataTypeColumnSize;

            private int _ReturnDataTypeDecimalPlaces;

            private string _SQL;

            private string _Language;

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

            public string Schema
            {
                get
                {
                    return _Schema;
                }
                set
                {
                    _Schema = value;
                }
            }

            public string Params
            {
                get
                {
                    return _Params;
                }
                set
                {
                    _Params = value;
                }
            }

            public string ReturnDataTypeFullName
            {
                get
                {
                    return _ReturnDataTypeFullName;
                }
                set
                {
                    _ReturnDataTypeFullName = value;
                }
            }

            public int ReturnDataTypeColumnSize
            {
                get
                {
                    return _ReturnDataTypeColumnSize;
                }
                set
                {
                    _ReturnDataTypeColumnSize = value;
                }
            }

            public int ReturnDataTypeDecimalPlaces
            {
                get
                {
                    return _ReturnDataTypeDecimalPlaces;
                }
                set
                {
                    _ReturnDataTypeDecimalPlaces = value;
                }
            }

            public string SQL
            {
                get
                {
                    return _SQL;
                }
                set
                {
                    _SQL = value;
                }
            }

            public string Language
            {
                get
                {
                    return _Language;
                }
                set
                {
                    _Language = value;
                }
            }
        }
    }
}
