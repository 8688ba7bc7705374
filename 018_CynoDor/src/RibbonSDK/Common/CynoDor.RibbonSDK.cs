/*
 * Reflection-based enum helpers that read a member's DescriptionAttribute and fall back to the
 * member name, list every member of an enum type as description/value pairs, parse names with a
 * fallback value, and test membership or flag bits. Most methods take a sample enum value only to
 * reach its runtime type through GetType, then find the matching field by the value's ToString
 * text. The parsing methods catch exceptions through the VB ProjectData helpers and return a
 * default instead. No state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.ComponentModel;
using System.Security.Cryptography.X509Certificates;
using System.Reflection;
using MapInfo;

namespace CynoDor.RibbonSDK.Common
{
    /// <summary>
    /// Enum扩展方法
    /// </summary>
    public static class EnumExtensions
    {
        public static string GetEnumDescription(Enum value)
        {
            // Inherit is false, so only attributes declared directly on the member's field are
            // read, and only the first one is used.
            DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes.Length > 0)
                return attributes[0].Description;
            else
                return value.ToString();
        }

        public static string GetEnumName(Enum value)
        {
            return value.ToString();
        }

        /// <summary>
        /// Convert.ToInt32 returns the underlying number, for example 5 for a member defined as 5.
        /// It throws OverflowException for an underlying value outside the int range.
        /// </summary>
        public static int GetEnumValue(Enum value)
        {
            return Convert.ToInt32(value);
        }

        public static List<KeyValuePair<string, string>> GetNames(Enum value)
        {
            // Each pair uses the member name as both key and value. The order is the one
            // Enum.GetNames returns.
            return Enum.GetNames(value.GetType())
                .Select(n => new KeyValuePair<string, string>(n, n)).ToList();
        }

        /// <summary>
        /// 取得某个枚举类型的所有值
        /// </summary>
        public static List<T> GetValues<T>(Enum value)
        {
            // Only the argument's type matters, not its value. Each boxed member is converted to T
            // with Conversions.ToGenericParameter.
            return ListExtensions.Cast<object>(Enum.GetValues(value.GetType())).Select(n => Conversions.ToGenericParameter<T>(n)).ToList();
        }

        /// <summary>
        /// 取得某个枚举值以描述属性值为Key ，枚举值为Value 的键值对
        /// </summary>
        public static KeyValuePair<string, TEnum> GetDescriptionItem<TEnum>(TEnum value) where TEnum : struct
        {
            DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            string description = attributes.Length > 0 ? attributes[0].Description : value.ToString();
            return new KeyValuePair<string, TEnum>(description, value);
        }

        /// <summary>
        /// 取得某个枚举值以描述属性值为Key ，枚举值为Value 的键值对
        /// </summary>
        public static KeyValuePair<string, Enum> GetEnumDescriptionItem(Enum value)
        {
            DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            string description = attributes.Length > 0 ? attributes[0].Description : value.ToString();
            return new KeyValuePair<string, Enum>(description, value);
        }

        /// <summary>
        /// 取某个枚举值的所有描述的键表项，描述为Key 枚举值为Value
        /// </summary>
        public static List<KeyValuePair<string, TEnum>> GetDescriptions<TEnum>(TEnum value)
        {
            // Each member of the value's type is paired with its own field's attributes. The key
            // is the first description or the member name, and the value is the member converted
            // to TEnum. For example, A=0 marked [Description("Alpha")] and an unmarked B=1 give
            // [("Alpha", A), ("B", B)].
            return ListExtensions.Cast<object>(Enum.GetValues(value.GetType())).Select((@field) => new
            {
                field = @field,
                fi = value.GetType().GetField(@field.ToString())
            }).Select(p => new
            {
                p,
                attributes = ((DescriptionAttribute[])p.fi.GetCustomAttributes(typeof(DescriptionAttribute), false))
            }).Select(p => new KeyValuePair<string, TEnum>(p.attributes.Length > 0 ? p.attributes[0].Description : p.p.field.ToString(), Conversions.ToGenericParameter<TEnum>(p.p.field))).ToList();
        }




        /// <summary>
        ///  取得某个枚举值的所有描述的键表项，描述为Key 枚举值为Value
        /// </summary>
        /// <param name="type">typeof(TEnum)</param>
        public static List<KeyValuePair<string, Enum>> GetEnumDescriptions(Type type)
        {

            // This works like GetDescriptions, except that the enum type is passed in directly and
            // each member is boxed as Enum.
            return ListExtensions.Cast<object>(Enum.GetValues(type)).Select(@field => new
            {
                field,
                fi = type.GetField(@field.ToString())
            }).Select(p => new
            {
                p,
                attributes = ((DescriptionAttribute[])p.fi.GetCustomAttributes(typeof(DescriptionAttribute), false))
            }).Select(p => new KeyValuePair<string, Enum>(p.attributes.Length > 0 ? p.attributes[0].Description : p.p.field.ToString(), (Enum)p.p.field)).ToList();
        }




        /// <summary>
        /// For an attribute class T, the result is null when the member carries no attribute of
        /// that type.
        /// </summary>
        public static T GetEnumAttribute<T>(Enum value)
        {
            object[] attributes = (value.GetType().GetField(value.ToString())).GetCustomAttributes(typeof(T), false);
            if (attributes.Length > 0)
                return Conversions.ToGenericParameter<T>(attributes[0]);
            else
                return default(T);
        }

        /// <summary>
        /// 根据名称获取枚举值
        /// </summary>
        public static T GetEnum<T>(Enum value, string entryName)
        {
            T returnValue;
            try
            {
                // Parsing ignores case, so "red" matches Red. Enum.Parse also accepts numeric text
                // and comma-separated names. An unknown name, null or empty text throws, which the
                // catch turns into default(T).
                returnValue = (T)Enum.Parse(value.GetType(), entryName, true);
            }
            catch (Exception ex)
            {
                // The error is recorded in the VB Err object and then cleared, so no error state
                // is left behind.
                ProjectData.SetProjectError(ex);
                returnValue = default(T);
                ProjectData.ClearProjectError();
            }

            return returnValue;
        }


        /// <summary>
        /// 根据名称获取枚举值
        /// </summary>
        public static T GetEnum<T>(string entryName, T defaultValue)
        {
            T returnValue;
            try
            {
                // Blank input returns defaultValue directly instead of relying on Enum.Parse to
                // throw.
                if (StringExtensions.IsEmpty(entryName))
                {
                    returnValue = defaultValue;

                }
                else
                {
                    returnValue = (T)Enum.Parse(typeof(T), entryName, true);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                returnValue = defaultValue;
                ProjectData.ClearProjectError();
            }

            return returnValue;
        }

        /// <summary>
        /// 以或的方式检验枚举值是否有一个符合条件
        /// <example>
        /// <code>
        /// 
        /// IsAny(X,A,B,C);判断变量X是否等于A,B,C三个值其中一个
        /// </code>
        /// </example>
        /// </summary>
        public static bool IsAny(Enum value, params Enum[] values)
        {
            // Contains compares with Equals, which for enums requires the same type. A member of
            // another enum with the same number therefore does not match.
            return values.Contains(value);
        }

        /// <summary>
        /// 检验枚举值是否包含任一标志
        /// </summary>
        public static bool HasAnyFlag(Enum value, Enum flags)
        {
            // The result is true when the two values share at least one bit. For value 5 (0101),
            // flags 4 gives 4 and returns true, while flags 2 gives 0 and returns false. A null
            // value returns false, and flags of 0 always return false.
            return value != null && (Convert.ToInt32(value) & Convert.ToInt32(flags)) != 0;
        }
    }
}
