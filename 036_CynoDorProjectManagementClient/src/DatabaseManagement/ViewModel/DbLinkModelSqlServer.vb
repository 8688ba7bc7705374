Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management
Imports CynoDor.Data.SqlServer
Imports CynoDor.Project.Management.Shared.Serializer

Namespace DatabaseManagement.ViewModel
    ''' <summary>
    ''' SQL Server link: a management configuration entry or a database path of type SQL Server.
    ''' </summary>
    Public Class DbLinkModelSqlServer
        Inherits DbLinkModelBase

        Public Sub New(dbLink As IDbLinkSource, withDescription As Boolean)
            MyBase.New(dbLink, withDescription)
        End Sub

        Public Overrides ReadOnly Property DbType As IGis.TableType
            Get
                Return IGis.TableType.MsSql
            End Get
        End Property

        ''' <summary>
        ''' Only configuration entries carry a timeout; database paths use 15 seconds.
        ''' </summary>
        Public Property ConnectTimeout As Integer
            Get
                Dim sql = TryCast(DbLinkSource?.SourceObject, SqlServer)
                Return If(sql.IsNull, 15, sql.ConnectTimeout)
            End Get
            Set(value As Integer)
                Dim sql = TryCast(DbLinkSource?.SourceObject, SqlServer)
                If sql.IsNotNull Then sql.ConnectTimeout = value
            End Set
        End Property

        Public ReadOnly Property ConfigId As Guid
            Get
                Dim mc = TryCast(DbLinkSource?.SourceObject, ManagementConfiguration)
                Return If(mc.IsNull, Guid.Empty, mc.ConfigId)
            End Get
        End Property

        ''' <summary>
        ''' The entry as it is stored in the configuration file.
        ''' </summary>
        Public Function ToDbManagementConfiguration() As ManagementConfiguration
            Dim mc = TryCast(DbLinkSource?.SourceObject, ManagementConfiguration)
            Return New ManagementConfiguration With {.Name = Name,
                                                     .ConfigId = If(mc.IsNull, Guid.NewGuid, mc.ConfigId),
                                                     .Server = ServerName,
                                                     .Database = DatabaseName,
                                                     .IntegratedSecurity = IntegratedSecurity,
                                                     .ConnectTimeout = ConnectTimeout,
                                                     .SqlUserName = UserName,
                                                     .SqlUserPassword = UserPassword}
        End Function

        ''' <summary>
        ''' The same entry on the server's master database, to create or drop the database itself.
        ''' </summary>
        Public Function ToServerManagementConfiguration() As ManagementConfiguration
            Dim mc = ToDbManagementConfiguration()
            mc.Database = "master"
            Return mc
        End Function

        Public Overrides Function CheckConnection(ByRef message As String) As Boolean
            CheckServerName()
            CheckDatabaseName()
            If Not IntegratedSecurity Then CheckUserPassword()

            Dim db As New SqlDatabase(ToDbManagementConfiguration().ToSqlServerSettings())
            ' The count is not read; the query only proves the database can be opened.
            db.ExecuteScalar("SELECT count(*) FROM INFORMATION_SCHEMA.TABLES")
            message = $"Verbindung zur Datenbank {DatabaseName.Highlight()} erfolgreich."
            Return True
        End Function

        Public Overrides Function CheckServerConnection() As Boolean
            CheckServerName()
            If Not IntegratedSecurity Then CheckUserPassword()

            Dim db As New SqlDatabase(ToServerManagementConfiguration().ToSqlServerSettings())
            db.ExecuteScalar("SELECT @@VERSION")
            Return True
        End Function
    End Class
End Namespace
