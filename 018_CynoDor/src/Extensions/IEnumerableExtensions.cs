/*
 * Provides a Join extension that builds one string from any sequence by calling ToString on each
 * item and putting the separator between items.
 */
using System.Collections.Generic;
using System.Text;

namespace CynoDor.Extensions
{
    public static class IEnumerableExtensions
    {
        /// <summary>
        /// like string.Join Method
        /// </summary>
        public static string Join<T>(this IEnumerable<T> list, string joinString)
        {
            // A null sequence gives "" instead of throwing.
            if (list == null)
                return string.Empty;

            StringBuilder sb = new StringBuilder();
            int count = 0;
            foreach (T item in list)
            {
                // The separator goes only before the second and later items: {1, 2, 3} with ", "
                // gives "1, 2, 3"; an empty sequence gives "".
                if (count == 0)
                    sb.Append(item.ToString());
                else
                {
                    sb.Append(joinString);
                    sb.Append(item.ToString());
                }
                count++;
            }

            return sb.ToString();
        }
    }
}
