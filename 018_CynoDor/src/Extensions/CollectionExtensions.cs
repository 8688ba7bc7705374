using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Extensions
{
    public static class CollectionExtensions
    {
        /// <summary>
        /// Adds the item only when the list does not hold it yet; with ignoreCase texts are compared
        /// without case.
        /// </summary>
        public static void AddUnique<T>(this ICollection<T> list, T item, bool ignoreCase = false)
        {
            if (!Holds(list, item, ignoreCase))
                list.Add(item);
        }

        /// <summary>
        /// The value stored under the key, or defaultValue when the key is not there.
        /// </summary>
        public static TValue GetValue<TKey, TValue>(this IDictionary<TKey, TValue> dictionary, TKey key, TValue defaultValue = default(TValue))
        {
            TValue value;
            return dictionary.TryGetValue(key, out value) ? value : defaultValue;
        }

        /// <summary>
        /// Stores the value under the key, adding the key or replacing its value.
        /// </summary>
        public static void SetValue<TKey, TValue>(this IDictionary<TKey, TValue> dictionary, TKey key, TValue value)
        {
            dictionary[key] = value;
        }

        public static void AddUnique(this ArrayList list, object item, bool ignoreCase = false)
        {
            if (!Holds(list.Cast<object>(), item, ignoreCase))
                list.Add(item);
        }

        private static bool Holds<T>(IEnumerable<T> list, T item, bool ignoreCase)
        {
            if (ignoreCase && item is string)
                return list.Any(x => x is string && string.Equals((string)(object)x, (string)(object)item, StringComparison.OrdinalIgnoreCase));
            return list.Contains(item);
        }

        public static void AddRangeUnique<T>(this ICollection<T> list, IEnumerable<T> items)
        {
            if (items == null)
                return;
            foreach (T item in items)
                AddUnique(list, item);
        }

        /// <summary>
        /// True for no list and for a list without items.
        /// </summary>
        public static bool IsNullOrEmpty<T>(this IEnumerable<T> list)
        {
            return list == null || !list.Any();
        }

        public static bool IsEmpty<T>(this IEnumerable<T> list)
        {
            return IsNullOrEmpty(list);
        }

        public static bool IsNotEmpty<T>(this IEnumerable<T> list)
        {
            return !IsNullOrEmpty(list);
        }

        /// <summary>
        /// True when the list holds the text, ignoring case.
        /// </summary>
        public static bool ContainsIC(this IEnumerable<string> list, string value)
        {
            return list != null && list.Any(s => string.Equals(s, value, StringComparison.OrdinalIgnoreCase));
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
