using System.Windows.Controls;
using System.Windows;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interface for controls with Header
    /// </summary>
    public interface IMiLabelControl : IMiRibbonChildControl, IMiRibbonControl
    {
        /// <summary>
        /// Header
        /// </summary>
        object Header { get; set; }
    }
}
