using System.Collections.Generic;


namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// stellt Grundinformationen eines Views bzw. Tabelle bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface ITableInfo
	{
		/// <summary>
		/// Get/Set TableName
		/// </summary>
		string TableName { get; set; }

		/// <summary>
		/// Get/Set TableSchema
		/// </summary>
		string TableSchema { get; set; }

		/// <summary>
		/// Get/Set PrimaryKey
		/// </summary>
		IIndexInfo PrimaryKey { get; set; }

		/// <summary>
		/// Get/Set AutoColumns
		/// </summary>
		bool AutoColumns { get; set; }

		/// <summary>
		/// Get/Set AutoColumnsTableName
		/// </summary>
		string AutoColumnsTableName { get; set; }

		/// <summary>
		/// ColumnInfos
		/// </summary>
		List<IColumnInfo> ColumnInfos { get; }

		/// <summary>
		/// IndexInfos
		/// </summary>
		List<IIndexInfo> IndexInfos { get; }

		/// <summary>
		/// RelationShipInfos
		/// </summary>
		List<IRelationShipInfo> RelationShipInfos { get; }

		/// <summary>
		/// TriggerInfos
		/// </summary>
		List<ITriggerInfo> TriggerInfos { get; }

		/// <summary>
		/// Ist Spalte in der Kollektion vorhanden (gross/klein wird ignoriert)
		/// </summary>
		/// <param Name="columnName">Zu suchender Spaltenname</param>
		/// <returns>Gibt true wenn Spalte in der Kollektion vorhanden ist, sonst false</returns>
		bool ContainsColumn(string columnName);

		/// <summary>
		/// Liefert die Spaltendefinition der angegebenen Spalte (gross/klein wird ignoriert)
		/// </summary>
		/// <param Name="columnName">Zu suchender Spaltenname</param>
		/// <returns>Wenn der Spaltenname nicht vorhanden ist, wird ein Fehler nicht geworfen, es wird null zurück
		/// gegeben</returns>
		IColumnInfo GetColumnInfo(string columnName);

		/// <summary>
		/// Erstellt ein Array mit allen Spaltennamen
		/// </summary>
		/// <returns>
		/// Ein Array mit allen Spaltennamen. Die Spaltennamen liegen immer gross geschrieben vor.
		/// Falls in der Perpektive kein Spalten vorhanden sind, wird ein leeres Array zurückgegeben.
		/// </returns>
		List<string> GetColumnNames();
	}
}
