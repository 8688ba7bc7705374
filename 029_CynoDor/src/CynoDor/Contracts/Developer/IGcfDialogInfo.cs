using System;


namespace CynoDor.Contracts.Developer
{
	/// <summary>
	/// Stellt Informationen eines Dialogs über die Gcf Datei bereit
	/// </summary>
	[CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IGcfDialogInfo
	{
		/// <summary>
		/// Gibt die Id des Dialogs zurück
		/// </summary>
		long Id { get; set; }

		/// <summary>
		/// Gibt den Titel des Dialogs zurück
		/// </summary>
		string Titel { get; set; }

		/// <summary>
		/// Gibt die Tabelle des Dialogs zurück
		/// </summary>
		string Tabelle { get; set; }

		/// <summary>
		/// Gibt den Zeilenabstand des Dialogs zurück. Der Zeilenabstand wird immer auf 1 gesetzt außer wenn die
		/// Kartei gross ist. Dann wird auf den original Zeilenabstand zurückgesetzt
		/// </summary>
		byte ZeilenAbstand { get; set; }

		/// <summary>
		/// Gibt den original Zeilenabstand des Dialogs zurück
		/// </summary>
		byte ZeilenAbstandOriginal { get; }

		/// <summary>
		/// Gibt den Spaltenabstand des Dialogs zurück
		/// </summary>
		byte SpaltenAbstand { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der Dialog die LfdNumer in der Überschriftenzeile besitzt
		/// </summary>
		bool LfdNrUeberschrift { get; set; }

		/// <summary>
		/// Gibt die Überschrift des Dialogs in der die LfdNum angezeigt wird zurück
		/// </summary>
		string Ueberschrift { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der gesamte Dialog nur gelesen werden darf
		/// </summary>
		bool NurLesen { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der Dialog der Hauptdialog des gesamten Bildschirm ist
		/// </summary>
		bool HauptDialog { get; set; }

		/// <summary>
		/// Gibt den Style des Dialogs zurück
		/// </summary>
		string Style { get; set; }

		/// <summary>
		/// Gibt die Docking Eigenschaft zurück
		/// </summary>
		DockingType Docking { get; set; }

		/// <summary>
		/// Gibt den Namen der Schlüsselspalte der Tabelle des Dialogs zurück, die die höchste Zahl erhalten soll
		/// </summary>
		string Schluesselspalte { get; set; }

		/// <summary>
		/// Gibt den Namen der Tabelle der Grafik zurück
		/// </summary>
		string Grafiktabelle { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der Dialog beim nächsten Laden der Daten wieder neu geöffnet
		/// werden soll (=false) oder der alte Dialog soll weiter verwendet werden (=true)
		/// </summary>
		bool NoDialogOpenUpdate { get; set; }

		/// <summary>
		/// Gibt den Namen der Spalte in der Dialogtabelle zurück, der den Style als Wert für die Grafik erhält
		/// </summary>
		string AutoStyleSpalte { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der Dialog über einen Report verfügt
		/// </summary>
		bool HasReport { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der Dialog gelöscht werden kann. Wenn dies auf false gesetzt wird
		/// hat der Dialog immer ein Ok Button, der eingeblendet wird. Die Sourcecodeänderung wird beim nächsten Laden
		/// des Dialogs gesichert
		/// </summary>
		bool Deletable { get; set; }

		/// <summary>
		/// Gibt die Id der HilfeDatei zurück
		/// </summary>
		int HelpId { get; set; }

		/// <summary>
		/// Gibt den Min-Wert des Zoom in den der Dialog eingeblendet werden darf. Wenn der eingestellte Zoom darunter
		/// liegen sollte, wird der Dialog minimiert
		/// </summary>
		long MinZoom { get; set; }

		/// <summary>
		/// Gibt einen Wert zurück, der angibt ob der Dialog eine Anpassungsmöglichkeit der Größe besitzt
		/// </summary>
		bool Sizable { get; set; }

		/// <summary>
		/// Get/Set UeberschriftImmer
		/// </summary>
		bool UeberschriftImmer { get; set; }

		/// <summary>
		/// Get/Set Condition
		/// </summary>
		string Condition { get; set; }

		/// <summary>
		/// Get/Set Report
		/// </summary>
		string Report { get; set; }

		/// <summary>
		/// Get ReportItemValue
		/// </summary>
		string GetReportItemValue(ReportItemType itemName);

		/// <summary>
		/// Wird von der Donk verwendet, um den Dialog anzudocken.
		/// Der Dialog kann angedockt werden, oder als Dialogbox einfach angezeigt werden.
		/// Andockpunkt ist, wie gehabt, das Feld in dem der Dialog eingeblendet wird.
		/// </summary>
		enum DockingType : byte
		{
			/// <summary>
			/// Dock=1;
			/// </summary>
			Dock = 0,

			/// <summary>
			/// Dock=0;
			/// </summary>
			NoDocked = 1
		}

		/// <summary>
		/// ReportItems für GetReportItemValue
		/// </summary>
		enum ReportItemType : byte
		{
			/// <summary>
			/// Report Template
			/// </summary>
			Template,

			/// <summary>
			/// Report Dpi
			/// </summary>
			Dpi,

			/// <summary>
			/// Report Values
			/// </summary>
			Values
		}
	}
}
