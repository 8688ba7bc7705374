using System.Windows;
using System.Windows.Controls;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interface for Controls withVisbility
    /// </summary>
    public interface IMiRibbonControl
    {
        /// <summary>
        /// Associated view item
        /// </summary>
        MiUiBaseVI ViewItem { get; set; }
        /// <summary>
        /// Associated worker
        /// </summary>
        MiWorker Worker { get; }
        /// <summary>
        /// ContextMenu
        /// </summary>
        ContextMenu ContextMenu { get; set; }
        /// <summary>
        /// Minimum width of the control; like the other members here, it matches the WPF framework
        /// property so existing controls can implement it directly.
        /// </summary>
        double MinWidth { get; set; }
        /// <summary>
        /// Visibility
        /// </summary>
        Visibility Visibility { get; set; }
    }
}
