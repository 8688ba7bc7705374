/*
 * Converts between a list of strings and a comma-separated string of their 1-based positions in
 * that list.
 */
using System;

using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace CynoDor.Tools
{
    public class ListTools
    {
        public ListTools()
        {
        }


        /// <summary>
        /// Each comma-separated part is parsed as a 1-based index, and items come back in the order
        /// given; e.g. list [a,b,c] with "3,1" returns [c,a]. Indices above list.Count are skipped,
        /// while a non-numeric part, or an index of 0 or less, throws.
        /// </summary>
        public static List<string> GetStringItemsByIndexString(List<string> list, string indexString)
        {
            List<string> result = new List<string>();

            if (!string.IsNullOrEmpty(indexString))
            {
                string[] splitted = indexString.Split(',');
                for (int n = 0; n < splitted.Length; n++)
                {
                    int i = int.Parse(splitted[n]);
                    if (i <= list.Count)
                    {
                        string strSelParam = list[i - 1];
                        result.Add(strSelParam);
                    }
                }
            }

            return result;
        }


        /// <summary>
        /// Writes the first position of each found item plus one, in selectedList order, and drops
        /// items that are not in completeList; e.g. [a,b,c] with [c,x,a] gives "3,1".
        /// </summary>
        public static string GetIndexStringByItemList(List<string> completeList, List<string> selectedList)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            foreach (string item in selectedList)
            {
                int foundIndex = completeList.IndexOf(item);
                if (foundIndex != -1)
                {
                    if (sb.Length > 0)
                    {
                        sb.Append(",");
                    }
                    sb.Append((foundIndex + 1).ToString());
                }
            }
            return sb.ToString();
        }
    }
}
