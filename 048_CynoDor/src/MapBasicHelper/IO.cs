using System;
using System.IO;

namespace CynoDor.MapBasicHelper
{
    public class IO
    {
        /// <summary>
        /// Einstellungspfad der App: the folder "AGIS" under the roaming application data folder,
        /// created when missing; null when it cannot be created.
        /// </summary>
        public static string GetAppDataPath()
        {
            string appPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "AGIS");
            try
            {
                Directory.CreateDirectory(appPath);
                return appPath;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
