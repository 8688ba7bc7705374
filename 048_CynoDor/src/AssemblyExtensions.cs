/*
 * Extension methods that read an assembly's simple name, title attribute, file-version attribute,
 * location and containing folder. GetName2 falls back from the reflected name to the title
 * attribute and then to an empty string, so it returns text instead of throwing. GetTitle and
 * GetVersion also return an empty string instead of a value when the attribute is missing.
 */
using System;
using System.IO;
using System.Reflection;

public static class AssemblyExtensions
{
    public static string GetName2(this Assembly assembly)
    {
        // A null assembly gives an empty string before any reflection is tried.
        if (assembly == null)
        {
            return string.Empty;
        }

        string ret;
        try
        {
            ret = assembly.GetName().Name;
        }
        catch
        {
            try
            {
                // GetTitle already copes with null and missing attributes; this inner catch covers
                // anything else that fails while reading attributes.
                ret = assembly.GetTitle();
            }
            catch
            {
                ret = "";
            }
        }

        return ret;
    }

    public static string GetTitle(this Assembly assembly)
    {
        var attributes = assembly?.GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
        // Returns a value only when exactly one title attribute is found. Zero attributes, or any
        // other count, yields an empty string.
        if ((attributes == null) || (attributes.Length != 1))
        {
            return string.Empty;
        }

        return ((AssemblyTitleAttribute)attributes[0]).Title;
    }

    public static string GetVersion(this Assembly assembly)
    {
        var attributes = assembly?.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false);
        if ((attributes == null) || (attributes.Length != 1))
        {
            return string.Empty;
        }

        return ((AssemblyFileVersionAttribute)attributes[0]).Version;
    }
         
    public static string GetLocation(this Assembly assembly)
    {
        // Unlike the readers above, this has no null check, so a null assembly throws here and in
        // GetDirectoryName.
        return assembly.Location;
    }

    public static string GetDirectoryName(this Assembly assembly)
    {
        return Path.GetDirectoryName(assembly.GetLocation());
    }
}
