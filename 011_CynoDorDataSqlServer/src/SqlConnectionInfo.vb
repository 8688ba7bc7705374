Imports System.Data.EntityClient
Imports System.Data.SqlClient

''' <summary>
''' Defines connection information for database connections.
''' </summary>
Public Class SqlConnectionInfo
  Inherits Object
  ''' <summary>
  ''' Instanciales an object of the <see cref="SqlConnectionInfo"/> class with the given parameters.
  ''' </summary>
  ''' <param name="dataSrc">The name or network address of the instance of SQL Server to connect.</param>
  ''' <param name="initCatalog">The database name.</param>
  Public Sub New(ByVal dataSrc As String, ByVal initCatalog As String)
    ' Each property setter clears the cached ConnectionString, so the next read rebuilds it from
    ' the current values.
    Me.DataSource = dataSrc
    Me.InitialCatalog = initCatalog
  End Sub
  ''' <summary>
  ''' Instanciales an object of the <see cref="SqlConnectionInfo"/> class with the given parameters.
  ''' </summary>
  ''' <param name="dataSrc">The name or network address of the instance of SQL Server to connect.</param>
  ''' <param name="initCatalog">The database name.</param>
  ''' <param name="usrID">The login account.</param>
  ''' <param name="pwd">The password for the login account.</param>
  Public Sub New(ByVal dataSrc As String, ByVal initCatalog As String, ByVal usrID As String, ByVal pwd As String)
    Me.New(dataSrc, initCatalog)
    Me.UserID = usrID
    Me.Password = pwd
  End Sub

  ''' <summary>
  ''' Gets or sets the name or network address of the instance of SQL Server to connect.
  ''' </summary>
  ''' <value>The name or network address of the instance of SQL Server.</value>
  Public Property DataSource As String
    Get
      Return _dataSource
    End Get
    Set(value As String)
      _dataSource = value
      ' Any new property must clear the cache the same way, or ConnectionString keeps returning
      ' the old value.
      ConnectionString = Nothing
    End Set
  End Property
  Private _dataSource As String
  ''' <summary>
  ''' Gets or sets the name of the database.
  ''' </summary>
  ''' <value>The name of the database.</value>
  Public Property InitialCatalog As String
    Get
      Return _initialCatalog
    End Get
    Set(value As String)
      _initialCatalog = value
      ConnectionString = Nothing
    End Set
  End Property
  Private _initialCatalog As String
  ''' <summary>
  ''' Gets or sets a value that indicates whether User ID and Password are specified in the connection.
  ''' </summary>
  ''' <value><c>True</c> when SQL Sever should use the Windows credentials of the calling or impersonated user or
  ''' <c>False</c> when SQL Server should check that an account has been set up in SQL Server using the value specified in User ID.</value>
  Public Property IntegratedSecurity As Boolean
    Get
      Return _integratedSecurity
    End Get
    Set(value As Boolean)
      _integratedSecurity = value
      ConnectionString = Nothing
    End Set
  End Property
  Private _integratedSecurity As Boolean
  ''' <summary>
  ''' Gets or sets the password for the account specified by <see cref="UserID"/>.
  ''' </summary>
  ''' <value>The password of the login account.</value>
  Public Property Password As String
    Get
      Return _password
    End Get
    Set(value As String)
      _password = value
      ConnectionString = Nothing
    End Set
  End Property
  Private _password As String
  ''' <summary>
  ''' Gets or sets the user name used to log in.
  ''' </summary>
  ''' <value>The login account.</value>
  Public Property UserID As String
    Get
      Return _userID
    End Get
    Set(value As String)
      _userID = value
      ConnectionString = Nothing
    End Set
  End Property
  Private _userID As String
  ''' <summary>
  ''' Gets or sets the connection timeout.
  ''' </summary>
  ''' <value>The connection timeout.</value>
  Public Property ConnectTimeout As Integer
    Get
      ' An Integer field equals Nothing when it is 0, so 0 reads back as 5. Setting 0 gives a 5
      ' second timeout.
      If _connectTimeout = Nothing Then
        _connectTimeout = 5
      End If
      Return _connectTimeout
    End Get
    Set(value As Integer)
      _connectTimeout = value
      ConnectionString = Nothing
    End Set
  End Property
  Private _connectTimeout As Integer

  Public Property ConnectionString As String
    Get
      If _connectionString Is Nothing Then
        ' An empty DataSource returns "" without caching, so the string is built on the first read
        ' after a DataSource is set.
        If System.String.IsNullOrEmpty(DataSource) Then Return ""
        Dim sqlBuilder = New SqlConnectionStringBuilder()
        sqlBuilder.DataSource = DataSource
        If Not System.String.IsNullOrEmpty(InitialCatalog) Then
          sqlBuilder.InitialCatalog = InitialCatalog
        End If
        ' A SQL login is used only when IntegratedSecurity is False and UserID is filled.
        ' Otherwise Windows authentication is used, even when IntegratedSecurity is False. An
        ' empty Password is left out.
        If Not IntegratedSecurity AndAlso Not System.String.IsNullOrEmpty(UserID) Then
          sqlBuilder.IntegratedSecurity = False
          sqlBuilder.UserID = UserID
          If Not String.IsNullOrEmpty(Password) Then
            sqlBuilder.Password = Password
          End If
        Else
          sqlBuilder.IntegratedSecurity = True
        End If
        ' Because 0 reads back as 5, only negative values skip this.
        If (ConnectTimeout > 0) Then
          sqlBuilder.ConnectTimeout = ConnectTimeout
        End If
        ' MARS is always on, and no property turns it off.
        sqlBuilder.MultipleActiveResultSets = True
        _connectionString = sqlBuilder.ToString()
      End If
      Return _connectionString
    End Get
    Private Set(value As String)
      _connectionString = value
    End Set
  End Property
  Private _connectionString As String
  ''' <summary>
  ''' Gets the entity connection string.
  ''' </summary>
  ''' <param name="metadata">The path of the metadata.</param>
  ''' <returns>An entity connection string.</returns>
  Public Function GetEntityConnectionString(ByVal metadata As String) As String
    ' Wraps ConnectionString for Entity Framework with the SqlClient provider. With no DataSource
    ' the provider connection string is empty.
    Dim entityBuilder = New EntityConnectionStringBuilder() With {
        .Provider = "System.Data.SqlClient",
        .ProviderConnectionString = ConnectionString,
        .Metadata = metadata
      }
    Return entityBuilder.ToString()
  End Function
End Class
