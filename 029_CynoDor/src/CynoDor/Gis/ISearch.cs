/*
 * Holds only the byte-backed SearchLevel enum, whose five members take implicit numbers 0 to 4.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Gis
{
    [CLSCompliant(true)]
    [ComVisible(false)]
    public interface ISearch
    {
        #region Enumeration SearchLevel

        public enum SearchLevel : byte
        {
            Search,
            TreeNode,
            CountDistinct,
            Top1,
            SelectAll
        }

        #endregion
    }
}
