''' <summary>
''' Lists the kinds of source a table can come from: native tables, ODBC, several file-based
''' formats, raster and grid data, tile, WMS and WFS services, and linked tables. Each member
''' carries a German display description from System.ComponentModel.
''' </summary>
Public Enum MITableType
	<ComponentModel.Description("MapInfo Tabelle")>
	NATIVE
	<ComponentModel.Description("ODBC Tabelle")>
	ODBC
	<ComponentModel.Description("Access Tabelle")>
	[ACCESS]
	<ComponentModel.Description("Excel Tabelle")>
	XLS
	<ComponentModel.Description("Shapefile")>
	SHAPEFILE
	<ComponentModel.Description("Text/CSV Tabelle")>
	ASCII
	<ComponentModel.Description("Tileservice")>
	TILESERVER
	<ComponentModel.Description("Raster")>
	RASTER
	<ComponentModel.Description("WMS")>
	WMS
	<ComponentModel.Description("WFS")>
	WFS
	<ComponentModel.Description("dBASE Tabelle")>
	DBF
	<ComponentModel.Description("Grid")>
	GRID
	<ComponentModel.Description("Works Tabelle")>
	WKS
	<ComponentModel.Description("Verknüpfte Tabelle")>
	LINKED
End Enum
