namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// stellt StoredProcedure - Informationen bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IStoredProcedureInfo
	{
		/// <summary>
		/// Get/Set Name
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// Get/Set Schema
		/// </summary>
		string Schema { get; set; }

		/// <summary>
		/// Get/Set Params
		/// </summary>
		string Params { get; set; }

		/// <summary>
		/// Get/Set Sql (soll nur ausgegeben werden wenn Administrator)
		/// </summary>
		string Sql { get; set; }
	}
}
