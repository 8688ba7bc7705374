namespace CynoDor.Contracts.Developer
{
	/// <summary>
	/// Stellt Informationen an die App für die FApplication bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IGcfFApplicationInfo
	{
		/// <summary>
		/// Get/Set Id
		/// </summary>
		long Id { get; set; }

		/// <summary>
		/// Get/Set Name
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// Get/Set Version
		/// </summary>
		double Version { get; set; }

		/// <summary>
		/// Get/Set Icon
		/// </summary>
		string Icon { get; set; }

		/// <summary>
		/// Get/Set HilfeDatei
		/// </summary>
		string HelpFile { get; set; }

		/// <summary>
		/// Get/Set CopyRight
		/// </summary>
		string CopyRight { get; set; }

		/// <summary>
		/// Get/Set Company
		/// </summary>
		string Company { get; set; }

		/// <summary>
		/// Get/Set PlugIn (Muss wie Dialog geöffnet werden)
		/// </summary>
		string PlugIn { get; set; }

		/// <summary>
		/// Get/Set NoStartUpdate
		/// </summary>
		bool NoStartUpdate { get; set; }

		/// <summary>
		/// Get/Set ShowControlId
		/// </summary>
		bool ShowControlId { get; set; }

		/// <summary>
		/// Get/Set KarteiDirektButton 
		/// Direktbutton im Karteilayout sonst Button unter der Liste
		/// </summary>
		bool KarteiDirektButton { get; set; }

		/// <summary>
		/// Get/Set CopyNewObject
		/// </summary>
		bool CopyNewObject { get; set; }

		/// <summary>
		/// Get/Set ObjektgestaltungKartei
		/// </summary>
		bool ObjektgestaltungKartei { get; set; }

		/// <summary>
		/// Get/Set Objektgestaltung
		/// </summary>
		bool Objektgestaltung { get; set; }

		/// <summary>
		/// Get/Set KeineBemInLegende
		/// </summary>
		bool KeineBemInLegende { get; set; }

		/// <summary>
		/// Get/Set HistorieTabelle
		/// </summary>
		string HistorieTabelle { get; set; }

		/// <summary>
		/// Get/Set HistorieManuell
		/// </summary>
		bool HistorieManuell { get; set; }

		/// <summary>
		/// Get/Set HistorieBearbeiterSpalten
		/// </summary>
		string HistorieBearbeiterSpalten { get; set; }

		/// <summary>
		/// Get/Set Projektverwaltung
		/// </summary>
		string Projektverwaltung { get; set; }

		/// <summary>
		/// Get/Set MultiUserMapEdit
		/// </summary>
		bool MultiUserMapEdit { get; set; }

		/// <summary>
		/// Get/Set startMakro
		/// </summary>
		string StartMakro { get; set; }
	}
}
