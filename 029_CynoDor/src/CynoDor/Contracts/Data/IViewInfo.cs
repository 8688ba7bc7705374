namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// stellt View - Informationen bereit
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IViewInfo
	{
		/// <summary>
		/// Get/Set ViewName
		/// </summary>
		string ViewName { get; set; }

		/// <summary>
		/// Get/Set ViewSchema
		/// </summary>
		string ViewSchema { get; set; }

		/// <summary>
		/// Get/Set PrimaryKey
		/// </summary>
		IIndexInfo PrimaryKey { get; set; }

		/// <summary>
		/// Get/Set ViewSql (soll nur ausgegeben werden wenn Administrator)
		/// </summary>
		string ViewSql { get; set; }

		/// <summary>
		/// Get/Set SchemaBinding
		/// </summary>
		bool SchemaBinding { get; set; }

		/// <summary>
		/// Get/Set AutoColumns
		/// </summary>
		bool AutoColumns { get; set; }

		/// <summary>
		/// Get/Set AutoColumnsTableName
		/// </summary>
		string AutoColumnsTableName { get; set; }

		/// <summary>
		/// Get/Set AutoColumnsSchema
		/// </summary>
		string AutoColumnsSchema { get; set; }
	}
}
