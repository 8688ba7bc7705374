using System;

namespace CynoDor.Extensions
{
    public static class ValueTypeExtensions
    {
        /// <summary>
        /// True when the value is not its type's default (0, false, Guid.Empty...).
        /// </summary>
        public static bool IsNotEmpty<T>(T value) where T : struct
        {
            return !value.Equals(default(T));
        }

        /// <summary>
        /// True when min &lt;= value &lt;= max.
        /// </summary>
        public static bool IsBetween<T>(this T value, T min, T max) where T : IComparable<T>
        {
            return value.CompareTo(min) >= 0 && value.CompareTo(max) <= 0;
        }
    }
}
