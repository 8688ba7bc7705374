''' <summary>
''' Names per-user metadata keys, tagged with UserMetaData and MetaDataTable.User. The six Sync
''' entries preset a checkbox or the export path on the section export/import dialogs and disable
''' that control. Url holds a start address.
''' </summary>
<MetaDataEnum("UserMetaData", MetaDataTable.User)>
Public Enum UserMetaDataKey
	''' <summary>
	''' Five of the six Sync keys are Boolean and default to True; SyncExportPath is the only String
	''' among them.
	''' </summary>
	<MetaData("Setzt die Checkbox [Primärschlüssel ... prüfen] auf den Ausschnitt-Dialogen auf TRUE bzw. FALSE und ist sperrt sie (disable).", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")> SyncPrimaryKeyCheck
	<MetaData("Setzt die Checkbox [automatisch speichern] auf dem Ausschnitt-Import Dialog auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")> SyncAutoCommit
	<MetaData("Setzt die Checkbox [automatisch komprimieren] auf dem Ausschnitt-Import Dialog auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")> SyncAutoPack
	<MetaData("Trägt ein fixes Exportverzeichnis für den Datenaustausch im Eingabefeld des Ausschnitt-Export Dialoge ein und sperrt es (disable).", "String", "", New String() {}, False, "Ausschnitt Export/Import")> SyncExportPath
	<MetaData("Setzt die Checkbox [Fortschrittsbalken anzeigen] auf den Ausschnitt-Dialogen auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")> SyncProgressbars
	<MetaData("Setzt die Checkbox [SyncID ... anhängen] auf dem Ausschnitt-Export Dialog auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")> SyncAddID '(LastExportDate zerstört)
	''' <summary>
	''' The only key filed under the category Grappa rather than Ausschnitt Export/Import.
	''' </summary>
	<MetaData("Start URL", "String", "", New String() {}, False, "Grappa")> Url
End Enum
