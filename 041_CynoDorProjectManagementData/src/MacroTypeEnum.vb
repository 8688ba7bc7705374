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
End Enum
