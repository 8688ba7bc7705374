/*
 * Entry points a host calls for a developer application: a config-file check, menu setup and run,
 * linked-data deletion and plug-in lookup by name. All but the first and last also take a boolean
 * flag.
 */
using CynoDor.Contracts.Developer.PlugIn;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer
{
  [ComVisible(false)]
  public interface IDeveloperApplicationInfo
  {
    int CheckConfigFile(string appName, string appPath, string configFile);
    int RunDeveloperMenu(int id, string appName, string configFile, bool vollizenz);
    bool InitDeveloperMenu(string appName, string appPath, string configFile, bool volllizenz);
    bool DeleteLinkedDataMain(string appName, string appPath, string configFile, string basetable, string selTable, bool volllizenz);
    IPlugIn GetPlugIn(string plugInName);
  }
}
