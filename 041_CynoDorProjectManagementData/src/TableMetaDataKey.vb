''' <summary>
''' Names a table's metadata keys, tagged with TableMetaData and MetaDataTable.Table. Most entries
''' before the alias section carry a MetaData attribute. It gives a German description, a type name,
''' a default string, a string list, a boolean flag and a category such as Allgemein,
''' Synchronisation or MapPlot. Values are implicit, so inserting or moving a member renumbers every
''' later one.
''' </summary>
<MetaDataEnum("TableMetaData", MetaDataTable.Table)>
Public Enum TableMetaDataKey

	''' <summary>
	''' When true, the layer is exported according to the link model but not synchronised on import,
	''' and the exported records stay unlocked in the source data.
	''' </summary>
	<MetaData("Wenn dieser Schalter TRUE ist, wird die Ebene gemäß Linkmodell ausgespielt aber beim Import nicht synchronisiert. Die ausgespielten Datensätze werden im Originalbestand nicht gesperrt.", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")>
	NoSync

	''' <summary>
	''' When true, the layer is left out of the export unless a data model links it.
	''' </summary>
	<MetaData("Wenn dieser Schalter TRUE ist, wird die Ebene vom Export ausgeschlossen (sofern sie nicht in einem Datenmodell verlinkt ist).", "Boolean", "True", New String() {"True", "False"}, False, "Ausschnitt Export/Import")>
	NoExport

	<MetaData("Synchronisation einschalten.", "Boolean", "True", New String() {"True", "False"}, False, "Synchronisation")>
	Synchronisation

	<MetaData("Synchronisationstyp", "String", "", New String() {"NoSync", "ImportOnly", "Lookup"}, False, "Synchronisation")>
	SyncType ' NoSync, ImportOnly, Lookup

	<MetaData("Temporärtabelle", "Boolean", "True", New String() {"True", "False"}, False, "Synchronisation")>
	Temporary

	<MetaData("Tabellentyp", "String", "", New String() {"NachschlageTabelle"}, False, "Synchronisation")>
	TabellenTyp ' NachschlageTabelle

	<MetaData("Pfad zu verlinkten Dateien.", "String", "Allgemein")>
	Path

	''' <summary>
	''' Passes only four arguments, leaving out the flag and the category. Its description says the
	''' column names are written into the tab file the next time the group opens.
	''' </summary>
	<MetaData("ODBC-Tabelle: beim nächsten Öffnen der Gruppe werden die Spaltennamen in die Tab-Datei geschrieben.", "Boolean", "True", New String() {"True", "False"})>
	IsODBC

	''' <summary>
	''' Overrides the automatic detection of whether parcels (Fluren) exist; the default is False.
	''' </summary>
	<MetaData("Überschreibt die automatische Ermittlung, ob Fluren vorhanden sind.", "Boolean", "False", New String() {"True", "False"}, False, "Group|ALKIS")>
	Flurstatus

	<MetaData("Steuertabelle", "Boolean", "True", New String() {"True", "False"}, False, "Allgemein")>
	Steuertabelle

	<MetaData("Alle Texte werden gedreht.", "Boolean", "True", New String() {"True", "False"}, False, "MapPlot")> TextRotate
	<MetaData("Alle Symbole werden gedreht.", "Boolean", "True", New String() {"True", "False"}, False, "MapPlot")> SymbolRotate

	<MetaData("Tabelle vom Benutzer editierbar schalten.", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	UserEdit

	<MetaData("Beschriftungsmodul (StaticLabel) aktivieren.", "Boolean", "True", New String() {"True", "False"}, False, "Allgemein")>
	StaticLabel

	<MetaData("TextLabel aktivieren.", "Boolean", "True", New String() {"True", "False"}, False, "Allgemein")>
	TextLabel

	<MetaData("Tabellenänderungen werden sofort gespeichert.", "Boolean", "True", New String() {"True", "False"}, False, "Allgemein")>
	FastEdit

	''' <summary>
	''' Its description says edits become faster but can no longer be undone; the default is False.
	''' </summary>
	<MetaData("Tabellenänderungen werden schneller, können aber nicht zurück gesetzt werden", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	Undo

	''' <summary>
	''' UserMap, UserBrowse and UserClose keep the table out of new map windows and added layers,
	''' new browser windows, and closing relations; each defaults to False.
	''' </summary>
	<MetaData("Tabelle wird bei 'Neues Kartenfenster' und 'Layer hinzufügen' nicht angezeigt.", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	UserMap
	<MetaData("Tabelle wird bei 'Neues Anzeigefenster' nicht angezeigt.", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	UserBrowse
	<MetaData("Tabelle wird bei 'Relation schließen' nicht angezeigt.", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	UserClose

	<MetaData("Ebene kann nicht aus einem Kartenfenster entfernt werden.", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	UserRemoveMap

	<MetaData("Ebene kann in einem Kartenfenster nicht ausgeschaltet werden.", "Boolean", "False", New String() {"True", "False"}, False, "Allgemein")>
	UserDisplayMap

	''' <summary>
	''' A row filter written as Spalte = 'Wert'. It passes Nothing for the string list where other
	''' entries pass an empty array, so code reading that list must handle both.
	''' </summary>
	<MetaData("Zeilenfilter für die Tabelle. [Spalte = 'Wert'...]", "String", "", Nothing, False, "Allgemein")>
	Filter

	<MetaData("Automatische Behandlung der Primärschlüsselspalte durch Mapinfo (Datenbank)", "Boolean", "True", New String() {"True", "False"}, False, "Allgemein")>
	AutoKey

	''' <summary>
	''' The only entry outside the Layer region whose flag is True, like every layer entry below.
	''' </summary>
	<MetaData("Datenbanktabelle wird nach Speichern der Karteikarte mit dem Server abgeglichen.", "Boolean", "True", New String() {"True", "False"}, True, "Allgemein")>
	RefreshOnSave

	#Region "Layer"

	<MetaData("Minimalzoom", "Integer", "0", New String() {}, True)> MinZoom
	''' <summary>
	''' The unit for MinZoom: m, km, feet or miles, with m as the default.
	''' </summary>
	<MetaData("Zoomeinheit", "String", "m", New String() {"m", "km", "feet", "miles"}, True)> MinZoomDistanceUnit
	<MetaData("Automatisch in Mapinfo laden", "Boolean", "False", New String() {"True", "False"}, True)> Open
	<MetaData("Standard-Linienstil", "String", "Pen(1,2,0)", New String() {}, True)> Style

	#End Region

	' Names 040 (CynoDor.Project.Management.Shared) uses.
	AllowEdit
	''' <summary>
	''' From here on, members have no MetaData attribute. Numbering runs on from Style at 28, so
	''' AllowEdit is 29 and DisplayInMapInfo is 30.
	''' </summary>
	DisplayInMapInfo
	DustbinFunctionEnabled
	IsControlTable
	UserDisplayWindow
	UserRemoveWindow
	' 043 (ProjectX search, ShowInMap): corner radius factor of the selection shown in the map.
	CornerRadiusFactor
	' Names 036 (CynoDor.Management) uses.
	TableTitleIcon
	' Names 042 (CynoDor.Project2) uses.
	AddColumnMetaDataMI
	MainTableQueryStr
	ThemesLoadAtStartup
	ThemesOnlyPrepare
	' Name 042 (CynoDor.Project2, static labels of the ribbon) reads: the table's label definition.
	LabelMetaData
End Enum
