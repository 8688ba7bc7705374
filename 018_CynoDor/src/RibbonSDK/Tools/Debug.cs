using CynoDor.Gis.MapInfo64;

namespace CynoDor.RibbonSDK.Tools
{
    /// <summary>
    /// Debug traces of an add-in: written through the GIS wrapper's debug output (MapInfoGis.PrintDebug), under the
    /// add-in's name when no category is given.
    /// </summary>
    public class Debug
    {
        public Debug(MapInfoGis gis, string appName)
        {
            Gis = gis;
            AppName = appName;
        }

        public MapInfoGis Gis { get; }
        public string AppName { get; }

        public void Write(string message, string category = null)
        {
            Gis?.PrintDebug(message, category ?? AppName);
        }
    }
}
