/*
 * Sends command strings to a new MiGis instance; the two public variants differ only in whether
 * error messages are requested. It also finds the newest write time across a file and its
 * same-named .tab, .dat and .map siblings, and returns it as text.
 */
using System;
using System.IO;

namespace CynoDor.MapBasicHelper
{
    public class MI
    {

        public static bool MIdo(string kom)
        {
            return MIdoInternal(kom, true);
        }

        public static bool MIdoNoError(string kom)
        {
            return MIdoInternal(kom, false);
        }

        private static bool MIdoInternal(string kom, bool showErrMsg)
        {
            try
            {
                return new CynoDor.MapBasicHelper.Gis.MapInfo.MiGis().MIdo(kom, showErrMsg);
            }
            catch (Exception)
            {
                return false;
            }
        }

        public static string GetLastWriteTime(string path, string format)
        {
            // An empty path or a missing file yields an empty string instead of a time.
            if (string.IsNullOrEmpty(path)) return "";

            if (!File.Exists(path)) return "";

            DateTime dateTimeMi = File.GetLastWriteTime(path);

            string dir = Path.GetDirectoryName(path);
            string filenameWithoutExt = Path.GetFileNameWithoutExtension(path);

            // A sibling replaces the running time only if it is strictly newer. For example, base
            // 10:00, .tab 11:00 and .dat 09:00 give 11:00.
            string tab = Path.Combine(dir, filenameWithoutExt + ".tab");
            if (File.Exists(tab))
            {
                DateTime dateTimeTab = File.GetLastWriteTime(tab);
                if (DateTime.Compare(dateTimeTab, dateTimeMi) > 0)
                {
                    dateTimeMi = dateTimeTab;
                }
            }

            string dat = Path.Combine(dir, filenameWithoutExt + ".dat");
            if (File.Exists(dat))
            {
                DateTime dateTimeDat = File.GetLastWriteTime(dat);
                if (DateTime.Compare(dateTimeDat, dateTimeMi) > 0)
                {
                    dateTimeMi = dateTimeDat;
                }
            }

            string map = Path.Combine(dir, filenameWithoutExt + ".map");
            if (File.Exists(map))
            {
                DateTime dateTimeMap = File.GetLastWriteTime(map);
                if (DateTime.Compare(dateTimeMap, dateTimeMi) > 0)
                {
                    dateTimeMi = dateTimeMap;
                }
            }

            // Without a format, the current culture's default date-time text is returned.
            if (string.IsNullOrEmpty(format)) return dateTimeMi.ToString();

            return dateTimeMi.ToString(format);
        }
    }
}
