using System.Diagnostics;
using System.Reflection;

namespace CynoDor.Extensions
{
    public static class AssemblyExtensions
    {
        /// <summary>
        /// The file version (AssemblyFileVersion), else the assembly version.
        /// </summary>
        public static string GetFileVersion(this Assembly assembly)
        {
            var attr = assembly.GetCustomAttribute<AssemblyFileVersionAttribute>();
            if (attr != null && !string.IsNullOrEmpty(attr.Version))
                return attr.Version;
            if (!string.IsNullOrEmpty(assembly.Location))
            {
                string version = FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion;
                if (!string.IsNullOrEmpty(version))
                    return version;
            }
            return assembly.GetName().Version.ToString();
        }

        /// <summary>
        /// The file version as a Version, e.g. to compare it.
        /// </summary>
        public static System.Version GetFileVersion2(this Assembly assembly)
        {
            return new System.Version(GetFileVersion(assembly));
        }

        public static string GetCopyright(this Assembly assembly)
        {
            var attr = assembly.GetCustomAttribute<AssemblyCopyrightAttribute>();
            return attr == null ? "" : attr.Copyright;
        }
    }
}
