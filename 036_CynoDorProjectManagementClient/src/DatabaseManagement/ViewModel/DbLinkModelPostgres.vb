' Adapts the shared connection view model to a PostgreSQL link. It reports a fixed PostGIS2 table
' type and never uses integrated security. CheckConnection first runs the name and credential
' checks. It then counts matching rows in pg_catalog.pg_database through a PgDatabase built from
' the link source's settings, and turns any failure into a one-sentence message. Server-level
' connection checks always end in an error for this link type.
Imports CynoDor
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared.Error

Namespace DatabaseManagement.ViewModel
    Public Class DbLinkModelPostgres
        Inherits DbLinkModelBase
        ''' <summary>
        '''     Erzeugt ein neues Verbindungsobjekt
        ''' </summary>
        ''' <param name="dbLink"></param>
        Public Sub New(dbLink As IDbLinkSource)
            MyBase.New(dbLink, True)
        End Sub

        ''' <summary>
        ''' Always reports False and the setter discards values, so the user interface cannot switch
        ''' a PostgreSQL link to integrated security.
        ''' </summary>
        Public Overrides Property IntegratedSecurity As Boolean
            Get
                Return False
            End Get
            Set(Value As Boolean)
                'Nicht implementiert
            End Set
        End Property

        Public Overrides ReadOnly Property DbType As IGis.TableType
            Get
                Return IGis.TableType.PostGIS2
            End Get
        End Property

        ''' <summary>
        '''     Beutzerdefinierte Beschreibung für das Benutzerinterface
        ''' </summary>
        ''' <value>Die Beschreibung im aktuellen Kontext</value>
        ''' <returns>Beschreibung</returns>
        Protected Overrides ReadOnly Property ServerNameDescription As String
            Get
                Return "Die Adresse"
            End Get
        End Property

        ''' <summary>
        '''     Überprüft ob eine Verbindung der DSN besteht
        ''' </summary>
        Public Overrides Function CheckConnection(ByRef message As String) As Boolean
            ' Built before the Try so the Catch can recognise the query inside error messages.
            ' Single quotes are doubled so that ab'c becomes ab''c and stays one SQL literal, and
            ' a Nothing name becomes an empty literal.
            Dim query As String = String.Format("SELECT count(*) FROM pg_catalog.pg_database WHERE datname = '{0}';", If(DatabaseName, String.Empty).Replace("'", "''"))
            Try
                CheckServerName()
                CheckDatabaseName()
                CheckUserPassword()

                Dim dsn As DatabasePath = TryCast(DbLinkSource.SourceObject, DatabasePath)

                ' The link source must hold a DatabasePath; otherwise TryCast yields Nothing and
                ' the check returns False without setting message.
                If dsn.IsNull() Then
                    Return False
                End If

                Dim db As New PgDatabase(DirectCast(DbLinkSource.ToDbSettings(), PgSettings))
                ' The count is discarded, so only the absence of an exception decides success.
                db.ExecuteScalar(query)
                message = String.Format("Verbindung zur Datenbank {0} erfolgreich.", DatabaseName.Highlight())
                Return True
            Catch ex As Exception
                Dim errorMessage As String = ex.Message
                ' Drops the last query length plus two characters, which removes the query when it
                ' ends the message after a two-character separator; e.g. a 100-character message
                ' with a 60-character query keeps its first 38 characters.
                If ex.Message.Contains(query) Then
                    errorMessage = ex.Message.Substring(0, ex.Message.Length - query.Length - 2)
                End If

                If Not errorMessage.EndsWith(".") Then
                    errorMessage = $"{errorMessage.Trim()}."
                End If

                ' A WarningException is rethrown as the same type so callers can tell warnings
                ' from errors; either way only the cleaned message is passed on.
                If TypeOf ex Is WarningException Then
                    Throw New WarningException(errorMessage)
                End If

                Throw New Exception(errorMessage)
            End Try
        End Function

        Public Overrides Function CheckServerConnection() As Boolean
            ' Always throws, so a server-level check on this link type ends in the message that
            ' creating databases is not supported.
            Throw New Exception(String.Format("Das Erstellen von Datenbanken wird für {0} noch nicht unterstützt", "PostGIS"))
        End Function

        ''' <summary>
        ''' Adds the database name and credential checks to the base checks, matching the checks
        ''' CheckConnection runs before connecting.
        ''' </summary>
        Public Overrides Sub CheckProperties()
            MyBase.CheckProperties()
            CheckDatabaseName()
            CheckUserPassword()
        End Sub
    End Class
End Namespace
