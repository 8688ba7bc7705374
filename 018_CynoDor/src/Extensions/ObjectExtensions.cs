using System;
using System.Data;
using System.Globalization;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Null checks and conversions for any value. Visual Basic binds x.IsNull only where x is typed
    /// (an Object receiver is late-bound and fails at run time); there, and for IsNull(x) inside a
    /// class (which VB reads as Me.IsNull), call ObjectExtensions.IsNull(x).
    /// </summary>
    public static class ObjectExtensions
    {
        /// <summary>
        /// Nothing and DBNull (an empty database field) both count as null.
        /// </summary>
        public static bool IsNull<T>(this T value)
        {
            return value == null || value is DBNull;
        }

        public static bool IsNotNull<T>(this T value)
        {
            return !IsNull(value);
        }

        /// <summary>
        /// Called as ObjectExtensions.IsDbNull(x). No extension on purpose: in a Visual Basic class an
        /// extension IsDbNull would take over every plain IsDBNull(x) call (as Me.IsDbNull).
        /// </summary>
        public static bool IsDbNull(object value)
        {
            return value is DBNull;
        }

        /// <summary>
        /// Converts the value to T; null, DBNull and values that do not convert give defaultValue.
        /// </summary>
        public static T ConvertTo<T>(this object value, T defaultValue = default(T))
        {
            if (IsNull(value))
                return defaultValue;
            if (value is T)
                return (T)value;

            Type target = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            try
            {
                if (target.IsEnum)
                {
                    if (value is string)
                        return (T)Enum.Parse(target, (string)value, true);
                    return (T)Enum.ToObject(target, value);
                }
                if (target == typeof(bool))
                    return (T)(object)ToBool(value, defaultValue is bool ? (bool)(object)defaultValue : false);
                if (target == typeof(Guid))
                    return (T)(object)new Guid(value.ToString());
                if (target == typeof(Version))
                    return (T)(object)new Version(value.ToString());
                if (value is string && ((string)value).Trim().Length == 0 && target != typeof(string))
                    return defaultValue;
                return (T)Conversions.ChangeType(value, target);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Converts the value to T with the given culture (e.g. numbers MapInfo returns in invariant form); null, DBNull
        /// and values that do not convert give defaultValue.
        /// </summary>
        public static T ConvertTo<T>(this object value, T defaultValue, IFormatProvider provider)
        {
            if (IsNull(value))
                return defaultValue;
            try
            {
                return (T)Convert.ChangeType(value, Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T), provider);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        public static string ConvertToString(this object value, string defaultValue = "")
        {
            return ConvertTo(value, defaultValue);
        }

        public static int ConvertToInt(this object value, int defaultValue = 0)
        {
            return ConvertTo(value, defaultValue);
        }

        public static long ConvertToLong(this object value, long defaultValue = 0)
        {
            return ConvertTo(value, defaultValue);
        }

        public static byte ConvertToByte(this object value, byte defaultValue = 0)
        {
            return ConvertTo(value, defaultValue);
        }

        public static bool ConvertToBoolean(this object value, bool defaultValue = false)
        {
            return ConvertTo(value, defaultValue);
        }

        public static double ConvertToDouble(this object value, double defaultValue = 0)
        {
            return ConvertTo(value, defaultValue);
        }

        /// <summary>
        /// True for true, non-zero numbers and the words MapBasic and the settings use
        /// ("T", "True", "1", "-1", "Ja", "Yes", "On", "Wahr"); everything else is false.
        /// </summary>
        public static bool ToBool(this object value)
        {
            return ToBool(value, false);
        }

        private static bool ToBool(object value, bool defaultValue)
        {
            if (IsNull(value))
                return defaultValue;
            if (value is bool)
                return (bool)value;
            if (value is string)
            {
                string s = ((string)value).Trim();
                if (s.Length == 0)
                    return defaultValue;
                switch (s.ToUpperInvariant())
                {
                    case "T": case "TRUE": case "J": case "JA": case "Y": case "YES": case "ON": case "WAHR":
                        return true;
                    case "F": case "FALSE": case "N": case "NEIN": case "NO": case "OFF": case "FALSCH":
                        return false;
                }
                double d;
                if (double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out d))
                    return d != 0;
                return defaultValue;
            }
            if (value is IConvertible)
            {
                try { return Convert.ToDouble(value, CultureInfo.InvariantCulture) != 0; }
                catch (Exception) { return defaultValue; }
            }
            return defaultValue;
        }

        /// <summary>
        /// Sets a table column's caption and its maximum text length.
        /// </summary>
        public static void SetCaption(this DataColumn column, string caption, int maxLength)
        {
            column.Caption = caption;
            column.MaxLength = maxLength;
        }

        /// <summary>
        /// Copies the values of source's public properties onto the writable properties of target with the same name and
        /// a fitting type (e.g. from a base-class instance onto a derived one).
        /// </summary>
        public static void CopyProperties(this object source, object target)
        {
            foreach (var sourceProperty in source.GetType().GetProperties())
            {
                var targetProperty = target.GetType().GetProperty(sourceProperty.Name);
                if (sourceProperty.CanRead && sourceProperty.GetIndexParameters().Length == 0 && targetProperty != null && targetProperty.CanWrite && targetProperty.PropertyType.IsAssignableFrom(sourceProperty.PropertyType))
                    targetProperty.SetValue(target, sourceProperty.GetValue(source, null), null);
            }
        }
    }
}
