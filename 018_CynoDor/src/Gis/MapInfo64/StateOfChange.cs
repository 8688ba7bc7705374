using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// this class manage if a condition to show the ribbon control
    /// is still true or false
    /// </summary>
    public class StateOfChange: List<ChangeState>
    {
        /// <summary>
        /// `new` hides List.Add, so duplicates are skipped only when called through a StateOfChange
        /// reference. Calls through List or IList reach the base Add. Contains uses ChangeState
        /// equality.
        /// </summary>
        new public void Add(ChangeState item)
        {
            if (!Contains(item))
                base.Add(item);

        }

        /// <summary>
        /// An empty list means no change has been recorded.
        /// </summary>
        public bool IsUnchanged
        {
            get
            {
                return Count == 0;
            }
        }

        public bool IsChanged
        {
            get
            {
                return Count > 0;
            }
        }

        public StateOfChange()
        {
        }
    }
}
