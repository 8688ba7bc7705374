/*
 * Reads identity details of an assembly through reflection: simple name, title and file version
 * attributes, assembly version, load location and its directory. GetName2 falls back from the
 * assembly name to the title attribute and then to an empty string, so it does not let an
 * exception out.
 */
using System.IO;
using System.Reflection;

public static class AssemblyExtensions
{
    public static string GetName2(this Assembly assembly)
    {
        if (assembly == null) return string.Empty;
        try
        {
            return assembly.GetName().Name;
        }
        catch
        {
            try
            {
                return GetTitle(assembly);
            }
            catch
            {
                return "";
            }
        }
    }

    public static string GetTitle(this Assembly assembly)
    {
        object[] attributes = assembly?.GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
        // A missing attribute and more than one attribute both give an empty string rather than
        // picking one of them.
        if (attributes == null || attributes.Length != 1)
            return string.Empty;
        return ((AssemblyTitleAttribute)attributes[0]).Title;
    }

    public static string GetVersion(this Assembly assembly)
    {
        object[] attributes = assembly?.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false);
        if (attributes == null || attributes.Length != 1)
            return string.Empty;
        return ((AssemblyFileVersionAttribute)attributes[0]).Version;
    }

    public static System.Version GetVersion2(this Assembly assembly)
    {
        return assembly.GetName().Version;
    }

    public static string GetLocation(this Assembly assembly)
    {
        return assembly.Location;
    }

    public static string GetDirectoryName(this Assembly assembly)
    {
        return Path.GetDirectoryName(assembly.GetLocation());
    }

}
