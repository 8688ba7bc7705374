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
			''' <summary> Table type is unknown </summary>
			Unknown = 100
			''' <summary> The names the project management (039 Entities Table/DatabasePath) gives the same types </summary>
			Tabtable = MapInfo
			MSSQL = SQLServer
			AccessDb = SQLServer
			Postgres = PostGis
			ArcInfo = PostGis
			Undefined = Unknown
		End Enum
	End Class
End Namespace
