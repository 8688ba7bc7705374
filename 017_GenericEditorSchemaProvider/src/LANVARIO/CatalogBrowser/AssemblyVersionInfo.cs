using System.Reflection;
using System.Runtime.CompilerServices;

[assembly: AssemblyDescription("")]
#if CATALOG_BROWSER_ASSEMBLY_VERSION_INFO
[assembly: AssemblyVersion(LANVARIO.CatalogBrowser.AssemblyVersionInfo.MajorVersion 
                            + "." 
                            + LANVARIO.CatalogBrowser.AssemblyVersionInfo.MinorVersion
                            + "." 
                            + LANVARIO.CatalogBrowser.AssemblyVersionInfo.BuildNumber
                            + "." 
                            + LANVARIO.CatalogBrowser.AssemblyVersionInfo.Revision)]
#endif

namespace LANVARIO.CatalogBrowser
{  
    class AssemblyVersionInfo
    {
        public AssemblyVersionInfo() { }
        public const string MajorVersion = "5";
        public const string MinorVersion = "0";
        public const string BuildNumber = "0";

        // Revision is used for the build # for Assembly File Version
        public const string Revision = "4";  

    }
}
