/*
 * Reads and writes string settings in CynoDor.ini under the application data path. All static
 * callers share one IniFile, which is created on first use.
 */
using System.IO;

namespace CynoDor.MapBasicHelper
{
    public class GeoASINI
    {
        private static CynoDor.Shared.Tools.IniFile _iniFile;

        private static CynoDor.Shared.Tools.IniFile IniFileFile
        {
            get
            {
                // The path is resolved only on first access, so later changes to the app data path
                // are not picked up.
                if (_iniFile == null)
                {
                    string path = Path.Combine(CynoDor.MapBasicHelper.IO.GetAppDataPath(), "CynoDor.ini");
                    _iniFile = new CynoDor.Shared.Tools.IniFile(path);
                }
                return _iniFile;
            }
        }

        public static string GetString(string section, string key, string @default)
        {
            return IniFileFile.GetString(section, key, @default);
        }

        public static void WriteString(string section, string key, string value)
        {
            IniFileFile.WriteString(section, key, value);
        }
    }
}
