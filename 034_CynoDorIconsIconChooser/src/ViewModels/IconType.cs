using System.ComponentModel;

namespace CynoDor.Icons.IconChooser.ViewModels
{
    /// <summary>
    /// Undefined comes first, so it is the default value.
    /// </summary>
    public enum IconType
    {
        [Description("")]
        Undefined,
        [Description("32x32")]
        Large,
        [Description("16x16")]
        Small,
        /// <summary>
        /// Shows no icons at all (the chooser's tree stays empty).
        /// </summary>
        [Description("")]
        None
    }
}
