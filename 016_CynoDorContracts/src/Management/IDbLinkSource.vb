' Describes one database connection entry: its name, server, database, credentials, schema, port,
' ODBC data source name, description, table type and client version. It also exposes metadata, an
' IsNew flag and a type string as read-only values. InitMetaData takes another IDbLinkSource as
' input, and ToDbSettings converts the entry into an IDbSettings.
Imports CynoDor.Contracts.Data

Namespace Management
    Public Interface IDbLinkSource
        ReadOnly Property SourceObject As Object
        Property Name As String
        Property ServerName As String
        Property DatabaseName As String
        Property IntegratedSecurity As Boolean
        Property UserName As String
        Property UserPassword As String
        Property Description As String
        Property Schema As String
        Property Port As String     ' ist für CynoDor-Objekte nicht notwendig, aber für die Einstellungen in Dbase
        Property Direct As Boolean
        ReadOnly Property MetaData As String
        Property OdbcClientVersion As String
        Property DbType As Gis.IGis.TableType
        Property DSN As String      ' Data Source Name for ODBC Connections
        ReadOnly Property IsNew As Boolean
        Sub InitMetaData(source As IDbLinkSource)
        Function ToDbSettings() As IDbSettings
        ReadOnly Property TypeString As String
    End Interface
End Namespace
