using System.Collections.Generic;


namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// stellt relationship - Informationen eines Views bzw. Tabelle bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IRelationShipInfo
	{
		/// <summary>
		/// Get/Set PrimaryKeyTableName
		/// </summary>
		string PrimaryKeyTableName { get; set; }

		/// <summary>
		/// Get/Set PrimaryKeyTableSchema
		/// </summary>
		string PrimaryKeyTableSchema { get; set; }

		/// <summary>
		/// Get/Set ForeignKeyTableName
		/// </summary>
		string ForeignKeyTableName { get; set; }

		/// <summary>
		/// Get/Set ForeignKeyTableSchema
		/// </summary>
		string ForeignKeyTableSchema { get; set; }

		/// <summary>
		/// Get/Set RelationShipType
		/// </summary>
		RelationShipType RelationShipType { get; set; }

		/// <summary>
		/// Get/Set RelationShipName
		/// </summary>
		string RelationShipName { get; set; }

		/// <summary>
		/// PrimaryKeyColumns
		/// </summary>
		List<string> PrimaryKeyColumns { get; }

		/// <summary>
		/// ForeignKeyColumns
		/// </summary>
		List<string> ForeignKeyColumns { get; }
	}
}
