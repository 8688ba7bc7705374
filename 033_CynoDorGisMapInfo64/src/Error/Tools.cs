/*
 * Supplies the application name, file version and log file path used by Protocol. The name comes
 * from the entry assembly, otherwise from the calling assembly, otherwise from this assembly's
 * title.
 */
using System;
using System.Reflection;
using System.IO;

namespace CynoDor.Gis.MapInfo64.Error
{
    internal class Tools    {
        public static string GetLogFileName(string path)   {
            string com = Path.Combine(Protocol.AppName, Protocol.AppVersion);
            string f = Protocol.AppName + ".log";
            // The result looks like path\AppName\AppVersion\AppName.log, and the folder is created
            // on demand.
            string fp = Path.Combine(path, com);
            if (!Directory.Exists(fp))   {
                Directory.CreateDirectory(fp);
            }
            return Path.Combine(fp, f);
        }

        public static string GetAppName()   {
            string an;
            try
            {
                Assembly ass = Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly();
                an = ass != null ? ass.GetName().Name : new Tools().GetAssemblyTitle();
            }
            catch
            {
                // If reading the assembly name throws, the title is tried next, and an empty
                // string ends the chain.
                try
                {
                    an = new Tools().GetAssemblyTitle();
                }
                catch
                {
                    an = "";
                }
            }
            return an;
        }

        public string GetAssemblyTitle()
        {
            object[] attr = GetType().Assembly.GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
            // Both attribute readers look only at the assembly that contains Tools and return an
            // empty string unless exactly one matching attribute exists.
            if (attr.Length != 1)
            {
                return "";
            }            return ((AssemblyTitleAttribute)(attr[0])).Title;
        }

        public string GetAssemblyVersion()  {
            object[] attr = GetType().Assembly.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false);
            if (attr.Length != 1)    {
                return "";
            }            return ((AssemblyFileVersionAttribute)(attr[0])).Version;
        }
    }
}
