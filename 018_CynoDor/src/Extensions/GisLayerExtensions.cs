using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Dictionary, DataTable, DataSet and list helpers CynoDor.Gis (032) calls and no part holds.
    /// </summary>
    public static class GisLayerExtensions
    {
        // GetValue/SetValue on dictionaries: CollectionExtensions holds them.

        /// <summary>Removes the column when the table has it; returns the table.</summary>
        public static DataTable RemoveColumn(this DataTable dt, string columnName)
        {
            if (dt != null && dt.Columns.Contains(columnName)) dt.Columns.Remove(columnName);
            return dt;
        }

        /// <summary>Makes the column the table's primary key; returns the table.</summary>
        public static DataTable SetPrimaryKey(this DataTable dt, string columnName)
        {
            dt.PrimaryKey = new[] { dt.Columns[columnName] };
            return dt;
        }

        /// <summary>Adds the table to the set (a copy when it belongs to another set).</summary>
        public static void AddDataTable(this DataSet ds, DataTable dt)
        {
            ds.Tables.Add(dt.DataSet == null ? dt : dt.Copy());
        }

        /// <summary>The field as text; with throwError an empty (DBNull) field throws instead of giving "".</summary>
        public static string GetString(this DataRow row, string field, bool throwError)
        {
            if (throwError && row.IsNull(field))
                throw new ArgumentException("Field " + field + " has no value.", nameof(field));
            return row.GetString(field);
        }

        /// <summary>A new list in reverse order.</summary>
        public static List<T> Reversed<T>(this IEnumerable<T> list)
        {
            return list.Reverse().ToList();
        }
    }
}
