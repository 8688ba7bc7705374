namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// stellt Triggerinformationen bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface ITriggerInfo
	{
		/// <summary>
		/// Get/Set TableName
		/// </summary>
		string TableName { get; set; }

		/// <summary>
		/// Get/Set SchemaName
		/// </summary>
		string SchemaName { get; set; }

		/// <summary>
		/// Get/Set TriggerType
		/// </summary>
		TriggerType TriggerType { get; set; }

		/// <summary>
		/// Get/Set TriggerFunction
		/// </summary>
		string TriggerFunction { get; set; }

		/// <summary>
		/// Get/Set TriggerName
		/// </summary>
		string TriggerName { get; set; }
	}
}
