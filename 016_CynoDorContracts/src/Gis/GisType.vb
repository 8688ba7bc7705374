Option Explicit On
Option Strict On

Imports System.CLSCompliant

Namespace Gis
	''' <summary> Contains IGis enums </summary>
	''' <version>2.00.001</version>
	''' <datecreated>2013-08-02</datecreated>
	''' <dateupdated>2013-08-02</dateupdated>
	<CLSCompliant(True)>
	Public Class IGis

		''' <summary> Determines the used GIS-Type </summary>
		''' <version>2.00.001</version>
		''' <datecreated>2013-08-02</datecreated>
		''' <dateupdated>2013-08-02</dateupdated>
		Public Enum GisType As Byte
			''' <summary> Not specified GIS-Type </summary>
			Unknown
			''' <summary> Use only MapInfo </summary>
			MapInfo
			''' <summary> Use only SQLServer </summary>
			SQLServer
			''' <summary> Mix MapInfo and SQLServer </summary>
			MapInfoMix
			''' <summary> Use only Oracle </summary>
			Oracle
			''' <summary> Use only PostGis (PostgreSql) </summary>
			PostGis
			''' <summary> Use only SQLite </summary>
			SQLite
		    ' Names the GIS layer (031/032) uses
		    Mi = MapInfo
		    MixDataGis = MapInfoMix
			' Names the record card (025, the newer Developer generation) uses
			Mix = MapInfoMix
			Gds = 7
			Projekte = 8
		End Enum

		''' <summary> Defines GisProjection </summary>
		''' <version>2.00.001</version>
		''' <datecreated>2013-08-02</datecreated>
		''' <dateupdated>2013-08-02</dateupdated>
		Public Enum GisProjection As Byte
			''' <summary> Erstezt 0 </summary>
			NichtWeltMeter = 0
			''' <summary> Erstezt 1 </summary>
			Gk1
			''' <summary> Erstezt 2 </summary>
			Gk2
			''' <summary> Erstezt 3 </summary>
			Gk3
			''' <summary> Erstezt 4 </summary>
			Gk4
		    ' Names the GIS layer (031/032) uses
		    Keine = NichtWeltMeter
		    Gauss_Krüger_D_r_zone3 = Gk1
		    Gauss_Krüger_D_r_zone4 = Gk2
		    Gauss_Krüger_D_r_zone5 = Gk3
		    Gauss_Krüger_D_r_zone6 = Gk4
		End Enum

		''' <summary> Determines the type of a Table </summary>
		Public Enum TableType
			''' <summary> Normal table loaded in MapInfo </summary>
			MapInfo
			''' <summary> Normal table in SQL-Server </summary>
			SQLServer
			''' <summary> Normal table in Oracle </summary>
			Oracle
			''' <summary> Normal table in PostGIS (PostgreSql) </summary>
			PostGis
			''' <summary> Normal table in SQLite </summary>
			SQLite
			''' <summary> The names 041 (DatabasePath, ColumnInfo) uses: Sql for SQL Server, Task for task tables </summary>
			Sql = SQLServer
			Task = 110
			''' <summary> Table type is unknown </summary>
			Unknown = 100
		    ' Names the GIS layer (031/032) uses; a provider's tables report its own (SQL Server Base, Oracle DbTable, PostGIS BasisTable)
		    Mi = MapInfo
		    PostgreSql = PostGis
		    Native_Tab = MapInfo
		    Db = 101
		    DbTable = Oracle
		    Base = SQLServer
		    BasisTable = PostGis
		    View = 103
		    IImportExport = 104
			''' <summary> The names the project management (039 Entities Table/DatabasePath) gives the same types </summary>
			Tabtable = MapInfo
			MSSQL = SQLServer
			AccessDb = SQLServer
			Postgres = PostGis
			ArcInfo = PostGis
			Undefined = Unknown
			''' <summary> The names 040 (ManagementDataExtensions, StyleBL, GroupInitBL) uses: file tables, shape files </summary>
			Native = MapInfo
			File = MapInfo
			ESRIShape = 105
			' Names 036 (CynoDor.Management's database links) uses.
			PostGre = PostGis
			PostGIS2 = PostGis
			Oralce = Oracle
			OracleSpatial = Oracle
			' Names 036's path management uses for a new database path.
			None = Unknown
			Database = Db
			' Name 042 (CynoDor.Project2) uses for a MapInfo .TAB file.
			MITAB = MapInfo
			' Names the record card (025, the newer Developer generation) uses
			MiTable = MapInfo
			MapInfoTable = MapInfo
			MsTable = SQLServer
			OraTable = Oracle
			PgTable = PostGis
			Table = 106
			Temp = 107
			Gis = 108
			' NOKIS names the file (MapInfo) table; GeoConsult To GIS4W spans the database tables
			NOKIS = MapInfo
			GIS4W = SQLite
			GeoConsult = SQLServer
		End Enum
	End Class
End Namespace
