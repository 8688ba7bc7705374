using System;
using System.Collections.Generic;
using System.Linq;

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

        /// <summary>
        /// Removes every entry that holds the value.
        /// </summary>
        public static void RemoveByValue<TKey, TValue>(this IDictionary<TKey, TValue> dictionary, TValue value)
        {
            foreach (var key in dictionary.Where(e => Equals(e.Value, value)).Select(e => e.Key).ToList())
                dictionary.Remove(key);
        }

        /// <summary>
        /// A one-item array, for calls that take an array.
        /// </summary>
        public static T[] ToNewArray<T>(this T item)
        {
            return new[] { item };
        }
    }
}
