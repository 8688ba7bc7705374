using System;
using CynoDor.Contracts.Gis;


namespace CynoDor.Contracts.Developer
{
	/// <summary>
	/// Diese Klasse Überschreibt die dokus von Kartei.Bl, das Interface wird durch reektion bauftragt, dann kann
	/// allerdings nicht auf den Quelltext gesprungen werden
	/// </summary>
	[CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IKarteiBl
	{
		/// <summary>
		/// Get DataPosition
		/// </summary>
		int DataPosition { get; }

		/// <summary>
		/// Get DataCount
		/// </summary>
		int DataCount { get; }

		/// <summary>
		/// Get MainGis
		/// </summary>
		IGisMain MainGis { get; }

		/// <summary>
		/// Get ApplicationGis
		/// </summary>
		IGisApplication ApplicationGis { get; }

		/// <summary>
		/// Get DataGis
		/// </summary>
		IGisData DataGis { get; }

		/// <summary>
		/// Get Gcf
		/// </summary>
		IGcfInfo Gcf { get; }

		/// <summary>
		/// Liefert die Informationen des Dialogs
		/// </summary>
		/// <returns>DialogInfo</returns>
		IGcfDialogInfo GetDialogInfo();

		/// <summary>
		/// Liefert die Ebene des Dialogs
		/// </summary>
		/// <returns>DialogLevel</returns>
		int GetDialogLevel();

		/// <summary>
		/// Liefert die Informationen der Applikation
		/// </summary>
		/// <returns>ApplicationInfo</returns>
		IGcfFApplicationInfo GetApplicationInfo();

		/// <summary>
		/// Liefert den Selektionsnamen der Hauptselektion
		/// </summary>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameMain();

		/// <summary>
		/// Liefert den Selektionsnamen der aktuellen Selektion
		/// </summary>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameCurrent();

		/// <summary>
		/// Liefert den Selektionsnamen der Grafik
		/// </summary>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameGrafik();

		/// <summary>
		/// Liefert den Selektionsnamen der aktuellen Grafik
		/// </summary>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameCurrentGrafik();

		/// <summary>
		/// Liefert den Selektionsnamen eines Controls
		/// </summary>
		/// <param Name="ctlInfo">ctlInfo</param>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameControl(IGcfControlInfo ctlInfo);

		/// <summary>
		/// Liefert den Selektionsnamen eines Controls
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameControl(long ctlId);

		/// <summary>
		/// Liefert den Selektionsnamen zu einer Basistabelle
		/// </summary>
		/// <param Name="baseTableName">baseTableName</param>
		/// <returns>Selektionsname</returns>
		string GetSelectionNameFromBaseTable(string baseTableName);

		/// <summary>
		/// Liefert den Basistabellennamen zu einem Selektionsnamen
		/// </summary>
		/// <param Name="selName">selName</param>
		/// <returns>Basistabellenname</returns>
		string GetBaseTableNameFromSelectionName(string selName);

		/// <summary>
		/// Setzt den Wert eines Controls über die Id
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		/// <param Name="value">value</param>
		/// <param Name="exMsg">exMsg</param>
		void SetControlValueById(long ctlId, string value, ref string exMsg);

		/// <summary>
		/// Setzt den Wert eines Controls über den Trigger
		/// </summary>
		/// <param Name="trigger">trigger</param>
		/// <param Name="value">value</param>
		/// <param Name="exMsg">exMsg</param>
		void SetControlValueByTrigger(int trigger, string value, ref string exMsg);

		/// <summary>
		/// Setzt den Wert eines Controls über die DbSpalte
		/// </summary>
		/// <param Name="dbSpalte">dbSpalte</param>
		/// <param Name="value">value</param>
		/// <param Name="exMsg">exMsg</param>
		void SetControlValueByDBSpalte(string dbSpalte, string value, ref string exMsg);

		/// <summary>
		/// Liefert den Wert eines Controls über die Id
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		/// <returns>Wert</returns>
		string GetControlValueById(long ctlId);

		/// <summary>
		/// Liefert den Wert eines Controls über den Trigger
		/// </summary>
		/// <param Name="trigger">trigger</param>
		/// <returns>Wert</returns>
		string GetControlValueByTrigger(int trigger);

		/// <summary>
		/// Liefert den Wert eines Controls über die DbSpalte
		/// </summary>
		/// <param Name="dbSpalte">dbSpalte</param>
		/// <returns>Wert</returns>
		string GetControlValueByDbSpalte(string dbSpalte);

		/// <summary>
		/// Setzt ReadOnly eines Controls über die Id
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		/// <param Name="value">value</param>
		void SetControlReadOnlyById(long ctlId, bool value);

		/// <summary>
		/// Setzt ReadOnly eines Controls über den Trigger
		/// </summary>
		/// <param Name="trigger">trigger</param>
		/// <param Name="value">value</param>
		void SetControlReadOnlyByTrigger(int trigger, bool value);

		/// <summary>
		/// Setzt ReadOnly der Controls eines Dialogs
		/// </summary>
		/// <param Name="dialogId">dialogId</param>
		/// <param Name="value">value</param>
		void SetControlReadOnlyByDialogId(int dialogId, bool value);

		/// <summary>
		/// Setzt ReadOnly eines Controls über die DbSpalte
		/// </summary>
		/// <param Name="dbSpalte">dbSpalte</param>
		/// <param Name="value">value</param>
		void SetControlReadOnlyByDbSpalte(string dbSpalte, bool value);

		/// <summary>
		/// Setzt Visible eines Controls über die Id
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		/// <param Name="visible">visible</param>
		void SetControlVisibleById(long ctlId, bool visible);

		/// <summary>
		/// Setzt Visible eines Controls über den Trigger
		/// </summary>
		/// <param Name="trigger">trigger</param>
		/// <param Name="visible">visible</param>
		void SetControlVisibleByTrigger(int trigger, bool visible);

		/// <summary>
		/// Setzt Visible eines Controls über die DbSpalte
		/// </summary>
		/// <param Name="dbSpalte">dbSpalte</param>
		/// <param Name="visible">visible</param>
		void SetControlVisibleByDbSpalte(string dbSpalte, bool visible);

		/// <summary>
		/// Speichert die Daten
		/// </summary>
		void ApplyData();

		/// <summary>
		/// ShowMapBasicAutokartei
		/// </summary>
		void ShowMapBasicAutokartei();

		/// <summary>
		/// Liefert die Hintergrunddaten einer Tabelle
		/// </summary>
		/// <param Name="tableName">tableName</param>
		/// <returns>DataTable</returns>
		System.Data.DataTable GetBackgroundDataTable(string tableName);

		/// <summary>
		/// Setzt den Fokus auf ein Control über die Id
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		void SetControlFocusById(long ctlId);

		/// <summary>
		/// Setzt den Fokus auf ein Control über den Trigger
		/// </summary>
		/// <param Name="trigger">trigger</param>
		void SetControlFocusByTrigger(int trigger);

		/// <summary>
		/// Setzt den Fokus auf ein Control über die DbSpalte
		/// </summary>
		/// <param Name="dbSpalte">dbSpalte</param>
		void SetControlFocusByDbSpalte(string dbSpalte);

		/// <summary>
		/// Aktualisiert ein Control über die Id
		/// </summary>
		/// <param Name="ctlId">ctlId</param>
		void SetControlRefreshById(long ctlId);

		/// <summary>
		/// Aktualisiert ein Control über den Trigger
		/// </summary>
		/// <param Name="trigger">trigger</param>
		void SetControlRefreshByTrigger(int trigger);

		/// <summary>
		/// Aktualisiert ein Control über die DbSpalte
		/// </summary>
		/// <param Name="dbSpalte">dbSpalte</param>
		void SetControlRefreshByDbSpalte(string dbSpalte);

		/// <summary>
		/// Aktualisiert den Dialog
		/// </summary>
		void DialogRefresh();

		/// <summary>
		/// Setzt den Titel eines Dialogs
		/// </summary>
		/// <param Name="dialogId">dialogId</param>
		/// <param Name="value">value</param>
		/// <param Name="replace">replace</param>
		void SetDialogTitleByDialogId(int dialogId, string value, bool replace);

		/// <summary>
		/// Führt eine Funktion des Plugins aus
		/// </summary>
		/// <param Name="functionName">functionName</param>
		void ExecutePlugInFunction(string functionName);

		/// <summary>
		/// Liefert den Dateipfad einer DocumentBox
		/// </summary>
		/// <param Name="ctlInfo">ctlInfo</param>
		/// <returns>Dateipfad</returns>
		string GetDocumentBoxFilePath(IGcfControlInfo ctlInfo);

		#region Delegates und Events

		/// <summary>
		/// Sender Function Enum
		/// Um zu erkennen ob das Event in der Kartei selbst einen sender hat oder von Extern gerufen wird
		/// </summary>
		enum SenderFunctionEnum
		{
			/// <summary>
			/// beliebig
			/// </summary>
			None = 0,

			/// <summary>
			/// OKButton von der Kartei gedrückt
			/// </summary>
			OKClicked = 1,

			/// <summary>
			/// Applybutton von der Kartei gedrückt
			/// </summary>
			ApplyClicked = 2,

			/// <summary>
			/// DeleteButton von der Kartei gedrückt
			/// </summary>
			DeleteClicked = 3,

			/// <summary>
			/// ApplyData wird von der Kartei selbst aufgerufen
			/// </summary>
			ApplyData = 4,

			/// <summary>
			/// FetchRecord wird von der Kartei selbst aufgerufen
			/// </summary>
			FetchRecord = 5,

			/// <summary>
			/// FetchFirstRecord wird von der Kartei selbst aufgerufen
			/// </summary>
			FetchFirstRecord = 6,

			/// <summary>
			/// FetchNextRecord wird von der Kartei selbst aufgerufen
			/// </summary>
			FetchNextRecord = 7,

			/// <summary>
			/// FetchPrevRecord wird von der Kartei selbst aufgerufen
			/// </summary>
			FetchPrevRecord = 8,

			/// <summary>
			/// FetchLastRecord wird von der Kartei selbst aufgerufen
			/// </summary>
			FetchLastRecord = 9,

			/// <summary>
			/// SaveInnerDialog wird von der Kartei selbst aufgerufen
			/// </summary>
			SaveInnerDialog = 10,

			/// <summary>
			/// CloseControl wird von der Kartei selbst aufgerufen
			/// </summary>
			CloseControl = 11,

			/// <summary>
			/// LinkBoxDataChanged wird von der Kartei selbst aufgerufen
			/// </summary>
			LinkBoxDataChanged = 12,

			/// <summary>
			/// AddDialogBoxValue wird von der Kartei selbst aufgerufen
			/// </summary>
			AddDialogBoxValue = 13,

			/// <summary>
			/// SaveOuterDialog wird von der Kartei selbst aufgerufen
			/// </summary>
			SaveOuterDialog = 14
		}

		/// <summary>
		/// Argumente beim Anlegen eines neuen DialogBox-Wertes
		/// </summary>
		struct AddDataEventArgs
		{
			/// <summary>
			/// Cancel
			/// </summary>
			public bool Cancel;

			/// <summary>
			/// SenderFunction
			/// </summary>
			public SenderFunctionEnum SenderFunction;
		}

		/// <summary>
		/// Argumente beim Speichern von Sachdaten
		/// </summary>
		struct SaveDataEventArgs
		{
			/// <summary>
			/// Cancel
			/// </summary>
			public bool Cancel;

			/// <summary>
			/// SenderFunction
			/// </summary>
			public SenderFunctionEnum SenderFunction;

			/// <summary>
			/// DataHasChanges
			/// </summary>
			public bool DataHasChanges;
		}

		/// <summary>
		/// DisableNoDialogOpenUpdateEventHandler
		/// </summary>
		/// <param Name="disable">disable</param>
		delegate void DisableNoDialogOpenUpdateEventHandler(ref bool disable);

		/// <summary>
		/// Event das abfragt ob NoDialogOpenUpdate abgeschaltet werden soll
		/// </summary>
		event DisableNoDialogOpenUpdateEventHandler DisableNoDialogOpenUpdate;

		/// <summary>
		/// CheckBoxExecuteEventHandler
		/// </summary>
		/// <param Name="ctlInfo">ctlInfo</param>
		/// <param Name="value">value</param>
		delegate void CheckBoxExecuteEventHandler(IGcfControlInfo ctlInfo, bool value);

		/// <summary>
		/// Event das beim Ändern einer CheckBox ausgelöst wird
		/// </summary>
		event CheckBoxExecuteEventHandler CheckBoxExecute;

		/// <summary>
		/// Event für SpecialButton ausgewertet wird
		/// </summary>
		event SpecialButtonExecuteEventHandler SpecialButtonExecute;

		/// <summary>
		/// SpecialButtonCaptionEventHandler
		/// </summary>
		/// <param Name="ctlInfo">ctlInfo</param>
		/// <param Name="caption">caption</param>
		delegate void SpecialButtonGetCaptionEventHandler(IGcfControlInfo ctlInfo, ref string caption);

		/// <summary>
		/// Event das im Plugin-Code den neuen Caption (z.B. für Hyperlinks) mitteilt
		/// </summary>
		event SpecialButtonGetCaptionEventHandler SpecialButtonGetCaption;

		/// <summary>
		/// SpecialButtonEnabledEventHandler
		/// </summary>
		/// <param Name="ctlInfo">ctlInfo</param>
		/// <param Name="enabled">enabled</param>
		delegate void SpecialButtonGetEnabledEventHandler(IGcfControlInfo ctlInfo, ref bool enabled);

		/// <summary>
		/// Event das im Plugin-Code Enabled mitteilt
		/// </summary>
		event SpecialButtonGetEnabledEventHandler SpecialButtonGetEnabled;

		/// <summary>
		/// SpecialButtonExecuteEventHandler
		/// </summary>
		/// <param Name="ctlInfo">ctlInfo</param>
		delegate void SpecialButtonExecuteEventHandler(IGcfControlInfo ctlInfo);

		/// <summary>
		/// SpecialSelectGetNachTabEventHandler
		/// </summary>
		/// <param Name="specialLink">specialLink</param>
		/// <param Name="nachTabName">nachTabName</param>
		delegate void SpecialSelectGetNachTabEventHandler(
			string specialLink,
			ref string nachTabName);

		/// <summary>
		/// SpecialSelectGetVonTabEventHandler
		/// </summary>
		/// <param Name="specialLink">specialLink</param>
		/// <param Name="vonTabName">vonTabName</param>
		delegate void SpecialSelectGetVonTabEventHandler(
			string specialLink,
			ref string vonTabName);

		/// <summary>
		/// SpecialSelectExecuteEventHandler
		/// </summary>
		/// <param Name="specialLink">specialLink</param>
		/// <param Name="selectionName">selectionName</param>
		delegate void SpecialSelectExecuteEventHandler(
			string specialLink,
			string selectionName);

		/// <summary>
		/// Event das ein Special-Query anwenden möchte (Linkdefinition im SpecialSelectDialog)
		/// </summary>
		event SpecialSelectExecuteEventHandler SpecialSelectExecute;

		/// <summary>
		/// Event das die gcf nach einer Standardtabelle (für die gcf relevant, dort soll zu runden werden) für eine
		/// SpecialSelect-Funktion fragt
		/// </summary>
		event SpecialSelectGetNachTabEventHandler SpecialSelectGetNachTab;

		/// <summary>
		/// Event das die gcf nach einer Standardtabelle (für die gcf relevant, dort sollen die Metadaten angezeigt
		/// werden) für eine SpecialSelect-Funktion fragt
		/// </summary>
		event SpecialSelectGetVonTabEventHandler SpecialSelectGetVonTab;

		/// <summary>
		/// DialogOkEventHandler
		/// </summary>
		/// <param Name="cancel">cancel</param>
		delegate void DialogOKEventHandler(ref bool cancel);

		/// <summary>
		/// Das Event tritt auf wenn der OK Button geklickt wird (nur bei Dialogen die in eigenen Dialogwindow
		/// laufen Dialog kann z.B. durch Text1=dialogbox_ok_button abgeschaltet werden, anschliessend muss dann
		/// der ApplyData ausgeöst werden)
		/// </summary>
		event DialogOKEventHandler DialogOK;

		/// <summary>
		/// AfterDialogDataRefreshedEventHandler
		/// </summary>
		delegate void AfterDialogDataRefreshedEventHandler();

		/// <summary>
		/// Das Event tritt auf nachdem ein einzelner Dialog die Daten neu geladen hat
		/// </summary>
		event AfterDialogDataRefreshedEventHandler AfterDialogDataRefreshed;

		/// <summary>
		/// Event das nach der Dialogdaten-Selektierung ausgelöst wird (beim click auf Datenobjekt,
		/// Anwählen einer anderen Suche)
		/// </summary>
		event AfterSelectionsCreatedEventHandler AfterSelectionsCreated;

		/// <summary>
		/// BeforeDialogOpenEventHandler
		/// </summary>
		/// <param Name="cancel">cancel</param>
		delegate void BeforeDialogOpenEventHandler(ref bool cancel);

		/// <summary>
		/// Das Event tritt auf nach direkt vor dem Öffnen des Dialogs
		/// </summary>
		event BeforeDialogOpenEventHandler BeforeDialogOpen;

		/// <summary>
		/// AfterDialogOpenEventHandler
		/// </summary>
		delegate void AfterDialogOpenEventHandler();

		/// <summary>
		/// Das Event tritt auf kurz nach dem Öffnen eines BL-Dialogs auf
		/// </summary>
		event AfterDialogOpenEventHandler AfterDialogOpen;

		/// <summary>
		/// BeforeDialogSetEventHandler
		/// </summary>
		delegate void BeforeDialogSetEventHandler();

		/// <summary>
		/// Das Event tritt jedes mal auf kurz bevor Daten in Felder aktualisiert werden
		/// </summary>
		event BeforeDialogSetEventHandler BeforeDialogSet;

		/// <summary>
		/// AfterDialogSetEventHandler
		/// </summary>
		delegate void AfterDialogSetEventHandler();

		/// <summary>
		/// Das Event tritt jedes mal auf kurz nachdem Daten aus dem Dataset in die Felder aktualisiert worden
		/// sind; und vor dem Anzeigen des Dialogs.
		/// </summary>
		event AfterDialogSetEventHandler AfterDialogSet;

		/// <summary>
		/// NewAutoKeyValueSetEventHandler
		/// </summary>
		delegate void NewAutoKeyValueSetEventHandler();

		/// <summary>
		/// NewSubObjectExecuteEventHandler
		/// </summary>
		delegate void NewSubObjectExecuteEventHandler();

		/// <summary>
		/// Das Event tritt nach dem automatische Erzeugen des Primärschlüssels auf
		/// </summary>
		event NewAutoKeyValueSetEventHandler NewAutoKeyValueSet;

		/// <summary>
		/// Das Event tritt nach einem Linkbox-Daten-Änderung auf
		/// </summary>
		event NewSubObjectExecuteEventHandler NewSubObjectExecute;

		/// <summary>
		/// BeforeObjectDeleteEventHandler
		/// </summary>
		/// <param Name="cancel">cancel</param>
		delegate void BeforeObjectDeleteEventHandler(ref bool cancel);

		/// <summary>
		/// Das Event tritt beim löschen von Sachdaten auf
		/// </summary>
		event BeforeObjectDeleteEventHandler BeforeObjectDelete;

		/// <summary>
		/// BeforeDataAppliedEventHandler
		/// </summary>
		/// <param Name="e">e</param>
		delegate void BeforeDataAppliedEventHandler(ref SaveDataEventArgs e);

		/// <summary>
		/// Das Event tritt beim neu anlegen und beim speichern von Sachdaten vor dem schreiben auf
		/// (e.cancel = true führt dazu, das die weiteren Schritte abgebrochen werden, kein AfterDataApplied mehr)
		/// </summary>
		event BeforeDataAppliedEventHandler BeforeDataApplied;

		/// <summary>
		/// AfterDataAppliedEventHandler
		/// </summary>
		delegate void AfterDataAppliedEventHandler();

		/// <summary>
		/// Das Event tritt beim neu anlegen und beim speichern von Sachdaten nach dem schreiben auf
		/// </summary>
		event AfterDataAppliedEventHandler AfterDataApplied;

		/// <summary>
		/// BeforeSubDataSelectionsCreatedEventHandler
		/// </summary>
		delegate void BeforeSubDataSelectionsCreatedEventHandler();

		/// <summary>
		/// Das Event tritt nach dem Aufbau der zum aktuellen Objekt gehörenden Unterobjekte auf
		/// </summary>
		event BeforeSubDataSelectionsCreatedEventHandler BeforeSubDataSelectionsCreated;

		/// <summary>
		/// AfterSelectionsCreatedEventHandler
		/// </summary>
		/// <param Name="reload">reload</param>
		delegate void AfterSelectionsCreatedEventHandler(ref bool reload);

		/// <summary>
		/// BeforeSetDataValueEventHandler
		/// </summary>
		/// <param Name="controlInfo">controlInfo</param>
		/// <param Name="newValue">newValue</param>
		/// <param Name="cancel">cancel</param>
		delegate void BeforeSetDataValueEventHandler(
			IGcfControlInfo controlInfo, ref string newValue, ref bool cancel);

		/// <summary>
		/// AfterSetDataValueEventHandler
		/// </summary>
		/// <param Name="controlInfo">controlInfo</param>
		/// <param Name="newValue">newValue</param>
		delegate void AfterSetDataValueEventHandler(IGcfControlInfo controlInfo, string newValue);

		/// <summary>
		/// BeforeSetTableDataValueEventHandler
		/// </summary>
		/// <param Name="controlInfo">controlInfo</param>
		/// <param Name="valRow">valRow</param>
		/// <param Name="cancel">cancel</param>
		delegate void BeforeSetTableDataValueEventHandler(
			IGcfControlInfo controlInfo, System.Data.DataRow valRow, ref bool cancel);

		/// <summary>
		/// AfterSetTableDataValueEventHandler
		/// </summary>
		/// <param Name="controlInfo">controlInfo</param>
		/// <param Name="valRow">valRow</param>
		delegate void AfterSetTableDataValueEventHandler(
			IGcfControlInfo controlInfo, System.Data.DataRow valRow);

		/// <summary>
		/// Das Event tritt vor dem Schreiben eines Datenfelds auf (Einlesen oder Änderung)
		/// Wird ebenfalls vor Schreiben von Find-Feldern aufgerufen, in diesem ContextFall ist
		/// newValue immer string.Empty (Leerzeichen etc. kann hier nicht herausgefiltert werden)
		/// cancel kann auf true gesetzt werden um die weitere Verarbeitung dieses
		/// Datenfelds zu stoppen.
		/// </summary>
		event BeforeSetDataValueEventHandler BeforeSetDataValue;

		/// <summary>
		/// Das Event tritt nach dem Schreiben eines Datenfelds auf (Einlesen oder Änderung)
		/// Wird ebenfalls vor Schreiben von Find-Feldern aufgerufen, in diesem ContextFall ist
		/// newValue immer string.Empty (Werte hier geben keine Auskunft mehr über das Set-Verhalten in den Edit-Feldern)
		/// </summary>
		event AfterSetDataValueEventHandler AfterSetDataValue;

		/// <summary>
		/// Das Event tritt vor dem Schreiben in eine Flanschenspalte auf (Einlesen oder Änderung)
		/// Wird ebenfalls vor Schreiben von Find-Feldern aufgerufen
		/// </summary>
		event BeforeSetTableDataValueEventHandler BeforeSetTableDataValue;

		/// <summary>
		/// Das Event tritt nach dem Schreiben in eine Flanschenspalte auf (Einlesen oder Änderung)
		/// Wird ebenfalls vor Schreiben von Find-Feldern aufgerufen
		/// </summary>
		event AfterSetTableDataValueEventHandler AfterSetTableDataValue;

		/// <summary>
		/// AfterDialogClosedEventHandler
		/// </summary>
		delegate void AfterDialogClosedEventHandler();

		/// <summary>
		/// Das Event tritt nach dem Schließen des letzten Darstellungsobjektes auf
		/// </summary>
		event AfterDialogClosedEventHandler AfterDialogClosed;

		/// <summary>
		/// AddNewDialogBoxValueEventHandler
		/// </summary>
		/// <param Name="controlInfo">controlInfo</param>
		/// <param Name="selName">selName</param>
		/// <param Name="e">e</param>
		delegate void AddNewDialogBoxValueEventHandler(
			IGcfControlInfo controlInfo,
			string selName,
			ref AddDataEventArgs e);

		/// <summary>
		/// Das Event tritt nach dem Anlegen eines neuen Datenbankobjektes mit entsprechenden Grunddaten auf,
		/// soll z.B. neue Aufgaben beim Aufnehmen anlegen. Es kann noch durch Cancel z.B. die Erstellung unterbunden
		/// werden falls Aktualisierung nicht gewünscht wird.
		/// </summary>
		event AddNewDialogBoxValueEventHandler AddNewDialogBoxValue;

		#endregion
	}
}
