/*
 * Reads column values from ADO.NET DataRow objects as typed results, substituting defaults when a
 * value is missing. Most typed getters funnel into the generic Get, which reads the requested row
 * version, returns the default for null or DBNull, casts when the stored object already has the
 * target type, and otherwise hands conversion to ObjectExtensions.ConvertTo. The date getters
 * layer on Get, using DateTime.MinValue as the marker for an absent date. The type getters read a
 * type name from a string column, resolve it by reflection, and can create an instance of it with
 * fallbacks.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using System.Data;

[StandardModule()]
[ComVisible(false)]
public sealed class DataRowExtensions
{
    /// <summary>
    /// Delegates to the full overload, passing default(T) as the fallback, e.g. 0 for int or null
    /// for string.
    /// </summary>
    public static T Get<T>(DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        DataRow argrow = row;
        string argfield = field;
        T defaultValue = default(T);
        return Get<T>(argrow, argfield, defaultValue, version);
    }

    public static T Get<T>(DataRow row, string field, T defaultValue, DataRowVersion version = DataRowVersion.Default)
    {
        // The two-argument DataRow indexer throws if the column does not exist or the row lacks
        // the requested version, such as Original on a newly added row.
        var value = RuntimeHelpers.GetObjectValue(row[field, version]);
        T result;
        // Both DBNull and null yield the caller's default, so a missing value never reaches the
        // cast or the conversion.
        if (value == DBNull.Value || value == null)
            result = defaultValue;
        else if (value is T)
            result = (T)value;
        else
            result = ObjectExtensions.ConvertTo<T>(RuntimeHelpers.GetObjectValue(value), defaultValue);
        return result;
    }

    public static byte[] GetBytes(DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        // Unlike Get, this uses the "as" operator, so DBNull or any non-byte-array value gives
        // null instead of a default.
        return row[field, version] as byte[];
    }

    public static string GetString(DataRow row, string field, string defaultValue = "", DataRowVersion version = DataRowVersion.Default)
    {
        return Get<string>(row, field, defaultValue, version);
    }

    public static Guid GetGuid(DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<Guid>(row, field, Guid.Empty, version);
    }

    public static DateTime? GetDateTimeNullable(DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        // MinValue stands for "no value" here; IsDateNotEmpty then decides whether the date
        // becomes null.
        var date = GetDateTime(row, field, DateTime.MinValue, version);

        return DateTimeExtensions.IsDateNotEmpty(date) ? date : new DateTime?();
    }

    public static DateTime GetDateTime(DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        return GetDateTime(row, field, DateTime.MinValue, version);
    }

    public static DateTime GetDateTime(DataRow row, string field, DateTime defaultValue, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<DateTime>(row, field, defaultValue, version);
    }

    public static DateTimeOffset GetDateTimeOffset(DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        // The stored DateTime is taken to be at offset zero, so DBNull gives DateTime.MinValue at
        // offset zero.
        return new DateTimeOffset(GetDateTime(row, field, version), TimeSpan.Zero);
    }

    public static DateTimeOffset GetDateTimeOffset(DataRow row, string field, DateTimeOffset defaultValue, DataRowVersion version = DataRowVersion.Default)
    {
        var date = GetDateTime(row, field, version);

        // A stored DateTime.MinValue and a missing value both return defaultValue, because they
        // cannot be told apart after GetDateTime.
        return DateTime.Compare(date, DateTime.MinValue) == 0 ? defaultValue : new DateTimeOffset(date, TimeSpan.Zero);
    }

    public static int GetInt32(DataRow row, string field, int defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<int>(row, field, defaultValue, version);
    }

    public static long GetInt64(DataRow row, string field, int defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<long>(row, field, defaultValue, version);
    }

    public static decimal GetDecimal(DataRow row, string field, long defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<decimal>(row, field, defaultValue, version);
    }

    public static bool GetBoolean(DataRow row, string field, bool defaultValue = false, DataRowVersion version = DataRowVersion.Default)
    {
        return Get(row, field, defaultValue, version);
    }

    public static double GetDouble(DataRow row, string field, double defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get(row, field, defaultValue, version);
    }

    public static Type GetType(DataRow row, string field)
    {
        return GetType(row, field, (Type)null);
    }

    public static Type GetType(DataRow row, string field, Type defaultValue)
    {
        var typeName = GetString(row, field, "", DataRowVersion.Default);
        Type result;
        if (StringExtensions.IsNotEmpty(typeName))
        {
            // Type.GetType returns null for an unknown name, so the default is used then; names
            // that are not assembly-qualified are only looked up in the calling assembly and
            // mscorlib.
            result = Type.GetType(typeName) ?? defaultValue;
        }
        else
        {
            result = defaultValue;
        }

        return result;
    }

    public static object GetTypeInstance(DataRow row, string field)
    {
        return GetTypeInstance(row, field, (Type)null);
    }

    public static object GetTypeInstance(DataRow row, string field, Type defaultValue)
    {
        var type = GetType(row, field, defaultValue);

        // Activator.CreateInstance needs a public parameterless constructor on the resolved type.
        return type != null ? Activator.CreateInstance(type) : null;
    }

    public static T GetTypeInstance<T>(DataRow row, string field) where T : class
    {
        return GetTypeInstance(row, field) as T;
    }

    public static T GetTypeInstanceSafe<T>(DataRow row, string field, Type type) where T : class
    {
        // The type named in the row wins; the given type is only used when the row gives no type
        // or its instance is not a T.
        var instance = GetTypeInstance(row, field) as T;
        if (instance == null)
            instance = Activator.CreateInstance(type) as T;
        return instance;
    }

    public static T GetTypeInstanceSafe<T>(DataRow row, string field) where T : class, new()
    {
        var instance = GetTypeInstance(row, field) as T;
        // Falls back to new T() through the new() constraint.
        if (instance == null)
            instance = Activator.CreateInstance<T>();
        return instance;
    }

    public static bool IsValueDBNull(DataRow row, string field)
    {
        // Checks the Default row version, which differs from the version parameter the getters
        // accept.
        return RuntimeHelpers.GetObjectValue(row[field]) == DBNull.Value;
    }
}
