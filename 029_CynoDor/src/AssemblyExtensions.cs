/*
 * Extension methods read an assembly's simple name, title attribute, file-version attribute,
 * assembly version, location and directory through reflection. The three string readers return an
 * empty string instead of throwing when the assembly is null or the attribute is absent. The
 * version, location and directory readers use the assembly directly, so a null assembly throws
 * NullReferenceException.
 */
using System;
using System.Reflection;

[System.Runtime.InteropServices.ComVisible(false)]
public static class AssemblyExtensions
{
    /// <summary>
    /// Tries the simple name first, then the title attribute, then an empty string, so an exception
    /// from either lookup is caught here.
    /// </summary>
    public static string GetName2(this Assembly assembly)
    {
        if (assembly == null)
        {
            return string.Empty;
        }

        try
        {
            return assembly.GetName().Name;
        }
        catch
        {
            try
            {
                return assembly.GetTitle();
            }
            catch
            {
                // ignore
            }
        }

        return string.Empty;
    }

    public static string GetTitle(this Assembly assembly)
    {
        object[] attributes = assembly?.GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
        // Exactly one attribute must be present; none or several gives an empty string.
        if (attributes == null || attributes.Length != 1)
        {
            return string.Empty;
        }

        return ((AssemblyTitleAttribute)attributes[0]).Title;
    }

    public static string GetVersion(this Assembly assembly)
    {
        object[] attributes = assembly?.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false);
        if (attributes == null || attributes.Length != 1)
        {
            return string.Empty;
        }

        return ((AssemblyFileVersionAttribute)attributes[0]).Version;
    }

    /// <summary>
    /// Returns the assembly version from the assembly name, while GetVersion returns the separate
    /// file-version attribute as a string.
    /// </summary>
    public static Version GetVersion2(this Assembly assembly)
    {
        return assembly.GetName().Version;
    }

    public static string GetLocation(this Assembly assembly)
    {
        return assembly.Location;
    }

    public static string GetDirectoryName(this Assembly assembly)
    {
        return System.IO.Path.GetDirectoryName(assembly.GetLocation());
    }
}
