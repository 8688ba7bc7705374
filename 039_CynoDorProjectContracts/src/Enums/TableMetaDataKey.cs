/*
 * Lists the metadata keys kept per table and links them through MetaDataEnum to TableMetaData and
 * MetaDataTable.Table. Each MetaData attribute gives a description, a type name (nameof(Boolean)
 * and nameof(String) yield Boolean and String, while Integer is written as a literal), a default
 * value as a string, optional allowed values, and optionally a display flag and a subLabel such as
 * Allgemein, MapPlot or Group|ALKIS. Boolean keys spell their defaults and choices as the strings
 * True and False. The allowed values of the TableType key match the Description strings of the
 * TableType enum, including the empty string for None.
 */
using System;
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Metadatenkey für alle Tabellen
    /// </summary>
    [MetaDataEnum(nameof(TableMetaData), MetaDataTable.Table)]
    public enum TableMetaDataKey
    {
        /// <summary>
        ///     Nosync
        /// </summary>
        [MetaData("Wenn dieser Schalter TRUE ist, wird die Ebene gemäß Linkmodell ausgespielt aber beim Import nicht synchronisiert. Die ausgespielten Datensätze werden im Originalbestand nicht gesperrt.",
            nameof(Boolean), "True", new[] { "True", "False" }, subLabel: "Ausschnitt Export/Import")]
        NoSync,

        /// <summary>
        ///     Noexport
        /// </summary>
        [MetaData("Wenn dieser Schalter TRUE ist, wird die Ebene vom Export ausgeschlossen (sofern sie nicht in einem Datenmodell verlinkt ist).",
            nameof(Boolean), "True", new[] { "True", "False" }, subLabel: "Ausschnitt Export/Import")]
        NoExport,

        /// <summary>
        ///     Fachdaten-Pfad.
        /// </summary>
        [MetaData("Pfad zu verlinkten Dateien.",
            nameof(String), "Allgemein", showInUi: true)]
        Path,


        /// <summary>
        /// A Boolean key with default True whose attribute names no subLabel, unlike most keys in
        /// this enum. It has value 3 because members count from 0 in declaration order (NoSync 0,
        /// NoExport 1, Path 2), so inserting a member above it shifts the numeric value of this and
        /// every later key.
        /// </summary>
        [MetaData("ODBC-Tabelle: beim nächsten Öffnen der Gruppe werden die Spaltennamen in die Tab-Datei geschrieben.", nameof(Boolean), "True", new[] { "True", "False" })]
        IsODBC,

        /// <summary>
        /// The arguments follow the same positional order as elsewhere: description, type name,
        /// default value and allowed values, then the named subLabel. Here the default is the
        /// string False, the only choices are True and False, and the subLabel Group|ALKIS is the
        /// same one used by the ALKIS link keys in GroupMetaDataKey.
        /// </summary>
        [MetaData(
            "Überschreibt die automatische Ermittlung, ob Fluren vorhanden sind.",
            nameof(Boolean)
            , "False"
            , new[] { "True", "False" }
            , subLabel: "Group|ALKIS")]
        Flurstatus,

        /// <summary>
        /// A Boolean key with default True under the subLabel Allgemein. Its name matches the
        /// TableType.Steuertabelle member and the Steuertabelle choice of the TableType key further
        /// down, but it is a separate member of this enum with its own Boolean default.
        /// </summary>
        [MetaData(
            "Steuertabelle",
            nameof(Boolean)
            , "True"
            , new[] { "True", "False" }
            , subLabel: "Allgemein")]
        Steuertabelle,

        /// <summary>
        ///     Texte gedreht.
        /// </summary>
        [MetaData("Alle Texte werden gedreht.", nameof(Boolean), "True",
            new[] { "True", "False" }, subLabel: "MapPlot")]
        TextRotate,

        /// <summary>
        ///     Symbole gedreht.
        /// </summary>
        [MetaData("Alle Symbole werden gedreht.", nameof(Boolean)
            , "True"
            , new[] { "True", "False" }
            , subLabel: "MapPlot")]
        SymbolRotate,

        /// <summary>
        ///     Benutzer kann die Karteikarte direkt in Mapinfo ändern.
        /// </summary>
        [MetaData("Tabelle vom Benutzer editierbar schalten.", nameof(Boolean), "False"
            , new[] { "True", "False" }
            , subLabel: "Allgemein")]
        UserEdit,

        /// <summary>
        ///     StaticLabel
        /// </summary>
        [MetaData("Beschriftungsmodul (StaticLabel) aktivieren.", nameof(Boolean), "True", new[] { "True", "False" },
            subLabel: "Allgemein")]
        StaticLabel,

        /// <summary>
        ///     Dynamische Beschriftung
        /// </summary>
        [MetaData("Dynamische Beschriftung aktivieren.", nameof(Boolean), "True", new[] { "True", "False" },
            subLabel: "Allgemein")]
        DynamicLabel,

        /// <summary>
        ///     Datenabgleich bei jedem Tabellenschließen
        /// </summary>
        [MetaData("Tabellenänderungen werden sofort gespeichert.",
            nameof(Boolean), "True", new[] { "True", "False" }
            , subLabel: "Allgemein")]
        FastEdit,

        /// <summary>
        ///     Undo ausschalten (schreibt schneller)
        /// </summary>
        [MetaData("Tabellenänderungen werden schneller, können aber nicht zurück gesetzt werden",
            nameof(Boolean), "False", new[] { "True", "False" }
            , subLabel: "Allgemein")]
        Undo,

        /// <summary>
        ///     User: Map
        /// </summary>
        [MetaData("Tabelle wird bei //Neues Kartenfenster// und //Layer hinzufügen// nicht angezeigt.", nameof(Boolean), "False",
            new[] { "True", "False" }, subLabel: "Allgemein")]
        UserMap,

        /// <summary>
        ///     User: Browse
        /// </summary>
        [MetaData("Tabelle wird bei //Neues Anzeigefenster// nicht angezeigt.", nameof(Boolean), "False",
            new[] { "True", "False" }, subLabel: "Allgemein")]
        UserBrowse,

        /// <summary>
        ///     User: Close
        /// </summary>
        [MetaData("Tabelle wird bei //Relation schließen// nicht angezeigt.", nameof(Boolean), "False",
            new[] { "True", "False" }, subLabel: "Allgemein")]
        UserClose,

        /// <summary>
        ///     User: RemoveMap
        /// </summary>
        [MetaData("Ebene kann nicht aus einem Kartenfenster entfernt werden.", nameof(Boolean), "False",
            new[] { "True", "False" }, subLabel: "Allgemein")]
        UserRemoveMap,

        /// <summary>
        ///     User: DisplayMap
        /// </summary>
        [MetaData("Ebene kann in einem Kartenfenster nicht ausgeschaltet werden.", nameof(Boolean), "False",
            new[] { "True", "False" }, subLabel: "Allgemein")]
        UserDisplayMap,

        /// <summary>
        ///     Tabellen-Filter (Created/Deleted!)
        /// </summary>
        [MetaData("Zeilenfilter für die Tabelle. [Tabelle.Spalte = //Wert//...]. Syntax des Datenbanksystems benutzen", nameof(String),
            "", null, subLabel: "Allgemein")]
        Filter,

        /// <summary>
        ///     AutoKey
        /// </summary>
        [MetaData("Automatische Behandlung der Primärschlüsselspalte durch Mapinfo (Datenbank)", nameof(Boolean), "True", new[] { "True", "False" },
            subLabel: "Allgemein")]
        AutoKey,

        /// <summary>
        ///     Hauptansicht
        /// </summary>
        [MetaData(
            "Minimale und maximale Koordinatenwerte für die Gesamtansicht (Syntax: xMin;yMin;xMax;yMax)"
            , nameof(String), "", null, true, subLabel: "Allgemein")]
        ViewBounds,

        /// <summary>
        ///     Aktualisiert die Datenbanktabelle (FALSE), solange keine Sortierung definiert ist.
        /// </summary>
        [MetaData("Datenbanktabelle wird nach Speichern der Karteikarte mit dem Server abgeglichen.", nameof(Boolean), "True", new[] { "True", "False" },
            true, subLabel: "Allgemein")]
        RefreshOnSave,

        /// <summary>
        ///     MinimalZoom
        /// </summary>
        [MetaData("Minimalzoom", "Integer", "0", new string[] { }, true)]
        MinZoom,

        /// <summary>
        ///     MinimalZoomDistanceUnit
        /// </summary>
        [MetaData("Zoomeinheit", nameof(String), "m", new[] { "m", "km", "feet", "miles" }, true)]
        MinZoomDistanceUnit,

        /// <summary>
        ///     Open
        /// </summary>
        [MetaData("Automatisch in Mapinfo laden", nameof(Boolean), "False", new[] { "True", "False" }, true)]
        Open,

        /// <summary>
        ///     Linienstil
        /// </summary>
        [MetaData("Standard-Linienstil", nameof(String), "Pen(1,2,0)", new string[] { }, true)]
        Style,

        /// <summary>
        ///     Sonderfunktion für den MetadatenTabellenTyp.
        /// </summary>
        [MetaData("Tabellentyp", nameof(String), "", new[] { "", "Dokumentverwaltung", "Steuertabelle", "Styles", "Zellbibliothek" })]
        TableType,

        /// <summary>
        ///     Wert = True: Tabelle wird mit erster Gruppe geöffnet und mit der letzten Gruppe geschlossen.
        /// </summary>
        [MetaData("Der Layer kann in mehreren Gruppen enthalten sein. Er wird mit der ersten Gruppe geöffnet und mit der letzten Gruppe geschlossen.",
            nameof(Boolean), "False",
            new[] { "True", "False" }, subLabel: "Allgemein")]
        AmbiLayer
    }
}
