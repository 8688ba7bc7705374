using MapInfo.Types;

namespace CynoDor.RibbonSDK.Model
{
    /// <summary>
    /// A document window of MapInfo Pro as the view models list it (ViewModelMain.MapInfoWindows).
    /// </summary>
    public class MapInfoWindow
    {
        public MapInfoWindow(IWindowInfo windowInfo)
        {
            WindowInfo = windowInfo;
        }

        public IWindowInfo WindowInfo { get; }
        public int WindowId => WindowInfo.WindowId;
        public string Name => WindowInfo.Name;

        public override string ToString() => Name;
    }
}
