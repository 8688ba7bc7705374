namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// stellt Tabellen - Informationen bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface ITable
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
		/// Get/Set TableTypeName
		/// </summary>
		string TableTypeName { get; set; }

		/// <summary>
		/// Get TableType
		/// </summary>
		DbTableType TableType { get; }

		/// <summary>
		/// Get TableTypeDescription
		/// </summary>
		string TableTypeDescription { get; }
	}
}
