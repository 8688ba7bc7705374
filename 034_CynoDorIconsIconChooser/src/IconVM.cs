/*
 * Holds an icon value together with the custom DLL it came from.
 */
namespace CynoDor.Icons.IconChooser
{
    internal class IconVM
    {
        public string Icon { get; set; }
        public string CustomDll { get; set; }
    }
}
