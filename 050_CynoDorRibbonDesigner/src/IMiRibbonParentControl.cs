using System.Collections.Generic;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interface for controls with Children
    /// </summary>
    public interface IMiRibbonParentControl : IMiRibbonControl
    {
        /// <summary>
        /// Children
        /// </summary>
        IList<IMiRibbonChildControl> RibbonChildren { get; }
        /// <summary>
        /// Removes all children from this parent control.
        /// </summary>
        void Clear();
    }
}
