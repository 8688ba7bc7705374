using System;
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Metadatenkey für alle Gruppen
    /// </summary>
    [MetaDataEnum(nameof(GroupMetaData), MetaDataTable.Group)]
    public enum GroupMetaDataKey
    {
        /// <summary>
        ///     Verzeichnis, in das die Sicherungsdateien nach dem Import kopiert werden.
        /// </summary>
        [MetaData("Verzeichnis, in das die Sicherungsdateien nach dem Import kopiert werden.", nameof(String),
            "Protokolle", subLabel: "Ausschnitt Export/Import")]
        ProtocolPath,


        /// <summary>
        ///     Höhe über Normal-NUll.
        /// </summary>
        [MetaData("Höhe über Normalnull", nameof(String), "mNN",
            new[] { "mNN" }, subLabel: "Group|Kanal")]
        HoeheUeberNormalNull,

        /// <summary>
        ///     Externes Liegenschaftsprogramm.
        /// </summary>
        [MetaData("Externes Liegenschaftsprogramm.", nameof(String), subLabel: "Group|ALKIS")]
        LinkProgram,

        /// <summary>
        ///     Übergabedatei vom externen Liegenschaftsprogramm.
        /// </summary>
        [MetaData("Übergabedatei vom externen Liegenschaftsprogramm.", nameof(String), subLabel: "Group|ALKIS")]
        LinkInputFile,

        /// <summary>
        ///     Übergabedatei an externes Liegenschaftsprogramm.
        /// </summary>
        [MetaData("Übergabedatei an externes Liegenschaftsprogramm.", nameof(String), subLabel: "Group|ALKIS")]
        LinkOutputFile,

        /// <summary>
        ///     Im Log-Manager wird der Zugriff auf CynoDor und auf die Group protokolliert.
        /// </summary>
        [MetaData("Zugriffsprotokollierung", nameof(Boolean), "True", new[] { "True", "False" })]
        AccessLogging,

        /// <summary>
        /// Automatisches Speichern aller Tabellen (und Refresh bei Datenbanktabellen) in dieser Gruppe/Tabelle
        /// </summary>
        [MetaData("Automatisches Speichern aller Tabellen (und Refresh bei Datenbanktabellen) in dieser Gruppe/Tabelle",
            nameof(String),nameof(GroupMetaDataAutoCommitKey.Group),
            new[] { nameof(GroupMetaDataAutoCommitKey.Group), nameof(GroupMetaDataAutoCommitKey.Table) })]
        AutoCommit,
        /// <summary>
        /// Ist der Wert TRUE, dürfen keine neuen Stilvorlagen für Punkte, Linien, Beschriftungen, Polygone und Regionen gespeichert werden. Auch die bestehenden Stilvorlagen dürfen nicht geändert werden.
        /// </summary>
        [MetaData("Zum Ändern der Voreinstellungenen sind Veränderungsrechte erforderlich.", nameof(Boolean), "True",
            new[] { "True", "False" }, subLabel: "Objektgestaltung")]
        StylesModifyLock,

        /// <summary>
        ///     Hinweisfeld, Infofeld, statische Beschriftung
        /// </summary>
        [MetaData("Definiert die Beschriftungsbreite (Label) auf dem Datenerfassungsdialog.", "Integer",
            "75", subLabel: "Objektgestaltung")]
        StylesStaticWidth,

        /// <summary>
        ///     Sucheingabe
        /// </summary>
        [MetaData("Definiert die Eingabefeldbreite auf dem Datenerfassungsdialog.", "Integer",
            "110", subLabel: "Objektgestaltung")]
        StylesEditWidth,

        /// <summary>
        /// The default "VLC" and the choices come from GroupMetaDataPlayerControlKey names, so
        /// renaming a player key changes the stored strings.
        /// </summary>
        [MetaData("VideoPlayer-Modus", nameof(String), nameof(GroupMetaDataPlayerControlKey.VLC),
            new[] { nameof(GroupMetaDataPlayerControlKey.VLC), nameof(GroupMetaDataPlayerControlKey.WM) },
            subLabel: "Group|Kanal")]
        PlayerControl,

        /// <summary>
        ///     Letztes Speicherdatum der Tabelle
        /// </summary>
        [MetaData("Änderungsdatum", nameof(String))]
        LastChanged,

        /// <summary>
        ///     Map-Einstellungen
        /// </summary>
        [MetaData("OverridesGroupSetting", "XML", "", null, true)]
        OverridesGroupSetting,

        /// <summary>
        /// MapSetting
        /// </summary>
        [MetaData("MapSetting", "XML", "", null, true)]
        MapSetting,

        /// <summary>
        /// Auschnittsexport-Filter
        /// </summary>
        [MetaData("Exportfilter", "String", "", null, true)]
        ExportFilter,

        /// <summary>
        /// Reiternamen
        /// </summary>
        [MetaData("Name des Reiters", nameof(String), "Fachmodule", null, true)]
        RibbonTabName,

        /// <summary>
        /// Reiterindex im Tools-Reiter (von rechts zählend)
        /// </summary>
        [MetaData("Index im Reiter", "Integer", "0", null, true)]
        RibbonTabIndex,

        /// <summary>
        /// Suchbox
        /// </summary>
        [MetaData("Suchbox in RibbonGruppe des Fachmoduls", nameof(String), "", null, true)]
        RibbonSearchBox,

        /// <summary>
        /// CynoDor.Objektgestaltung
        /// </summary>
        [MetaData("Objektgestaltung", nameof(Boolean), "True", new[] { "True", "False" }, true)]
        DeveloperObjektgestaltung,

        /// <summary>
        /// The Developer* switches all default to "True" with True/False choices, and the fifth
        /// argument is true for each.
        /// </summary>
        [MetaData("Suche", nameof(Boolean), "True", new[] { "True", "False" }, true)]
        DeveloperSearch,

        /// <summary>
        /// Same pattern as DeveloperSearch: a Boolean defaulting to "True".
        /// </summary>
        [MetaData("Statistic", nameof(Boolean), "True", new[] { "True", "False" }, true)]
        DeveloperStatistic,

        /// <summary>
        /// Same pattern as DeveloperSearch: a Boolean defaulting to "True".
        /// </summary>
        [MetaData("Themen", nameof(Boolean), "True", new[] { "True", "False" }, true)]
        DeveloperTheme,

        /// <summary>
        /// Same pattern as DeveloperSearch: a Boolean defaulting to "True".
        /// </summary>
        [MetaData("StaticLabel", nameof(Boolean), "True", new[] { "True", "False" }, true)]
        DeveloperStaticLabel,

        /// <summary>
        /// Same pattern as DeveloperSearch: a Boolean defaulting to "True".
        /// </summary>
        [MetaData("Legende", nameof(Boolean), "True", new[] { "True", "False" }, true)]
        DeveloperLegend,

        /// <summary>
        /// Serverlibsverzeichnis, falls in mehrere Untergroupen aufgeteilt.
        /// </summary>
        [MetaData("Neues Lib-Unterverzeichnis unterhalb CynoDor\\Lib\\AppName\\", nameof(String), "", null, showInUi: false)]
        LibPath
    }
}
