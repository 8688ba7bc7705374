/*
 * Defines byte-backed enums for database metadata: RelationShipType holds one relationship
 * behaviour, while TriggerType is a flag set whose values combine.
 */
using System;


namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// RelationShipType
	///  -> Spezielle Datenbankeigenschaften
	/// </summary>
	[CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public enum RelationShipType : byte
	{
		/// <summary>
		/// These are plain sequential values rather than bits, so
		/// LoeschUndAktualisierungsWeitergabe (4) is its own case; combining 2 | 3 would give 3,
		/// not 4.
		/// </summary>
		None = 0,
		ReferentielleIntegritaet = 1,
		AktualisierungsWeitergabe = 2,
		LoeschWeitergabe = 3,
		LoeschUndAktualisierungsWeitergabe = 4
	}

	/// <summary>
	/// TriggerType
	///  -> Spezielle Datenbankeigenschaften
	/// </summary>
	[CLSCompliant(true)]
	[Flags]
	[System.Runtime.InteropServices.ComVisible(false)]
	public enum TriggerType : byte
	{
		/// <summary>
		/// Each value is a separate bit, so Insert | Update gives 0x03.
		/// </summary>
		Insert = 0x01,
		Update = 0x02,
		Delete = 0x04
	}
}
