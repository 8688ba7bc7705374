using System.Diagnostics.CodeAnalysis;

namespace CynoDor.Project.Contracts.Constants
{
    /// <summary>
    ///     Enthält alle OnAction Aufrufe
    /// </summary>
    public static class CynoDorCallings
    {
        /*REGION Allgemein*/

        /// <summary>
        ///     Fehlende Gruppen in der Karte hinzufügen.
        /// </summary>
        public const string AddMissingGroupsToMap = nameof(AddMissingGroupsToMap);

        /// <summary>
        ///     Alle Tabellen in Mapinfo speichern.
        /// </summary>
        public const string SaveAll = nameof(SaveAll);

        /// <summary>
        ///     Alle Tabellen und Tabellenansichten schließen.
        /// </summary>
        public const string CloseAll = nameof(CloseAll);

        /// <summary>
        ///     Alle Temporären Tabellen schließen (Search, Browse)
        /// </summary>
        public const string CloseTempTables = nameof(CloseTempTables);

        /// <summary>
        ///     Lädt eine Gruppe mit der GruppenId von MapDataId vom Butoon OnAction=.
        /// </summary>
        public const string LoadGroup = nameof(LoadGroup);

        /// <summary>
        ///     Schließt eine Gruppenansicht. Operationssystem= Schließen
        /// </summary>
        public const string CloseGroupCollection = nameof(CloseGroupCollection);

        /// <summary>
        ///     Lädt die Gruppenansicht mit der Grupen-Id von MapDataId vom Button OnAction=
        /// </summary>
        public const string LoadGroupCollection = nameof(LoadGroupCollection);

        /// <summary>
        ///     Lädt die Gruppenansicht mit der Gruppen-Id von MapDataId vom Button OnAction im Developer-UI. Gruppen im
        ///     Operationssytem sind deaktiviert. Operationssystem= Schließen
        /// </summary>
        public const string LoadGroupCollectionDisabled = nameof(LoadGroupCollectionDisabled);

        /// <summary>
        ///     Menu-Kommando: Neue Gruppenansicht öffnen. Menu="Open" MenuItem="GroupCollection"
        /// </summary>
        public const string ReloadGroupCollection = nameof(ReloadGroupCollection);

        /// <summary>
        ///     Speichern der Gruppenansicht. Operationssystem= Allgemein|Fenster
        /// </summary>
        public const string SaveGroupCollection = nameof(SaveGroupCollection);

        /// <summary>
        ///     Speichern der Gruppenansicht unter einem neuen Namen. Operationssystem= Allgemein|Fenster
        /// </summary>
        public const string SaveGroupCollectionAs = nameof(SaveGroupCollectionAs);

        /// <summary>
        ///     Verwalten
        /// </summary>
        public const string ManageGroupCollections = nameof(ManageGroupCollections);

        /// <summary>
        ///     Form-Manager starten
        /// </summary>
        public const string WindowManager = nameof(WindowManager);

        /// <summary>
        ///     Der Gruppen-Switcher
        /// </summary>
        public const string ShowGroupSwitcher = nameof(ShowGroupSwitcher);

        /// <summary>
        ///     Der Gruppen-Switcher
        /// </summary>
        public const string ShowGroupSwitcherEmbedded = nameof(ShowGroupSwitcherEmbedded);

        /// <summary>
        ///     Der Gruppen-Switcher
        /// </summary>
        public const string ShowGroupSwitcherWindow = nameof(ShowGroupSwitcherWindow);

        /// <summary>
        ///     Format-Menu überschreiben um Tabellenstyle zu sichern
        /// </summary>
        public const string SaveDefaultTableStyle = nameof(SaveDefaultTableStyle);

        /// <summary>
        ///     Gruppen wiederherstellen
        /// </summary>
        public const string RestoreGroups = nameof(RestoreGroups);

        /// <summary>
        ///     Öffnet die CynoDor-Admin-Oberfläche in Submenu (default)
        /// </summary>
        public const string StartManagement = nameof(StartManagement);

        /// <summary>
        ///     Öffnet die CynoDor-Admin-Oberfläche in AccessOverview
        /// </summary>
        public const string StartAccessOverview = nameof(StartAccessOverview);

        /// <summary>
        ///     Öffnet die TeamViewer-Einstellungen aus des CynoDor-Admin-Oberfläche
        /// </summary>
        public const string StartTeamViewer = nameof(StartTeamViewer);

        /// <summary>
        ///     Öffnet die Admin-Oberfläche in Modus Einstellungen
        /// </summary>
        public const string ShowManagementSettings = nameof(ShowManagementSettings);

        /// <summary>
        ///     Informationssplash von Admin
        /// </summary>
        public const string ShowManagementInfo = nameof(ShowManagementInfo);

        /// <summary>
        ///     Zeigt den Telefonsupport
        /// </summary>
        public const string ShowContactSupport = nameof(ShowContactSupport);

        /// <summary>
        ///     Informationsfenster von CynoDor
        /// </summary>
        public const string ShowAboutProject = nameof(ShowAboutProject);

        /// <summary>
        ///     Relationspfad anzeigen
        /// </summary>
        public const string ShowRelationpathWindow = nameof(ShowRelationpathWindow);

        /// <summary>
        ///     Makro Assistent aufrufen
        /// </summary>
        public const string ShowMacroAssistant = nameof(ShowMacroAssistant);

        /// <summary>
        ///     Makro in den Metadaten hinzufügen
        /// </summary>
        public const string AddMacro = nameof(AddMacro);

        /// <summary>
        ///     Makro Assistent aufrufen
        /// </summary>
        public const string ModifyMacros = nameof(ModifyMacros);

        /// <summary>
        ///     Macro/Darstellung ausführen
        /// </summary>
        public const string ExecuteMacro = nameof(ExecuteMacro);

        /// <summary>
        ///     Den Darstellungsdialog aufrufen
        /// </summary>
        public const string StyleDialog = nameof(StyleDialog);

        /// <summary>
        ///     Allgemeiner lokaler Suchdialog vom Tabelleninspektor
        /// </summary>
        public const string ShowTableSearch = nameof(ShowTableSearch);

        /// <summary>
        ///     Allgemeiner lokaler Suchdialog vom Tabelleninspektor in gekoppelter Tabellenansicht
        /// </summary>
        public const string ShowTableSearchLinked = nameof(ShowTableSearchLinked);

        /// <summary>
        ///     Allgemeiner lokaler Suchdialog vom Multieditor
        /// </summary>
        public const string ShowMultiEditorSearch = nameof(ShowMultiEditorSearch);

        /// <summary>
        ///     Allgemeiner Suchdialog (manuelles Öffnen der Metadaten-geroutete-Suche)
        /// </summary>
        public const string ShowSearch = nameof(ShowSearch);

        /// <summary>
        ///     Gibt es jetzt auch in der neuen Ribbon-Variante!!!
        /// </summary>
        public const string NewMainWindow = nameof(NewMainWindow);

        /// <summary>
        ///     Assistent zum Zuweisen von Actions auf Mapinfo-Elemente
        /// </summary>
        public const string ShowMultiEditorAssistant = nameof(ShowMultiEditorAssistant);

        /// <summary>
        ///     Benutzer mit diesen Zugangsdaten ausloggen und neue Logindatenabfragen
        /// </summary>
        public const string Logout = nameof(Logout);

        /// <summary>
        ///     Öffnet die Hilfe im Verzeichnis CynoDor\\Data\\...
        /// </summary>
        public const string Help = nameof(Help);

        /*ENDREGION Basic*/
    }
}
