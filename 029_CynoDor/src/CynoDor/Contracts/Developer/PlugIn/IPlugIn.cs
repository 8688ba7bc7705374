namespace CynoDor.Contracts.Developer.PlugIn
{
	/// <summary>
	/// PlugInschnittstelle
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IPlugIn
	{
		/// <summary>
		/// Initialisiert den Zugriff auf KarteiBl
		/// </summary>
		/// <param Name="karteiBL">IKarteiBL enthält alle Grundfunktionen der b.Kartei</param>
		void InitializeKarteiBl(IKarteiBl karteiBL);

		/// <summary>
		/// Wird von der b.Kartei aufgerufen wenn der Ausführen Button gedrückt wurde
		/// </summary>
		/// <param Name="functionName">gewünschte Funktion</param>
		void ExecuteFunction(string functionName);
	}
}
