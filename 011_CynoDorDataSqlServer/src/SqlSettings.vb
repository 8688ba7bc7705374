Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data

''' <summary>
''' Server, database and login are fixed at construction. The protected constructor seeds
''' AdditionalParameters with dsn, unicode and multipleactiveresultsets.
''' </summary>
Public Class SqlSettings
  Inherits Object
  Implements IDbSettings
  Private ReadOnly _server As String
  Public ReadOnly Property Server As String Implements IDbSettings.Server
    Get
      ' Returning "" keeps GetHashCode and the connection string builder from ever seeing Nothing.
      If _server.IsNull() Then Return ""
      Return _server
    End Get
  End Property
  Private ReadOnly _database As String
  Public ReadOnly Property Database As String Implements IDbSettings.Database
    Get
      If _database.IsNull() Then Return ""
      Return _database
    End Get
  End Property
  Public ReadOnly Property UserName As String Implements IDbSettings.UserName
  Public ReadOnly Property Password As String Implements IDbSettings.Password
  Public Property Dsn As String
    Get
      Return Me.GetParameter("dsn")
    End Get
    Private Set(value As String)
      Me.SetParameter("dsn", value)
    End Set
  End Property
  Public Property Unicode As Boolean
    Get
      Return Me.GetParameter("unicode").ConvertTo(True)
    End Get
    Set(value As Boolean)
      Me.SetParameter("unicode", value.ToString())
    End Set
  End Property
  Public Property MultipleActiveResultSets As Boolean
    Get
      Return Me.GetParameter("multipleactiveresultsets").ConvertTo(True)
    End Get
    Set(value As Boolean)
      Me.SetParameter("multipleactiveresultsets", value.ToString())
    End Set
  End Property
  Public Property ConnectionTimeout As Integer
    Get
      Return Me.GetParameter("connectiontimeout").ConvertTo(15)
    End Get
    Set(value As Integer)
      Me.SetParameter("connectiontimeout", value.ToString())
    End Set
  End Property
  Public Property TypeSystemVersion As String
    Get
      Return Me.GetParameter("typesystemversion")
    End Get
    Set(value As String)
      Me.SetParameter("typesystemversion", value)
    End Set
  End Property
  Public Property OdbcClientVersion As Integer
    Get
      Return Me.GetParameter("odbcclientversion").ConvertTo(0)
    End Get
    Set(value As Integer)
      Me.SetParameter("odbcclientversion", value.ToString())
    End Set
  End Property

  ''' <summary>
  ''' With withDb False no InitialCatalog is set, so the connection opens the login's default
  ''' database. When IntegratedSecurity is False, UserName and Password must not be Nothing, because
  ''' SqlConnectionStringBuilder rejects Nothing.
  ''' </summary>
  Private ReadOnly Property GetConnString(withDb As Boolean) As String
    Get
      Dim sqlBuilder = New SqlConnectionStringBuilder()
      If IntegratedSecurity Then
        sqlBuilder.IntegratedSecurity = True
      Else
        sqlBuilder.UserID = UserName
        sqlBuilder.Password = Password
      End If
      sqlBuilder.DataSource = Server
      If withDb Then
        sqlBuilder.InitialCatalog = Database
      End If
      sqlBuilder.ConnectTimeout = ConnectionTimeout

      sqlBuilder.MultipleActiveResultSets = MultipleActiveResultSets
      If TypeSystemVersion.IsNotEmpty() Then
        sqlBuilder.TypeSystemVersion = TypeSystemVersion
      End If

      Return sqlBuilder.ConnectionString
    End Get
  End Property
  Public ReadOnly Property SqlConnection As SqlConnection
    Get
      ' Each read returns a new, unopened SqlConnection, which the caller owns and must dispose.
      Return New SqlConnection(GetConnString(True))
    End Get
  End Property
  Public ReadOnly Property SqlServerConnection As SqlConnection
    Get
      Return New SqlConnection(GetConnString(False))
    End Get
  End Property

  Public ReadOnly Property IntegratedSecurity As Boolean Implements IDbSettings.IntegratedSecurity
  ''' <summary>
  ''' Gets the additional specific connetionstring parameters like issued by the dbproviders OdbcConnectionFactory.
  ''' </summary>
  ''' <value>The list of additional parameters.</value>
  Public ReadOnly Property AdditionalParameters As List(Of IDbSettings.DbParameter) Implements IDbSettings.AdditionalParameters
  ''' <summary>
  ''' AutoId comes from GetHashCode, so equal settings share an id, but different settings can
  ''' collide.
  ''' </summary>
  Public ReadOnly Property AutoId As Integer Implements IDbSettings.AutoId
    Get
      Return GetHashCode()
    End Get
  End Property
  ''' <summary>
  ''' Only the seven values below feed the hash. Settings that differ only in Unicode,
  ''' MultipleActiveResultSets, ConnectionTimeout or TypeSystemVersion hash alike.
  ''' </summary>
  Public Overrides Function GetHashCode() As Integer
    Dim hashC As New HashCodeNoOverflow() With {.Int32 = 17}

    ' Each step computes in Long and keeps only the low 32 bits through Int32, so the value wraps
    ' where a checked Integer multiply could raise OverflowException. The first step is 17 * 23 =
    ' 391 plus the Server hash. The Long product cannot overflow, because any Int32 times 23 stays
    ' far inside Long range.
    hashC.Int64 = hashC.Int32 * 23L + Server.GetHashCode()
    hashC.Int64 = hashC.Int32 * 23L + If(UserName, "").GetHashCode()
    hashC.Int64 = hashC.Int32 * 23L + If(Password, "").GetHashCode()
    hashC.Int64 = hashC.Int32 * 23L + Database.GetHashCode()
    hashC.Int64 = hashC.Int32 * 23L + IntegratedSecurity.GetHashCode()
    hashC.Int64 = hashC.Int32 * 23L + OdbcClientVersion.GetHashCode()
    hashC.Int64 = hashC.Int32 * 23L + Dsn.GetHashCode()

    Return Math.Abs(hashC.Int32)
  End Function

  ''' <summary>
  ''' The public constructors chain to this one. Server and Database stay Nothing here and read back
  ''' as "".
  ''' </summary>
  Protected Sub New()
    _AdditionalParameters = New List(Of IDbSettings.DbParameter) From {
      New IDbSettings.DbParameter("dsn", ""),
      New IDbSettings.DbParameter("unicode", True.ToString()),
      New IDbSettings.DbParameter("multipleactiveresultsets", True.ToString())
    }
  End Sub
  ''' <summary>
  ''' Instanciales an object of the <see cref="SqlSettings"/> class with the given parameters.
  ''' </summary>
  ''' <param name="server">The name or network address of the instance of SQL Server to connect.</param>
  ''' <param name="database">The database name.</param>
  ''' <remarks> Integrated Security is set to <see cref="True"/>. </remarks>
  Public Sub New(ByVal server As String, ByVal database As String)
    Me.New()
    _server = server
    _database = database
    ' This overload always uses integrated security, and UserName and Password stay Nothing.
    _IntegratedSecurity = True
  End Sub
  ''' <summary>
  ''' Instanciales an object of the <see cref="SqlSettings"/> class with the given parameters.
  ''' </summary>
  ''' <param name="server">The name or network address of the instance of SQL Server to connect.</param>
  ''' <param name="database">The database name.</param>
  ''' <param name="sqlserverUser">The login account.</param>
  ''' <param name="sqlserverPassword">The password for the login account.</param>
  ''' <remarks> Integrated Security is set to <c>True</c> when <paramref name="sqlserverUser"/> is empty, otherwise to <c>False</c>. </remarks>
  Public Sub New(ByVal server As String, ByVal database As String, ByVal sqlserverUser As String, ByVal sqlserverPassword As String)
    Me.New()
    _server = server
    _database = database
    ' A user name that counts as empty switches to integrated security. The password is kept but
    ' does not reach the connection string.
    _IntegratedSecurity = sqlserverUser.IsEmpty()
    _UserName = sqlserverUser
    _Password = sqlserverPassword
  End Sub
  ''' <summary>
  ''' Instanciales an object of the <see cref="SqlSettings"/> class with the given parameters.
  ''' </summary>
  ''' <param name="server">The name or network address of the instance of SQL Server to connect.</param>
  ''' <param name="database">The database name.</param>
  ''' <param name="sqlserverUser">The login account.</param>
  ''' <param name="sqlserverPassword">The password for the login account.</param>
  ''' <param name="dsn">The name of the datasource used to connect. </param>
  ''' <remarks> Integrated Security is set to <c>True</c> when <paramref name="sqlserverUser"/> is empty, otherwise to <c>False</c>. </remarks>
  Public Sub New(ByVal server As String, ByVal database As String, ByVal sqlserverUser As String, ByVal sqlserverPassword As String, ByVal dsn As String)
    Me.New(server, database, sqlserverUser, sqlserverPassword)
    ' Dsn has a private setter, so a constructor is the only place it is set.
    Me.Dsn = dsn
  End Sub
  ''' <summary>
  ''' Instanciales an object of the <see cref="SqlSettings"/> class with the given parameters.
  ''' </summary>
  ''' <param name="server">The name or network address of the instance of SQL Server to connect.</param>
  ''' <param name="database">The database name.</param>
  ''' <param name="sqlserverUser">The login account.</param>
  ''' <param name="sqlserverPassword">The password for the login account.</param>
  ''' <param name="dsn">The name of the datasource used to connect. </param>
  ''' <param name="odbcclientversion">The version of the driver. </param>
  ''' <remarks> Integrated Security is set to <c>True</c> when <paramref name="sqlserverUser"/> is empty, otherwise to <c>False</c>. </remarks>
  Public Sub New(ByVal server As String, ByVal database As String, ByVal sqlserverUser As String, ByVal sqlserverPassword As String, ByVal dsn As String, odbcclientversion As Integer)
    Me.New(server, database, sqlserverUser, sqlserverPassword, dsn)
    Me.OdbcClientVersion = odbcclientversion
  End Sub

  ''' <summary>
  ''' Both fields start at offset 0, so on little-endian platforms Int32 reads the low 32 bits of
  ''' Int64.
  ''' </summary>
  <StructLayout(LayoutKind.Explicit)> Private Structure HashCodeNoOverflow
    <FieldOffset(0)> Public Int64 As Long
    <FieldOffset(0)> Public Int32 As Integer
  End Structure
End Class
