using System.Collections.Generic;

namespace CynoDor.Extensions.TypeExtensions
{
    /// <summary>
    /// The string helpers for files that import CynoDor.Extensions.TypeExtensions (044 CynoDor.Shared);
    /// they hand over to CynoDor.Extensions.
    /// </summary>
    public static class StringTypeExtensions
    {
        public static string Highlight(this string value)
        {
            return CynoDor.Extensions.StringExtensions.Highlight(value);
        }

        public static string EnsureEndsWith(this string value, string end)
        {
            return CynoDor.Extensions.StringExtensions.EnsureEndsWith(value, end);
        }

        public static string Join<T>(this IEnumerable<T> list, string joinString)
        {
            return CynoDor.Extensions.IEnumerableExtensions.Join(list, joinString);
        }
    }
}
