using System;
using System.Data;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Reader values by column name (010 OraDatabase reads ALL_TABLES/ALL_TAB_COLUMNS this way):
    /// DBNull or a missing value gives the default.
    /// </summary>
    public static class DataRecordExtensions
    {
        public static string GetString(this IDataRecord record, string name, string defaultValue = "")
        {
            var value = record[name];
            return value == null || value is DBNull ? defaultValue : value.ToString();
        }

        public static int GetInt32(this IDataRecord record, string name, int defaultValue = 0)
        {
            var value = record[name];
            return value == null || value is DBNull ? defaultValue : Convert.ToInt32(value);
        }
    }
}
