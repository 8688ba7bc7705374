namespace CynoDor.Contracts.Gis
{
	/// <summary>
	/// Gemeinsame Funktionen, für MapTool-Developer und Legende-Developer
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IGisCommon
	{
		/// <summary>
		/// Gibt den String mit aufgelösten Quotes (\b\r\n) zurück
		/// </summary>
		/// <param Name="val">string mit Quotes</param>
		/// <returns>Quotierter String</returns>
		string HandleQuotes(string val);
	}
}
