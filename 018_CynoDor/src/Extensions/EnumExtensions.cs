using System;

namespace CynoDor.Extensions
{
    public static class EnumExtensions
    {
        /// <summary>
        /// The member's name, e.g. LinkType.Join gives "Join" (as stored in settings and tables).
        /// </summary>
        public static string GetEnumName(this Enum value)
        {
            return value == null ? "" : Enum.GetName(value.GetType(), value) ?? value.ToString();
        }

        /// <summary>
        /// Reads a stored name (or number) back into the enum, ignoring case; an empty or unknown
        /// value gives defaultValue.
        /// </summary>
        public static T GetEnum<T>(this T defaultValue, string value) where T : struct
        {
            T result;
            if (string.IsNullOrEmpty(value) || !Enum.TryParse(value.Trim(), true, out result) || !Enum.IsDefined(typeof(T), result))
                return defaultValue;
            return result;
        }
    }
}
