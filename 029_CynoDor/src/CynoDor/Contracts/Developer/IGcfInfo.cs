namespace CynoDor.Contracts.Developer
{
	/// <summary>
	/// Stellt alle Funktionen bereit, die der Developer verwendet
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IGcfInfo
	{
		/// <summary>
		/// Liefert alle IGcfControlInfos deren Kontext überein passt
		/// </summary>
		/// <param Name="filter">Zu filternder Kontext (Tabellen.Spalte) mit der Gcf Usersettings.
		/// Falls der User noch keine eigenen Settings hat, werden die der Gcf verwendet</param>
		/// <returns>Array mit IGcfControlInfos</returns>
		IGcfControlInfo[] GetControlInfos(string filter);

		/// <summary>
		/// Liefert den GcfPfad
		/// </summary>
		/// <returns>GcfPfad</returns>
		string GetGcfPath();
	}
}
