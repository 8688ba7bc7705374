using Fluent;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interface for controls with Images
    /// </summary>
    public interface IMiRibbonImageControl : IMiRibbonChildControl, IMiRibbonControl
    {
        /// <summary>
        /// Small image
        /// </summary>
        object SmallIcon { get; set; }

        /// <summary>
        /// Large image
        /// </summary>
        object LargeIcon { get; set; }

        /// <summary>
        /// Size
        /// </summary>
        RibbonControlSize Size { get; set; }
    }
}
