/*
 * Reads typed values from DataRow fields with a fallback when the field is DBNull or null, and
 * writes column values only when they differ from what is stored. Every typed getter goes through
 * Get<T> with its own default value, and the date, offset, string and type readers build on those
 * getters. The type helpers read a type name from a field, resolve it and create an instance of
 * it. The UpdateColumn overloads compare the stored value with the new one before assigning it.
 */
using System;
using System.Data;
using Microsoft.VisualBasic.CompilerServices;

[StandardModule]
public static class DataRowExtensions
{
    /// <summary>
    /// Without an explicit fallback, DBNull and null yield default(T), for example 0 for int or
    /// null for string.
    /// </summary>
    public static T Get<T>(this DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<T>(row, field, default(T), version);
    }

    public static T Get<T>(this DataRow row, string field, T defaultValue, DataRowVersion version = DataRowVersion.Default)
    {
        // The DataRow indexer picks the requested row version, so reading Original or Proposed
        // values goes through the same path as reading the current value.
        var value = row[field, version];

        // Both DBNull and a null value return the caller's default, so a database null never
        // reaches the cast or the conversion below.
        if (value == DBNull.Value || value == null)
        {
            return defaultValue;
        }

        // A direct cast only works when the boxed value is exactly T. An int column read with
        // Get<long> fails this test and goes to ConvertTo instead.
        if (value is T)
        {
            return (T)value;
        }
        else
        {
            return ObjectExtensions.ConvertTo<T>(value, defaultValue);
        }
    }

    public static byte[] GetBytes(this DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        // The as cast gives null for DBNull or for any value that is not a byte array, so this
        // method ignores the version default mechanics of Get<T>.
        return row[field, version] as byte[];
    }

    public static string GetString(this DataRow row, string field, string defaultValue = "", DataRowVersion version = DataRowVersion.Default, bool trim = false)
    {
        string result = Get<string>(row, field, defaultValue, version);
        if (!trim)
            return result;

        // Trimming happens after the default is applied, so a default of " x " comes back as "x"
        // too.
        return result.Trim();
    }

    public static Guid GetGuid(this DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<Guid>(row, field, Guid.Empty, version);
    }

    public static DateTime? GetDateTimeNullable(this DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        // DBNull yields DateTime.MinValue, which IsDateNotEmpty then judges to pick between the
        // date and null.
        DateTime result = GetDateTime(row, field, DateTime.MinValue, version);

        return DateTimeExtensions.IsDateNotEmpty(result) ? result : (DateTime?)null;
    }

    public static DateTime GetDateTime(this DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        return GetDateTime(row, field, DateTime.MinValue, version);
    }

    public static DateTime GetDateTime(this DataRow row, string field, DateTime defaultValue, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<DateTime>(row, field, defaultValue, version);
    }

    public static DateTimeOffset GetDateTimeOffset(this DataRow row, string field, DataRowVersion version = DataRowVersion.Default)
    {
        // The stored DateTime is given a zero offset as is, and a DBNull field becomes
        // DateTime.MinValue at offset zero.
        return new DateTimeOffset(GetDateTime(row, field, version), TimeSpan.Zero);
    }

    public static DateTimeOffset GetDateTimeOffset(this DataRow row, string field, DateTimeOffset defaultValue, DataRowVersion version = DataRowVersion.Default)
    {
        DateTime dateTime = GetDateTime(row, field, version);

        // A DBNull field and a stored DateTime.MinValue both end up here, so either one returns
        // defaultValue.
        if (DateTime.Compare(dateTime, DateTime.MinValue) == 0)
            return defaultValue;

        return new DateTimeOffset(dateTime, TimeSpan.Zero);
    }

    public static int GetInt32(this DataRow row, string field, int defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<int>(row, field, defaultValue, version);
    }

    /// <summary>
    /// The int default is widened to long before the lookup.
    /// </summary>
    public static long GetInt64(this DataRow row, string field, int defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<long>(row, field, defaultValue, version);
    }

    public static decimal GetDecimal(this DataRow row, string field, long defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        // The long default is turned into a decimal so Get<decimal> receives a fallback of the
        // right type.
        return Get<decimal>(row, field, new decimal(defaultValue), version);
    }

    public static bool GetBoolean(this DataRow row, string field, bool defaultValue = false, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<bool>(row, field, defaultValue, version);
    }

    public static double GetDouble(this DataRow row, string field, double defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<double>(row, field, defaultValue, version);
    }

    public static long GetLong(this DataRow row, string field, long defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<long>(row, field, defaultValue, version);
    }

    public static byte GetByte(this DataRow row, string field, byte defaultValue = 0, DataRowVersion version = DataRowVersion.Default)
    {
        return Get<byte>(row, field, defaultValue, version);
    }

    public static Type GetType(this DataRow row, string field)
    {
        return GetType(row, field, null);
    }

    public static Type GetType(this DataRow row, string field, Type defaultValue)
    {
        // GetString returns "" for DBNull, which the emptiness check then rejects.
        string fullTypeName = GetString(row, field);
        Type type;

        if (StringExtensions.IsNotEmpty(fullTypeName))
        {
            // Type.GetType returns null for a name it cannot resolve, and types outside the
            // calling assembly and the core library need an assembly-qualified name.
            type = Type.GetType(fullTypeName);
            if (type != null)
                return type;

        }

        return defaultValue;
    }

    public static object GetTypeInstance(this DataRow row, string field)
    {
        return GetTypeInstance(row, field, null);
    }

    public static object GetTypeInstance(this DataRow row, string field, Type defaultValue)
    {
        Type type = GetType(row, field, defaultValue);
        if (type == null)
            return null;

        // Activator.CreateInstance needs a public parameterless constructor on the resolved type.
        return Activator.CreateInstance(type);
    }

    public static T GetTypeInstance<T>(this DataRow row, string field) where T : class
    {
        // The as cast yields null when the field is empty, the name does not resolve, or the
        // instance is not a T.
        return GetTypeInstance(row, field, null) as T;
    }

    public static T GetTypeInstanceSafe<T>(this DataRow row, string field, Type type) where T : class
    {
        // The given type is only used when the field gives no instance of T, and it must also
        // produce a T or the result is still null.
        T t = GetTypeInstance(row, field, null) as T;

        if (t == null)
            t = Activator.CreateInstance(type) as T;

        return t;
    }

    public static T GetTypeInstanceSafe<T>(this DataRow row, string field) where T : class, new()
    {
        T t = GetTypeInstance(row, field, null) as T;

        if (t == null)
            t = new T();

        return t;
    }

    public static bool IsValueDBNull(this DataRow row, string field)
    {
        // Unlike the getters, this reads the default row version only.
        return row[field] == DBNull.Value;
    }

    public static void UpdateColumn(this DataRow row, string colName, string value)
    {
        // The value is assigned only when the column is DBNull or holds a different string, so an
        // equal value is not written again. CompareString with false compares case-sensitively, so
        // "abc" and "ABC" count as different.
        if (ObjectExtensions.IsDbNull(row[colName]) || (Operators.CompareString(row[colName].ToString(), value, false) != 0))
        {
            row[colName] = value;
        }
    }

    public static void UpdateColumn(this DataRow row, string colName, int value)
    {
        // The stored value is converted before the comparison, so a stored 5 and a new 5 lead to
        // no write.
        if (ObjectExtensions.IsDbNull(row[colName]) || (Conversions.ToInteger(row[colName]) != value))
        {
            row[colName] = value;
        }
    }

    public static void UpdateColumn(this DataRow row, string colName, bool value)
    {
        if (ObjectExtensions.IsDbNull(row[colName]) || (Conversions.ToBoolean(row[colName]) != value))
        {
            row[colName] = value;
        }
    }

    public static void UpdateColumn(this DataRow row, string colName, long value)
    {
        if (ObjectExtensions.IsDbNull(row[colName]) || (Conversions.ToLong(row[colName]) != value))
        {
            row[colName] = value;
        }
    }

    public static void UpdateColumn(this DataRow row, string colName, byte value)
    {
        if (ObjectExtensions.IsDbNull(row[colName]) || (Conversions.ToByte(row[colName]) != value))
        {
            row[colName] = value;
        }
    }

    public static void UpdateColumn(this DataRow row, string colName, double value)
    {
        if (ObjectExtensions.IsDbNull(row[colName]) || (Conversions.ToDouble(row[colName]) != value))
        {
            row[colName] = value;
        }
    }
}
