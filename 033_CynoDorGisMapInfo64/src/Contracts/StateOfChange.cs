/*
 * A ChangeState list whose own Add skips duplicates; the instance counts as changed once it holds
 * any entry.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Gis.MapInfo64.Contracts
{
    public class StateOfChange : List<ChangeState>
    {
        public new void Add(ChangeState item)
        {
            if (!this.Contains(item))
            {
                base.Add(item);
            }
        }

        public bool IsUnchanged => Count == 0;
        public bool IsChanged   => Count > 0;
    }
}
