/*
 * Static shortcuts that EntryPoints uses to reach the shared developer globals and application
 * information.
 */
using CynoDor.Project.Management.Shared;

namespace CynoDor.ProjectX
{
    class Globals
    {
        public static CynoDor.Developer.Globals InfoDev => CynoDor.Developer.Globals.Info;

        public static ApplicationInfo AppInfo => ApplicationInfo.GetInfo;
    }
}
