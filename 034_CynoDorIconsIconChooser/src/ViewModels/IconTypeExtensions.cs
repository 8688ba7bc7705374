/*
 * Swaps an icon type between small and large; any value other than Small, including Undefined and
 * None, becomes Small.
 */
namespace CynoDor.Icons.IconChooser.ViewModels
{
    public static class IconTypeExtensions
    {
        public static IconType Invert(this IconType iconType)
        {
            return iconType == IconType.Small ? IconType.Large : IconType.Small;
        }
    }
}
