''' <summary>
''' Names a group's metadata keys, tagged with GroupMetaData and MetaDataTable.Group. Each
''' attributed entry gives a German description, a type name, a default string, a string list, a
''' boolean flag and a category. The flag is True exactly for the entries in the Group hierarchisch
''' region. Members are numbered implicitly, so inserting one shifts every later number.
''' </summary>
<MetaDataEnum("GroupMetaData", MetaDataTable.Group)>
Public Enum GroupMetaDataKey

	''' <summary>
	''' Directory that backup files are copied into after an import; the default text is Protokolle.
	''' </summary>
	<MetaData("Verzeichnis, in das die Sicherungsdateien nach dem Import kopiert werden.", "String", "Protokolle", New String() {}, False, "Ausschnitt Export/Import")> ProtocolPath

	<MetaData("Höhe über Normalnull", "String", "mNN", New String() {"mNN"}, False, "Group|Kanal")> HoeheUeberNormalNull

	''' <summary>
	''' The three ALKIS entries name an external land registry program and the files passed from it
	''' and to it.
	''' </summary>
	<MetaData("Externes Liegenschaftsprogramm.", "String", "", New String() {}, False, "Group|ALKIS")> LinkProgram
	<MetaData("Übergabedatei vom externen Liegenschaftsprogramm.", "String", "", New String() {}, False, "Group|ALKIS")> LinkInputFile
	<MetaData("Übergabedatei an externes Liegenschaftsprogramm.", "String", "", New String() {}, False, "Group|ALKIS")> LinkOutputFile

	<MetaData("Zugriffsprotokollierung", "Boolean", "True", New String() {"True", "False"}, False)> AccessLogging

	''' <summary>
	''' Saves all tables automatically, refreshing database tables, either for the whole group or
	''' per table; the default is Group.
	''' </summary>
	<MetaData("Automatisches Speichern aller Tabellen (und Refresh bei Datenbanktabellen) in dieser Gruppe/Tabelle", "String", "Group", New String() {"Group", "Table"}, False)> AutoCommit

	<MetaData("Pfad zur VLC Bibliothek.", "String", "", New String() {}, False, "Group|Kanal")> VLCPath
	<MetaData("Player Modus", "String", "VLC", New String() {"VLC", "WMV"}, False, "Group|Kanal")> PlayerControl

	''' <summary>
	''' Gives only a description and a type, so every later argument is left out.
	''' </summary>
	<MetaData("Änderungsdatum", "String")> LastChanged

	#Region "Group hierarchisch"

	''' <summary>
	''' The hierarchical entries set the flag to True and the category to Group; the first two hold
	''' XML.
	''' </summary>
	<MetaData("OverridesGroupSetting", "XML", "", New String() {}, True, "Group")> OverridesGroupSetting
	<MetaData("MapSetting", "XML", "", New String() {}, True, "Group")> MapSetting
	<MetaData("Exportfilter", "String", "", New String() {}, True, "Group")> ExportFilter
	<MetaData("Name des Reiter", "String", "Machmodule", New String() {}, True, "Group")> RibbonTabName
	<MetaData("Index im Reiter", "Integer", "0", New String() {}, True, "Group")> RibbonTabIndex
	<MetaData("Suchbox in RibbonGruppe des Fachmoduls", "String", "", New String() {}, True, "Group")> RibbonSearchBox

	<MetaData("Objektgestaltung", "Boolean", "True", New String() {"True", "False"}, True, "Group")> DeveloperObjektgestaltung
	<MetaData("Suche", "Boolean", "True", New String() {"True", "False"}, True, "Group")> DeveloperSearch
	<MetaData("Statistic", "Boolean", "True", New String() {"True", "False"}, True, "Group")> DeveloperStatistic
	<MetaData("Themen", "Boolean", "True", New String() {"True", "False"}, True, "Group")> DeveloperTheme
	<MetaData("StaticLabel", "Boolean", "True", New String() {"True", "False"}, True, "Group")> DeveloperStaticLabel

	#End Region

	' Names 040 (CynoDor.Project.Management.Shared) uses.
	Ribbon_Tab
	' Names 042 (CynoDor.Project2) uses.
	Author
	''' <summary>
	''' These bare members have no MetaData attribute and continue the numbering. Ribbon_Tab is 21
	''' and Author 22, so Database is 23.
	''' </summary>
	Database
	Description
	LinkPath
	SearchFields
	TagesLinkApplication
	' Names 036 (CynoDor.Management) uses.
	RibbonTabText
	RibbonGroupSearch
	ExportDataFileFilter
End Enum
