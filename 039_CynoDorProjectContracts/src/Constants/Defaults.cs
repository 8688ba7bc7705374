/*
 * Collects fixed names, Guid identifiers and numeric help ids for the built-in groups, user
 * groups, administrator account, modules and help topics, together with a default setting list for
 * each known module. The ModuleDefaults property rebuilds that list on every read. Each entry is a
 * ModuleDefault whose MetaDatas begin with a Group/RibbonTabName record, followed by any
 * module-specific records passed in. Each record is a MetaData holding a type, key, text value and
 * optional references, and bool or BoolState values are turned into text when it is built. Both
 * record classes are private, so callers reach them only through IModuleDefault and IMetaData.
 */
using System.Collections.Generic;
using CynoDor.Project.Contracts.Enums;
using CynoDor.Project.Contracts.Interfaces;

namespace CynoDor.Project.Contracts.Constants
{
    /// <summary>
    /// Every member here is static or a nested class, so no instance of Defaults is needed to read
    /// any value.
    /// </summary>
    public class Defaults
    {
        public static class Group
        {
            /// <summary>
            /// Built-in global group; Name and Alias are compile-time constants, while Id is static
            /// readonly because a Guid value cannot be declared const in C#.
            /// </summary>
            public static class Global
            {
                /// <summary>
                /// As const fields, Name and Alias are copied into each calling assembly at compile
                /// time, so a change here only reaches those assemblies after they are rebuilt.
                /// </summary>
                public const string Name = "--Global--";
                public const string Alias = "Global";

                /// <summary>
                /// Parsed once when the class is first used; the Guid constructor accepts this
                /// hyphenated string form and throws FormatException at type initialisation if it
                /// is malformed.
                /// </summary>
                public static readonly System.Guid Id = new System.Guid("0006e0a5-0000-0000-0001-000000000001");
            }
        }

        /// <summary>
        /// Default user groups, each pairing a display name with its own fixed Guid, kept separate
        /// from the group and user ids in the neighbouring classes.
        /// </summary>
        public static class UserGroup
        {
            public static class Admins
            {
                public const string Name = "Administratoren";
                /// <summary>
                /// Static readonly rather than const for the same reason as Group.Global.Id: a Guid
                /// cannot be a compile-time constant.
                /// </summary>
                public static readonly System.Guid Id = new System.Guid("0006e0a5-0000-0000-0002-000000000001");
            }

            public static class Everyone
            {
                public const string Name = "Jeder";
                public static readonly System.Guid Id = new System.Guid("0006e0a5-0000-0000-0002-000000000002");
            }
        }

        public static class User
        {
            /// <summary>
            /// Default administrator account; Name is const and compiled into callers, while
            /// Password and Id are static readonly and are read from this assembly at run time.
            /// </summary>
            public static class Admin
            {
                public const string Name = "Administrator";
                public static readonly string Password = "ADMIN_PASSWORD_PLACEHOLDER";

                /// <summary>
                /// Distinct from the Admins group id, so the account and the group it may belong to
                /// are separate records.
                /// </summary>
                public static readonly System.Guid Id = new System.Guid("0006e0a5-0000-0000-0003-000000000001");
            }
        }

        /// <summary>
        /// Enthält Namen der Module
        /// </summary>
        public static class Modules
        {
            /// <summary>
            /// ALKIS Modul
            /// </summary>
            public static class Alkis
            {
                /// <summary>
                /// Default Name des Moduls
                /// </summary>
                public const string Name = "ALKIS";

                /// <summary>
                /// Enthält Namen der Default-Tables
                /// </summary>
                public class Tables
                {
                    /// <summary> Namen des Flurstück-Tables </summary>
                    public class Flurstücke
                    {
                        /// <summary>
                        /// The same text appears as a literal table reference in the ALKIS column
                        /// records of ModuleDefaults; the compiler does not tie the two together,
                        /// so a rename has to be made in both places.
                        /// </summary>
                        public const string Name = "Flurstücke";
                    }

                    /// <summary> Namen des Gebäude-Tables </summary>
                    public class Gebäude
                    {
                        /// <summary>
                        /// Also written as a literal table reference in the ALKIS column records of
                        /// ModuleDefaults, so both spellings must stay identical.
                        /// </summary>
                        public const string Name = "Gebäude";
                    }
                }

                /// <summary>
                /// Enthält Namen der Default-Windowsets
                /// </summary>
                public class Searches
                {
                    /// <summary>
                    /// Name des Suchfilters Flurstück
                    /// </summary>
                    public const string Flurstück = "Suche Flurstück";
                    
                    /// <summary>
                    /// Name des Suchfilters Personen
                    /// </summary>
                    public const string Personen = "Suche Personen";

                    /// <summary>
                    /// Name des Suchfilters Adresse
                    /// </summary>
                    public const string Adresse = "Suche Adresse";

                    /// <summary>
                    /// Name des Suchfilters Kombiniert
                    /// </summary>
                    public const string Kombiniert = "Suche kombiniert";

                    /// <summary>
                    /// Name des Suchfilters Tatsächliche Nutzung
                    /// </summary>
                    public const string TatsächlicheNutzung = "Suche Tatsächliche Nutzung";

                    /// <summary>
                    /// Name des Suchfilters Buchungsblatt
                    /// </summary>
                    public const string Buchungsblatt = "Suche Buchungsblatt";

                    /// <summary>
                    /// Name des Suchfilters Angrenzende Flurstücke
                    /// </summary>
                    public const string AngrenzendeFlurstücke = "Suche Angrenzende Flurstücke";
                }
            }

            /// <summary>
            /// Kanal Modul
            /// </summary>
            public static class Kanal
            {
                /// <summary>
                /// Same text as the name and help arguments of the Kanal entry in ModuleDefaults
                /// and as Help.Kanal.HelpConfig, each written out separately rather than taken from
                /// this constant.
                /// </summary>
                public const string Name = "Kanal";
            }

            /// <summary>
            /// KanalX Modul
            /// </summary>
            public static class KanalX
            {
                /// <summary>
                /// Same text as the name and help arguments of the KanalX entry in ModuleDefaults
                /// and as Help.KanalX.HelpConfig, each written out separately.
                /// </summary>
                public const string Name = "KanalX";
            }

            /// <summary>
            /// Objektgestaltung Modul
            /// </summary>
            public static class Objektgestaltung
            {
                /// <summary>
                /// Matches the name of the Objektgestaltung entry in ModuleDefaults, which is the
                /// only entry that sets DeveloperObjektgestaltung to TrueLocked; the others use
                /// FalseLocked or False.
                /// </summary>
                public const string Name = "Objektgestaltung";
            }
        }

        /// <summary>
        /// Expression-bodied, so each read allocates a new list with new entries, and changes a
        /// caller makes to it or to any MetaDatas list are gone on the next read. Two-argument
        /// entries get a null Help, three-argument ones such as Wasser set Help but add no records.
        /// Column records carry Search, SearchResult or FileCard as key, a comma-separated column
        /// list as value and the table as reference: the first ALKIS column record gives Type
        /// "Column", Key "Search", Value "Gemarkung,Flur,Flurstück,Lagebezeichnung,Fläche", Ref
        /// "Flurstücke", Ref2 null.
        /// </summary>
        public static List<IModuleDefault> ModuleDefaults =>
            new List<IModuleDefault>()
            {
                //Module
                new ModuleDefault("ALKIS", "ALKIS", "", new List<IMetaData>()
                {
                    // group metadata
                    new MetaData("Group", "DeveloperObjektgestaltung", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperSearch", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperStatistic", BoolState.FalseLocked),

                    // column metadata
                    new MetaData("Column", "Search", "Gemarkung,Flur,Flurstück,Lagebezeichnung,Fläche", "Flurstücke"),
                    new MetaData("Column", "SearchResult", "Gemarkung,Flur,Flurstück,Lagebezeichnung,Fläche", "Flurstücke"),
                    new MetaData("Column", "FileCard", "%%All%%,GemarkungID,VertreterID,index1", "Flurstücke"),
                    new MetaData("Column", "Search", "Bezeichnung, Klasse,Funktion", "Gebäude"),
                    new MetaData("Column", "SearchResult", "Bezeichnung, Klasse,Funktion", "Gebäude"),
                    new MetaData("Column", "FileCard", "%%All%%", "Gebäude"),
                }),
                // Umwelt
                new ModuleDefault("Altlasten", "Umwelt"),
                new ModuleDefault("Baum", "Umwelt"),
                new ModuleDefault("Denkmal", "Umwelt"),
                new ModuleDefault("Grün", "Umwelt"),
                new ModuleDefault("Ökokonto", "Umwelt"),
                new ModuleDefault("Sammelstellen", "Umwelt"),
                new ModuleDefault("Schutzgebiete", "Umwelt"),
                new ModuleDefault("Versiegelung", "Umwelt", "", new List<IMetaData>()
                {
                    // column metadata
                    new MetaData("Column", "Search", "Gemarkung,Lagebezeichnung,Name,Wiedervorlage", "Versiegelung_Grundstücke"),
                    new MetaData("Column", "SearchResult", "Gemarkung,Lagebezeichnung,Name,Wiedervorlage", "Versiegelung_Grundstücke"),
                    new MetaData("Column", "FileCard", "%%All%%", "Versiegelung_Grundstücke"),
                    new MetaData("Column", "Search", "IndexInt,Befestigungsart,Fläche", "Versiegelungsflächen"),
                    new MetaData("Column", "SearchResult", "IndexInt,Befestigungsart,Fläche,Bemerkung", "Versiegelungsflächen"),
                    new MetaData("Column", "FileCard", "%%All%%", "Versiegelungsflächen"),
                }),

                // Tiefbau
                new ModuleDefault("Gas", "Tiefbau"),
                new ModuleDefault("Graben", "Tiefbau"),
                new ModuleDefault("Hausanschluss", "Tiefbau"),
                new ModuleDefault("Kanal", "Tiefbau", "Kanal", new List<IMetaData>()
                {
                    // group metadata
                    new MetaData("Group", "DeveloperObjektgestaltung", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperSearch", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperStatistic", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperLegend", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperTheme", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperStaticLabel", BoolState.FalseLocked),
                }),
                new ModuleDefault("KanalX", "Tiefbau", "KanalX",
                    new List<IMetaData>()
                    {
                        new MetaData("Group", "DeveloperStatistic", BoolState.FalseLocked),
                        new MetaData("Group", "DeveloperTheme", BoolState.FalseLocked),
                        new MetaData("Column", "Search", "Objektbezeichnung,Entwässerungsart,Straßenname", "Schacht"),
                        new MetaData("Column", "SearchResult", "Objektbezeichnung,Entwässerungsart,Straßenname", "Schacht"),
                        new MetaData("Column", "FileCard", "Objektbezeichnung,Entwässerungsart,Straßenname", "Schacht"),
                        new MetaData("Column", "Search", "Objektbezeichnung,Entwässerungsart,Straßenname,Material,Profilbreite", "Haltung"),
                        new MetaData("Column", "SearchResult", "Objektbezeichnung,Entwässerungsart,Straßenname,Material,Profilbreite,Länge", "Haltung"),
                        new MetaData("Column", "FileCard", "Objektbezeichnung,Entwässerungsart,Straßenname,Material,Profilbreite,Länge", "Haltung"),
                    }),
                new ModuleDefault("Strom", "Tiefbau"),
                new ModuleDefault("Wasser", "Tiefbau", "Wasser"),
                new ModuleDefault("Wasserleitung", "Tiefbau"),

                // Liegenschaften
                new ModuleDefault("Bauantrag_HBO", "Liegenschaften"),
                new ModuleDefault("Gebäudemanagement", "Gebäude"),
                new ModuleDefault("Kabelverteiler", "Verkehr"),
                new ModuleDefault("Wohnungsbau", "Gebäude"),
                new ModuleDefault("Golfplatz", "Golf"),

                new ModuleDefault("Anlagevermögen", "Liegenschaften"),
                new ModuleDefault("Bauantrag", "Liegenschaften"),
                new ModuleDefault("B_Antrag", "Liegenschaften"),
                new ModuleDefault("Grundstücksakte", "Liegenschaften"),
                new ModuleDefault("Jagd", "Liegenschaften"),
                new ModuleDefault("Kaufpreissammlung", "Liegenschaften"),
                new ModuleDefault("Pachtflächen", "Liegenschaften"),
                new ModuleDefault("Richtwertzonen", "Liegenschaften"),
                new ModuleDefault("Wiederkehrende_Beiträge", "Liegenschaften"),

                // Planung
                new ModuleDefault("Baulücken", "Planung"),
                new ModuleDefault("Bebauungsplan", "Planung", "Bebauungsplan", new List<IMetaData>()
                {
                    // group metadata
                    new MetaData("Group", "DeveloperStatistic", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperTheme", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperStaticLabel", BoolState.FalseLocked),

                    // column metadata
                    new MetaData("Column", "Search", "Gruppe,Nutzung,Kürzel", "Bplan_Flächen"),
                    new MetaData("Column", "SearchResult", "Gruppe,Nutzung,Kürzel", "Bplan_Flächen"),
                    new MetaData("Column", "FileCard", "Gruppe,Nutzung,Kürzel,Geschosse,GRZ,GFZ,Bauweise,Dachform", "Bplan_Flächen"),

                    new MetaData("Column", "Search", "Bplan,BPLan_Nr", "Bplan_Geltungsbereich"),
                    new MetaData("Column", "SearchResult", "Bplan,BPLan_Nr", "Bplan_Geltungsbereich"),
                    new MetaData("Column", "FileCard", "%%All%%,leer,Style,SyncID", "Bplan_Geltungsbereich"),
                }),
                new ModuleDefault("Flächenmanagement", "Planung"),
                new ModuleDefault("Flächennutzung", "Planung"),
                new ModuleDefault("Planverwaltung", "Planung"),

                //Straßenkataster
                new ModuleDefault("Brücken", "Verkehr"),
                new ModuleDefault("Leuchtstellen", "Verkehr"),
                new ModuleDefault("Straßenkataster", "Verkehr"),
                new ModuleDefault("Verkehrszeichen", "Verkehr", "Verkehrszeichen", new List<IMetaData>()
                {
                    // group metadata
                    new MetaData("Group", "DeveloperObjektgestaltung", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperStatistic", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperLegend", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperTheme", BoolState.FalseLocked),
                    new MetaData("Group", "DeveloperStaticLabel", BoolState.FalseLocked),

                    //Verkehrszeichen
                    new MetaData("Column", "Search", "MastID,Pfosten_Ortslage,Pfosten_Straßenname", "VerkehrszeichenMast"),
                    new MetaData("Column", "SearchResult", "MastID,Pfosten_Ortslage,Pfosten_Straßenname", "VerkehrszeichenMast"),
                    new MetaData("Column", "FileCard", "MastID,Pfosten_Ortslage,Pfosten_Straßenname", "VerkehrszeichenMast"),

                    new MetaData("Column", "Search", "KatalogNr,Gruppe,Bezeichnung", "Verkehrszeichen1"),
                    new MetaData("Column", "SearchResult", "KatalogNr,Gruppe,Bezeichnung", "Verkehrszeichen1"),
                    new MetaData("Column", "FileCard", "KatalogNr,Gruppe,Bezeichnung", "Verkehrszeichen1"),
                }),

                // Sonstige
                new ModuleDefault("Spielplatz", "Spielplatz"),

                // Gebäude
                new ModuleDefault("Facilitymanagement", "Gebäude"),
                new ModuleDefault("Gebäudemanagement", "Gebäude"),
                new ModuleDefault("Gebäudeverwaltung", "Gebäude"),

                // Friedhof
                new ModuleDefault("Friedhof", "Friedhof", "Friedhof"),
                new ModuleDefault("FriedhofX", "Friedhof", "Friedhof", new List<IMetaData>()
                {
                    //group metadata
                    new MetaData("Group", "DeveloperObjektgestaltung", BoolState.False),
                }),


                // Objektgestaltung
                new ModuleDefault("Objektgestaltung", "",  "", new List<IMetaData>()
                {
                    // group metadata
                    new MetaData("Group", "DeveloperObjektgestaltung", BoolState.TrueLocked),
                }),
            };

        /// <summary>
        /// Names for group collections, kept apart from the Group class above.
        /// </summary>
        public static class GroupCollection
        {
            public static class Global
            {
                /// <summary>
                /// A different value from Group.Global.Name, so the default collection and the
                /// global group are not matched by name.
                /// </summary>
                public const string Name = "Standard";
            }
        }

        /// <summary>
        /// Help Messages einzel
        /// </summary>
        public static class Help
        {
            /// <summary>
            /// Each help class pairs a HelpConfig string with numeric ids. The numbers repeat
            /// across classes, for example 116 for KanalX.Video and Project.Assistant, and 1002 for
            /// Management.User and MapAndReport.Help, so a number is only unique together with its
            /// class.
            /// </summary>
            public static class Kanal
            {
                public const string HelpConfig = "Kanal";
                public const int Video = 60009;
            }

            public static class KanalX
            {
                public const string HelpConfig = "KanalX";
                /// <summary>
                /// Shares its value with Project.Assistant; the two are told apart only by their
                /// HelpConfig strings.
                /// </summary>
                public const int Video = 116;
            }

            /// <summary>
            /// Ids for the management area; About uses 0, outside the 1001 to 1014 range used by
            /// the other members.
            /// </summary>
            public static class Management
            {
                public const string HelpConfig = "Management";
                public const int Group = 1001;
                public const int User = 1002;
                public const int Path = 1003;
                public const int UserInterface = 1004;
                public const int Options = 1005;
                public const int Table = 1006;
                public const int License = 1007;
                public const int ImExport = 1009;
                public const int Update = 1010;
                public const int CollectionArchive = 1011;
                public const int Assistant = 1012;
                public const int ConfigEditor = 1013;
                public const int Support = 1014;
                public const int About = 0;
            }

            public static class MapAndReport
            {
                public const string HelpConfig = "MapAndReport";
                /// <summary>
                /// Shares its number with Management.User, so lookups must use MapAndReport's own
                /// HelpConfig.
                /// </summary>
                public const int Help = 1002;
            }

            /// <summary>
            /// Ids are grouped by feature rather than sorted, and span several ranges from 101 up
            /// to 90010, so a new id has to be checked against all members rather than just its
            /// neighbours.
            /// </summary>
            public static class Project
            {
                public const string HelpConfig = "Project";
                public const int GroupChooser = 101;
                public const int GroupCollection = 102;
                public const int GroupCollectionSaveAs = 106;
                public const int WindowSet = 114;
                public const int MultiEditor = 115;
                public const int Assistant = 116;
                public const int FileCardPicker = 119;
                public const int DynamicLabel = 219;
                public const int Theme = 122;
                public const int Editor = 209;
                public const int Alkis = 210;
                public const int AlkisSearch = 211;
                public const int AlkisSettings = 213;
                public const int AlkisStatistik = 214;
                public const int AlkisDatenstand = 215;
                public const int AlkisImExport = 216;
                public const int AlkisSearchDb = 218;
                public const int StaticLabel = 50010;
                public const int Objektgestaltung = 90010;
                public const int NamedView = 125;
                public const int Search = 128;
                public const int Statistics = 129;
                public const int Legend = 130;
                public const int Style = 156;
                public const int Macro = 157;
                public const int ThemeDialog = 158;
                public const int DocumentDialog = 159;
                public const int SearchDb = 160;
                public const int Select = 168;
                public const int View = 169;
                public const int UnselectInvert = 170;
                /// <summary>
                /// FileCard (999) and MultiEditorFileCard (20025) are separate ids even though both
                /// relate to file cards.
                /// </summary>
                public const int FileCard = 999;
                public const int ConflictManagement = 20002;
                public const int TileServiceWindow = 20013;
                public const int DatabaseSettings = 20020;
                public const int MultiEditorFileCard = 20025;
                public const int Login = 20042;
                public const int ExcelExport = 20063;
                public const int LicenseInfo = 20077;
            }
        }

        /// <summary>
        /// Private to Defaults, so instances exist only where this class builds them, as in
        /// ModuleDefaults; callers see them as IModuleDefault.
        /// </summary>
        private class ModuleDefault : IModuleDefault
        {
            #region public: attributes

            public string Name { get; }
            public string Help { get; }
            /// <summary>
            /// Initialised inline so both constructors can add records straight away; the property
            /// has no setter, but the list itself stays mutable.
            /// </summary>
            public List<IMetaData> MetaDatas { get; } = new List<IMetaData>();

            #endregion

            /// <summary>
            /// The optional help defaults to null. The ribbon tab is stored only as a metadata
            /// record, with no separate property of its own.
            /// </summary>
            public ModuleDefault(string name, string ribbonTab, string help = null)
            {
                Name = name;
                Help = help;
                // Added before anything else, so the RibbonTabName record is always the first
                // entry in MetaDatas for every module.
                MetaDatas.Add(new Defaults.MetaData("Group", "RibbonTabName", ribbonTab));
            }

            /// <summary>
            /// Here help has no default, so any caller that passes extra records must also give a
            /// help value.
            /// </summary>
            public ModuleDefault(string name, string ribbonTab, string help, IEnumerable<IMetaData> metaDatas)
            {
                Name = name;
                Help = help;
                MetaDatas.Add(new Defaults.MetaData("Group", "RibbonTabName", ribbonTab));
                // Appends the records after the ribbon tab record, in the given order;
                // List.AddRange throws ArgumentNullException if metaDatas is null.
                MetaDatas.AddRange(metaDatas);
            }
        }

        /// <summary>
        /// Read-only setting record: every property is get-only and is assigned only by one of the
        /// three constructors.
        /// </summary>
        private class MetaData : IMetaData
        {
            #region public: attributes

            public string Type { get; }
            /// <summary>
            /// For Column records this names the table the column list belongs to; the Group
            /// records in ModuleDefaults pass no reference and leave it null.
            /// </summary>
            public string Ref { get; }
            public string Ref2 { get; }
            public string Key { get; }
            /// <summary>
            /// Always stored as text; the constructor overloads convert bool and BoolState inputs
            /// before assignment.
            /// </summary>
            public string Value { get; }

            #endregion

            /// <summary>
            /// Used for Column records and for the RibbonTabName record, whose values are already
            /// text.
            /// </summary>
            public MetaData(string type, string key, string value, string reference = null, string reference2 = null)
            {
                Type = type;
                Key = key;
                Value = value;
                Ref = reference;
                Ref2 = reference2;
            }

            public MetaData(string type, string key, bool value, string reference = null, string reference2 = null)
            {
                Type = type;
                Key = key;
                // bool.ToString yields "True" or "False", so the stored value is capitalised.
                Value = value.ToString();
                Ref = reference;
                Ref2 = reference2;
            }

            /// <summary>
            /// Chosen for BoolState arguments instead of the string overload, because C# overload
            /// resolution picks the exact parameter type.
            /// </summary>
            public MetaData(string type, string key, BoolState value, string reference = null, string reference2 = null)
            {
                Type = type;
                Key = key;
                // Enum ToString yields the member name, so BoolState.FalseLocked is stored as
                // "FalseLocked"; renaming an enum member changes the stored text.
                Value = value.ToString();
                Ref = reference;
                Ref2 = reference2;
            }
        }
    }
}
