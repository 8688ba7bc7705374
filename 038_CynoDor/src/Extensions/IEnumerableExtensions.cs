/*
 * Joins the string forms of a sequence's items with a separator, returning an empty string for a
 * null sequence.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace CynoDor.Extensions
{
    public static class IEnumerableExtensions
    {
        public static string Join<T>(this IEnumerable<T> list, string joinString)
        {
            if (list == null)
            {
                return string.Empty;
            }

            StringBuilder sb = new StringBuilder();
            // The counter only marks the first item, so the separator lands between items:
            // ["a","b","c"] with "," gives "a,b,c", and an empty sequence gives "". A null item
            // throws when ToString is called.
            int i = 0;
            foreach (var item in list)
            {
                if (i == 0)
                {
                    sb.Append(item.ToString());
                }
                else
                {
                    sb.Append(joinString);
                    sb.Append(item.ToString());
                }

                i = i + 1;
            }
            return sb.ToString();
        }
    }
}
