using System;
using System.Collections.Generic;

namespace CynoDor.Extensions
{
    public static class CollectionExtensions
    {
        /// <summary>
        /// Adds the item only when the list does not hold it yet.
        /// </summary>
        public static void AddUnique<T>(this ICollection<T> list, T item)
        {
            if (!list.Contains(item))
                list.Add(item);
        }

        /// <summary>
        /// Adds the text only when the list does not hold it yet; ignoreCase compares without case.
        /// </summary>
        public static void AddUnique(this ICollection<string> list, string item, bool ignoreCase)
        {
            foreach (string s in list)
                if (string.Equals(s, item, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal))
                    return;
            list.Add(item);
        }

        public static void AddRangeUnique<T>(this ICollection<T> list, IEnumerable<T> items)
        {
            if (items == null)
                return;
            foreach (T item in items)
                AddUnique(list, item);
        }
    }
}
