/*
 * Collects distinct change states; Add skips items already present, and IsChanged or IsUnchanged
 * report whether any were recorded.
 */
using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64
{
    public class StateOfChange : List<ChangeState>
    {
        /// <summary>
        /// Declared with new rather than override, so a call through a List&lt;ChangeState&gt;
        /// reference reaches the base Add and can insert duplicates. Contains compares with Equals.
        /// </summary>
        new public void Add(ChangeState item)
        {
            if (!base.Contains(item))
            {
                base.Add(item);
            }
        }

        public bool IsUnchanged { get { return base.Count == 0; } }
        public bool IsChanged  { get { return base.Count > 0; } }
    }
}
