' Oracle variant of the database link view model: integrated security is forced off, the table
' type is reported as Oracle, and a link is validated by checking the server name and credentials,
' then running a USER_TABLES count query. Server-level connection checks throw.
Imports CynoDor.Contracts.Gis.IGis
Imports CynoDor.Contracts.Management
Imports CynoDor.Project.ManagementData
Imports CynoDor.Data.Oracle
Imports CynoDor.Extensions

Namespace DatabaseManagement.ViewModel

    Public Class DbLinkModelOracle : Inherits DbLinkModelBase

        Sub New(dbLink As IDbLinkSource)
            MyBase.New(dbLink, True)
        End Sub

        ''' <summary>
        ''' Always False, and assigned values are dropped.
        ''' </summary>
        Public Overrides Property IntegratedSecurity() As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Public Overrides ReadOnly Property DbType As TableType
            Get
                Return TableType.Oralce
            End Get
        End Property

        Protected Overrides ReadOnly Property ServerNameDescription As String
            Get
                Return "Die DataSource"
            End Get
        End Property

        ''' <summary>
        ''' Returns False without setting message when the source object is not a DatabasePath; a
        ''' failing query throws rather than returning False.
        ''' </summary>
        Public Overrides Function CheckConnection(ByRef message As String) As Boolean
            CheckServerName()
            CheckUserPassword()

            Dim db As DatabasePath = TryCast(DbLinkSource.SourceObject, DatabasePath)
            If db.IsNull Then Return False

            ' Connection prüfen  
            Dim _db = New OraDatabase(DbLinkSource.ToDbSettings())
            ' The count is discarded; the query only proves that the connection and login work.
            _db.ExecuteScalar("SELECT count(*) FROM USER_TABLES")
            message = $"Verbindung zu Data Source {ServerName.Highlight} erfolgreich."
            Return True
        End Function

        Public Overrides Function CheckServerConnection() As Boolean
            Throw New Exception("Das Erstellen von Datenbanken wird für Oracle noch nicht unterstützt")
        End Function

        Public Overrides Sub CheckProperties()
            MyBase.CheckProperties()
            ' Adds the credential check after the base property checks.
            CheckUserPassword()
        End Sub

    End Class

End Namespace
