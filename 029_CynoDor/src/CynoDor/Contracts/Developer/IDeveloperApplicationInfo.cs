using CynoDor.Contracts.Developer.PlugIn;


namespace CynoDor.Contracts.Developer
{
	/// <summary>
	/// Properties, Funktionen -> DeveloperApplikation
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IDeveloperApplicationInfo
	{
		/// <summary>
		/// CheckConfigFile
		/// </summary>
		/// <param Name="appName">appName</param>
		/// <param Name="appPath">appPath</param>
		/// <param Name="configFile">configFile</param>
		/// <returns>checkConfigFile</returns>
		int CheckConfigFile(string appName, string appPath, string configFile);

		/// <summary>
		/// RunDeveloperMenu
		/// </summary>
		/// <param Name="id">id</param>
		/// <param Name="appName">appName</param>
		/// <param Name="configFile">configFile</param>
		/// <param Name="vollizenz">vollizenz</param>
		/// <returns>runDeveloperMenu</returns>
		int RunDeveloperMenu(int id, string appName, string configFile, bool vollizenz);

		/// <summary>
		/// InitDeveloperMenu
		/// </summary>
		/// <param Name="appName">appName</param>
		/// <param Name="appPath">appPath</param>
		/// <param Name="configFile">configFile</param>
		/// <param Name="volllizenz">volllizenz</param>
		/// <returns>initDeveloperMenu</returns>
		bool InitDeveloperMenu(string appName, string appPath, string configFile, bool volllizenz);

		/// <summary>
		/// DeleteLinkedData
		/// </summary>
		/// <param Name="appName">appName</param>
		/// <param Name="appPath">appPath</param>
		/// <param Name="configFile">configFile</param>
		/// <param Name="basetable">basetable</param>
		/// <param Name="selTable">selTable</param>
		/// <param Name="volllizenz">volllizenz</param>
		/// <returns>DeleteLinkedData</returns>
		bool DeleteLinkedDataMain(
			string appName,
			string appPath,
			string configFile,
			string basetable,
			string selTable,
			bool volllizenz);

		/// <summary>
		/// Liefert ein Plugin Instance falls dieses vorhanden ist
		/// </summary>
		/// <param Name="plugInName">Plugin Name OHNE Pluginnamespace</param>
		/// <returns>Plugin Object</returns>
		IPlugIn GetPlugIn(string plugInName);
	}
}
