/*
 * Holds the assembly version as four separate string constants: major, minor, build and revision.
 */
using System.Resources;

namespace LANVARIO.CatalogBrowser
{
    internal class AssemblyVersionInfo
    {
        public const string MajorVersion = "5";
        public const string MinorVersion = "0";
        public const string BuildNumber = "0";
        public const string Revision = "4";
    }
}
