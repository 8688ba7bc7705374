using System;
using System.Collections.Generic;
using System.Reflection;

namespace CynoDor.GeoTracker.Types
{
    /// <summary>
    /// Helpers the tracker uses to build MapBasic statements.
    /// </summary>
    public static class Extensions
    {
        /// <summary>
        /// The values as a MapBasic list, e.g. "a,b,c".
        /// </summary>
        public static string Join(this IEnumerable<string> values, string separator = ",")
        {
            return string.Join(separator, values);
        }

        /// <summary>
        /// The public instance property of that name, null if the object has none.
        /// </summary>
        public static PropertyInfo GetProperty(this object obj, string name)
        {
            return obj.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
        }

        public static T GetPropertyValue<T>(this object obj, string name)
        {
            return (T)obj.GetProperty(name).GetValue(obj);
        }
    }

    /// <summary>
    /// Marks a static method MapBasic calls (Declare Method ... Class "CynoDor.GeoTracker.GeoTrackerAddIn" Lib "CynoDor.GeoTracker.dll").
    /// </summary>
    [AttributeUsage(AttributeTargets.Method)]
    public class MapbasicAPIAttribute : Attribute
    {
    }
}
