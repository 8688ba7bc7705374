/*
 * Entry points for a developer menu: checking config files, initialising and running the menu by
 * id, deleting linked data from a base table, and looking up a plug-in by name.
 */
using CynoDor.Contracts.Developer.PlugIn;

namespace CynoDor.Contracts.Developer
{
  public interface IDeveloperApplicationInfo
  {
    /// <summary>
    /// Prüft die Konfigurationsdateien
    /// </summary>
    int CheckConfigFile(string appName, string appPath, string configFile);

    int RunDeveloperMenu(int id, string appName, string configFile, bool vollizenz);

    bool InitDeveloperMenu(string appName, string appPath, string configFile, bool volllizenz);

    bool DeleteLinkedDataMain(string appName, string appPath, string configFile, string basetable, string selTable, bool volllizenz);

    IPlugIn GetPlugIn(string plugInName);
  }
}
