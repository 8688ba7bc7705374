/*
 * Bundles an application name with its MapInfoGis instance, and derives from them the running
 * assembly's folder and a Debug object.
 */
using System.IO;
using System.Reflection;
using CynoDor.Gis.MapInfo64;
using CynoDor.RibbonSDK.Tools;

namespace CynoDor.RibbonSDK
{
    public class ApplicationInfo
    {
        private Debug _debug;

        public ApplicationInfo(string appName, MapInfoGis gis)
        {
            AppName = appName;
            Gis = gis;
        }

        public string AppName { get; }
        public MapInfoGis Gis { get; }
        public string CurrentDirectory => Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

        /// <summary>
        /// Built from Gis and AppName on first read, then reused through _debug.
        /// </summary>
        public Debug Debug => _debug ?? (_debug = new Debug(Gis, AppName));
    }
}
