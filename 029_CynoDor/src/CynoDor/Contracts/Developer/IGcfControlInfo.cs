namespace CynoDor.Contracts.Developer
{
	/// <summary>
	/// Stellt Informationen an die App für ein Control innerhalb der Gcf bereit
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IGcfControlInfo
	{
		/// <summary>
		/// Gibt die Id zurück
		/// </summary>
		long Id { get; set; }

		/// <summary>
		/// Gibt die DialogId zurück
		/// </summary>
		long DialogId { get; set; }

		/// <summary>
		/// Gibt die ParentControlId zurück
		/// </summary>
		long ParentControlId { get; set; }

		/// <summary>
		/// Gibt dieZeile zurück
		/// </summary>
		byte Zeile { get; set; }

		/// <summary>
		/// Gibt die Spalte zurück
		/// </summary>
		byte Spalte { get; set; }

		/// <summary>
		/// Gibt den Feldnamen für TextBoxen, CheckboxBoxen und LabelBoxen zurück
		/// </summary>
		string Text1 { get; set; }

		/// <summary>
		/// Gibt drei Breite_1 zurück
		/// </summary>
		byte Breite1 { get; set; }

		/// <summary>
		/// Gibt drei Oben_1 zurück
		/// </summary>
		bool Oben1 { get; set; }

		/// <summary>
		/// Gibt den Dbspaltennamen zurück
		/// </summary>
		string DbSpalte { get; set; }

		/// <summary>
		/// Gibt die Höhe in Rasterfeldern zurück
		/// </summary>
		byte Hoehe { get; set; }

		/// <summary>
		/// Gibt die Breite in Rasterfeldern zurück
		/// </summary>
		byte Breite { get; set; }

		/// <summary>
		/// Gibt den Einheitstext zurück
		/// </summary>
		string Text2 { get; set; }

		/// <summary>
		/// Gibt die zweite Breite zurück
		/// </summary>
		byte Breite2 { get; set; }

		/// <summary>
		/// Gibt den Typ zurück
		/// </summary>
		string Typ { get; set; }

		/// <summary>
		/// Gibt true zurück wenn der Zugriff für den Benutzer freigegeben wurde
		/// </summary>
		bool Zugriff { get; set; }

		/// <summary>
		/// Gibt den Style zurück
		/// </summary>
		string Style { get; set; }

		/// <summary>
		/// Gibt das Datumsformat zurück
		/// </summary>
		string Format { get; set; }

		/// <summary>
		/// Gibt die Sortierung zurück
		/// </summary>
		int Sortierung { get; set; }

		/// <summary>
		/// Gibt den Trigger für Aktionen Beim Bearbeiten zurück
		/// </summary>
		int Trigger { get; set; }

		/// <summary>
		/// Get Funktionsitem
		/// </summary>
		string GetFunktionItemValue(ItemNameEnum itemName);

		/// <summary>
		/// Set Funktionsitem
		/// </summary>
		void SetFunktionItemValue(ItemNameEnum itemName, string value);

		/// <summary>
		/// ItemNames für GetFunktionItemValue / SetFunktionItemValue
		/// </summary>
		enum ItemNameEnum : byte
		{
			/// <summary>
			/// HideNew
			/// </summary>
			HideNew = 0,

			/// <summary>
			/// HideDelete
			/// </summary>
			HideDelete = 1,

			/// <summary>
			/// LinkId
			/// </summary>
			LinkId = 2,

			/// <summary>
			/// DialogId
			/// </summary>
			DialogId = 3,

			/// <summary>
			/// ListId
			/// </summary>
			ListId = 4,

			/// <summary>
			/// Table
			/// </summary>
			Table = 5,

			/// <summary>
			/// Value
			/// </summary>
			Value = 6,

			/// <summary>
			/// Typ
			/// </summary>
			Typ = 7,

			/// <summary>
			/// Width
			/// </summary>
			Width = 8,

			/// <summary>
			/// Path
			/// </summary>
			Path = 9,

			/// <summary>
			/// PictureControl
			/// </summary>
			PictureControl = 10,

			/// <summary>
			/// PictureColumn
			/// </summary>
			PictureColumn = 11,

			/// <summary>
			/// PictureIndex
			/// </summary>
			PictureIndex = 13,

			/// <summary>
			/// Dock
			/// </summary>
			Dock = 14,

			/// <summary>
			/// DialogBoxId
			/// </summary>
			DialogBoxId = 15,

			/// <summary>
			/// ShowCancel
			/// </summary>
			ShowCancel = 16,

			/// <summary>
			/// ExpandLevel
			/// </summary>
			ExpandLevel = 17,

			/// <summary>
			/// AlwaysNew
			/// </summary>
			AlwaysNew = 18,

			/// <summary>
			/// OnlyRead
			/// </summary>
			OnlyRead = 19,

			/// <summary>
			/// Order
			/// </summary>
			Order = 21,

			/// <summary>
			/// KeyCol
			/// </summary>
			KeyCol = 23,

			/// <summary>
			/// Fkt
			/// </summary>
			Fkt = 24,

			/// <summary>
			/// FktTab
			/// </summary>
			FktTab = 25,

			/// <summary>
			/// DefaultValue
			/// </summary>
			DefaultValue = 26,

			/// <summary>
			/// AutoApply
			/// </summary>
			AutoApply = 27,

			/// <summary>
			/// CancelCriteria
			/// </summary>
			CancelCriteria = 28,

			/// <summary>
			/// Values
			/// </summary>
			Values = 29,

			/// <summary>
			/// CancelCol
			/// </summary>
			CancelCol = 30,

			/// <summary>
			/// TypCol
			/// </summary>
			TypCol = 31,

			/// <summary>
			/// Columns
			/// </summary>
			Columns = 32,

			/// <summary>
			/// File
			/// </summary>
			File = 33,

			/// <summary>
			/// FktCondition
			/// </summary>
			FktCondition = 34,

			/// <summary>
			/// OrderBy
			/// </summary>
			OrderBy = 35,

			/// <summary>
			/// DropTableId
			/// </summary>
			DropTableId = 36,

			/// <summary>
			/// DoubleClickAction
			/// </summary>
			DoubleClickAction = 37,

			/// <summary>
			/// Filter
			/// </summary>
			Filter = 38,

			/// <summary>
			/// NegativeStyle
			/// </summary>
			NegativeStyle = 39,

			/// <summary>
			/// RadioGroup
			/// </summary>
			RadioGroup = 40,

			/// <summary>
			/// Default
			/// </summary>
			Default = 41,

			/// <summary>
			/// SelectOnRowChange
			/// </summary>
			SelectOnRowChange = 42,

			/// <summary>
			/// RefreshParent
			/// </summary>
			RefreshParent = 43,

			/// <summary>
			/// Command
			/// </summary>
			Command = 98,

			/// <summary>
			/// SpecialAction
			/// </summary>
			SpecialAction = 99,

			/// <summary>
			/// SpecialLink
			/// </summary>
			SpecialLink = 100
		}
	}
}
