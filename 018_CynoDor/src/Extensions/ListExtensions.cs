using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Called with the class name (ListExtensions.Cast(Of T)(list), ListExtensions.Join(items, ",")).
    /// </summary>
    public static class ListExtensions
    {
        public static IEnumerable<T> Cast<T>(IEnumerable list)
        {
            return Enumerable.Cast<T>(list);
        }

        public static string Join<T>(IEnumerable<T> list, string joinString)
        {
            return IEnumerableExtensions.Join(list, joinString);
        }
    }
}
