''' <summary>
''' Keys for settings of one database path; the last MetaData argument ties Direct to Oracle,
''' OdbcClientVersion to SQL Server and Port to PostGIS, while Schema names none.
''' </summary>
<MetaDataEnum("DatabasePathMetaData", MetaDataTable.DatabasePath)>
Public Enum DatabasePathMetaDataKey

	<MetaData("Datenbankverbindung ohne Oracle-Client (nicht in Mapinfo)", "Boolean", "True", New String() {"True", "False"}, False, "Oracle")>
	Direct

	<MetaData("Schemaname (abweichend vom Benutzernamen)", "String", "", New String() {}, False)>
	Schema

	<MetaData("Sql Server Native Client Version", "String", "10", New String() {"10;2008", "11;2012"}, False, "SQL Server")>
	OdbcClientVersion

	<MetaData("Port", "Integer", "5432", New String() {}, False, "PostGIS")>
	Port

End Enum
