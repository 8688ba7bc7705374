using System;
using System.Data;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Values of a DataRowView (the record card's GCF views, 025): the trimmed text of a column and a typed value with a
    /// default for a missing column or DBNull.
    /// </summary>
    public static class DataRowViewExtensions
    {
        public static string GetTrimmedRecValueS(this DataRowView row, string columnName)
        {
            if (row == null || !row.DataView.Table.Columns.Contains(columnName)) return "";
            var value = row[columnName];
            return value == null || value is DBNull ? "" : value.ToString().Trim();
        }

        public static T Get<T>(this DataRowView row, string columnName, T defaultValue)
        {
            if (row == null || !row.DataView.Table.Columns.Contains(columnName)) return defaultValue;
            var value = row[columnName];
            if (value == null || value is DBNull) return defaultValue;
            try { return (T)Convert.ChangeType(value, typeof(T)); }
            catch (Exception ex) when (ex is InvalidCastException || ex is FormatException || ex is OverflowException) { return defaultValue; }
        }
    }
}
