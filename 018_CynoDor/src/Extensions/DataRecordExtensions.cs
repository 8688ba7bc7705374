using System;
using System.Data;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Field values of a data reader's current record by column name, as the data providers
    /// (CynoDor.Data.PostgreSQL, CynoDor.Data.SQLite) read them; DBNull gives the default value.
    /// </summary>
    public static class DataRecordExtensions
    {
        public static string GetString(this IDataRecord record, string field, string defaultValue = "")
        {
            var value = record[field];
            return value == null || value == DBNull.Value ? defaultValue : value.ToString();
        }

        public static int GetInt32(this IDataRecord record, string field, int defaultValue = 0)
        {
            var value = record[field];
            return value == null || value == DBNull.Value ? defaultValue : Convert.ToInt32(value);
        }

        /// <summary>
        /// True when the value is not its type's default (0, false, Guid.Empty...).
        /// </summary>
        public static bool IsNotEmpty<T>(this T value) where T : struct
        {
            return ValueTypeExtensions.IsNotEmpty(value);
        }
    }
}
