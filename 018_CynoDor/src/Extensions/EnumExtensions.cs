using System;
using System.ComponentModel;
using System.Reflection;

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
        /// Reads a stored name (or number) into the enum T, ignoring case; an empty or unknown value
        /// gives defaultValue. Called as Link.GetEnum(Of LinkType)(name) with the current value as default.
        /// </summary>
        public static T GetEnum<T>(this Enum defaultValue, string value) where T : struct
        {
            T result;
            if (string.IsNullOrEmpty(value) || !Enum.TryParse(value.Trim(), true, out result) || !Enum.IsDefined(typeof(T), result))
                return defaultValue is T ? (T)(object)defaultValue : default(T);
            return result;
        }

        /// <summary>
        /// The member's [Description], else its name.
        /// </summary>
        public static string GetEnumDescription(this Enum value)
        {
            var attr = GetEnumAttribute<DescriptionAttribute>(value);
            return attr == null ? GetEnumName(value) : attr.Description;
        }

        /// <summary>
        /// The attribute of type T on the enum member; null when the member has none.
        /// </summary>
        public static T GetEnumAttribute<T>(this Enum value) where T : Attribute
        {
            if (value == null)
                return null;
            FieldInfo field = value.GetType().GetField(Enum.GetName(value.GetType(), value) ?? value.ToString());
            return field == null ? null : field.GetCustomAttribute<T>(false);
        }

        /// <summary>
        /// The member's number, e.g. to store it in a table column.
        /// </summary>
        public static int GetEnumValue(this Enum value)
        {
            return Convert.ToInt32(value);
        }
    }
}
