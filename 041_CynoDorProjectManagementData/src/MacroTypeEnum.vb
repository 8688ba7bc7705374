''' <summary>
''' The underlying type is Short, and values run from Unknown = 0 to TextLabel = 9 in declaration
''' order, so reordering renumbers every member.
''' </summary>
Public Enum MacroTypeEnum As Short
	<ComponentModel.Description("Unbekannt")>
	Unknown
	<ComponentModel.Description("Makro")>
	Macro
	<ComponentModel.Description("Themenkarte")>
	Theme
	<ComponentModel.Description("Ansicht")>
	NamedView
	<ComponentModel.Description("MultiSQL")>
	MultiSQL
	<ComponentModel.Description("Darstellung")>
	[Style]
	<ComponentModel.Description("MultiEditor")>
	MultiEditor
	<ComponentModel.Description("Suche")>
	Search
	<ComponentModel.Description("Fenster")>
	Window
	<ComponentModel.Description("Text-Label")>
	TextLabel
	<ComponentModel.Description("Suchmaske")>
	SelectFrame
	' Names 040 (CynoDor.Project.Management.Shared) uses; the same type under its other name where one is.
	SearchData = Search
	Suche = Search
	View = NamedView
	WindowSet = Window
	Display = [Style]
	LayerStyle = [Style]
	SQL = MultiSQL
	' Names 042 (CynoDor.Project2) uses: the managers' and the ribbon's names of the types above, and the ribbon's own macro kinds.
	Themen = Theme
	Thematische_Karte = Theme
	ThemeConfig = Theme
	mThemes = Theme
	Kartenansicht = NamedView
	mView = NamedView
	Kartenmacro = Macro
	Fensteranordnung = Window
	SaveCloneWindow = Window
	mFenster = Window
	Suchen = Search
	OnlineSearch = Search
	mSuche = Search
	StyleConfig = [Style]
	MultiEditorConfig = MultiEditor
	Analysis = 30
	Report
	Sonstiges
	MergeMe
	TemplateMacro
	GroupCollection
	mass
	mLayouts
	mMapping
	mMappingTool
	mTable
	mZustand
	' Names 022 (CynoDor.AddIn) uses: a MapBasic macro, and a search in native SQL (MapBasic NativeSearch).
	Basic = Macro
	NativeSql = 50
	' Names 043 (CynoDor.ProjectX) uses: the macro kinds of its macro manager.
	Syntax = 60
	SyntaxItem
	[Static]
	StaticItem
	SetReference
	SetStyle
	ColumnComputer
	TableStructure
	Text
	Tool
	Filter
	Extended
	Extension
	Themeblock
	Reset
	Assistent
	' Names 036 (CynoDor.Management) uses.
	None = Unknown
	Undefiniert = Unknown
	StyleTable = [Style]
	SearchEditor = Search
	WindowEditor = Window
	MacroType_Window = Window
	MultiTableEdit = MultiEditor
	MultiTableSQL = MultiSQL
	MENU = SelectFrame + 1
	CELLSTYLE = SelectFrame + 2
	TOPIC = SelectFrame + 3
End Enum
