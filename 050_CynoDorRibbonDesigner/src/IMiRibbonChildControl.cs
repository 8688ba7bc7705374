namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interface for controls with a ribbon parent and Name and ToolTip
    /// </summary>
    public interface IMiRibbonChildControl : IMiRibbonControl
    {
        /// <summary>
        /// Parent of this item
        /// </summary>
        IMiRibbonParentControl RibbonParent { get; set; }

        /// <summary>
        /// Name
        /// </summary>
        string Name { get; set; }
        /// <summary>
        /// Tooltip
        /// </summary>
        object ToolTip { get; set; }
        /// <summary>
        /// Associated child view item
        /// </summary>
        MiUiChildVI ChildViewItem { get; }
    }
}
