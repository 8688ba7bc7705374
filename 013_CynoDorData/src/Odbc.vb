' Registers or removes a per-user ODBC data source for SQL Server under
' HKEY_CURRENT_USER\Software\ODBC\ODBC.ini, built from an IDbSettings instance. The public
' constructor copies server, database, credentials and the optional dsn and odbcclientversion
' parameters into private properties. CreateOrDeleteDsnEntries then makes sure the registry
' folders exist, creates or deletes the DSN key and its entry under ODBC Data Sources, and writes
' the DSN attributes. The driver comes from GetSqlNativeClient, which picks an installed SQL
' Server Native Client by whether its DLL is present, caches that choice, and leaves any fallback
' notice in InfoMessage for the caller. DbConnSettings is a nested IDbSettings implementation
' whose hash code also serves as its AutoId.
Imports System.Runtime.InteropServices
Imports CynoDor.Contracts.Data

Public Class Odbc
    ''' <summary>
    ''' Used both as the prefix of the default DSN name and as the Description value written into
    ''' every DSN this class creates.
    ''' </summary>
    Private Const PrefixOdbcname = "SQLServer"
    Private Const RegSoftware = "Software"
    Private Const StrODBC = "ODBC"
    Private Const RegODBC = RegSoftware & "\" & StrODBC
    Private Const RegODBCIni = RegODBC & "\" & "ODBC.ini"
    ''' <summary>
    ''' Starts with a backslash so it can be appended straight to RegODBCIni; CreateDsnFolder strips
    ''' that backslash when it needs the bare subkey name.
    ''' </summary>
    Private Const RegODBCDataSources = "\" & "ODBC Data Sources"
    Private Const RegDatabase = "Database"
    Private Const RegDescription = "Description"
    Private Const RegDriver = "Driver"
    Private Const RegServer = "Server"
    Private Const RegTrustedConnection = "Trusted_Connection"
    Private Const RegUserName = "User"
    Private Const RegPassword = "Password"
    ''' <summary>
    ''' Only GetSqlNativeClient sets this, and only when it falls back to the version loop;
    ''' otherwise it stays Nothing, so CreateOrDeleteDsnEntries can return Nothing.
    ''' </summary>
    Private Property InfoMessage As String
    ''' <summary>
    ''' Maps a client version number to its ODBC driver name and DLL file; built on first access and
    ''' reused afterwards.
    ''' </summary>
    Private ReadOnly Property SqlClients As Dictionary(Of Integer, SqlNativeClient)
        Get
            If _SqlClients Is Nothing Then
                _SqlClients = New Dictionary(Of Integer, SqlNativeClient) From {
                 {10, New SqlNativeClient With {.Type = "SQL Server Native Client 10.0", .Dll = "sqlncli10.dll"}},
                 {11, New SqlNativeClient With {.Type = "SQL Server Native Client 11.0", .Dll = "sqlncli11.dll"}}
                }
            End If
            Return _SqlClients
        End Get
    End Property
    Private _SqlClients As Dictionary(Of Integer, SqlNativeClient)

    Private ReadOnly Property GetSqlNativeClient As SqlNativeClient
        Get
            ' The chosen client is cached, so the DLL lookup and any fallback message happen once
            ' per instance.
            If _sqlNativeClient Is Nothing Then
                ' True only when the caller passed a usable version; the fallback message names
                ' versions only in that case.
                Dim defaultClient = OdbcClientVersion > 0

                ' Zero means no usable version was given, so 10 becomes the requested version;
                ' this also overwrites the stored OdbcClientVersion.
                If OdbcClientVersion = 0 Then
                    'Standard über connection string
                    OdbcClientVersion = 10
                End If

                ' The requested version is used only if it is a known key and its DLL exists in
                ' the Windows system directory; a requested 12, for example, is no key and goes
                ' straight to the loop below.
                If SqlClients.ContainsKey(OdbcClientVersion) AndAlso
                    System.IO.File.Exists(IO.Path.Combine(System.Environment.SystemDirectory, SqlClients(OdbcClientVersion).Dll)) Then
                    _sqlNativeClient = SqlClients(OdbcClientVersion)
                End If

                'ermittelte Version wurde nicht gefunden, Suche ältere Version
                If _sqlNativeClient Is Nothing Then
                    'kleinst verfügbare Version verwenden
                    For i = 10 To 11
                        ' Tries 10, then 11, and keeps the first DLL found. Example: with 11
                        ' requested, sqlncli11.dll absent and sqlncli10.dll present, client 10 is
                        ' used and the message names both versions; with nothing requested and
                        ' only 11 installed, the message is empty.
                        If System.IO.File.Exists(IO.Path.Combine(System.Environment.SystemDirectory, SqlClients(i).Dll)) Then
                            _sqlNativeClient = SqlClients(i)
                            If defaultClient Then
                                InfoMessage = $"Native Client V{OdbcClientVersion} ist nicht installiert. Es wird daher Native Client V{i} verwendet."
                            Else
                                InfoMessage = String.Empty
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' When neither DLL is present nothing is cached, so every later access throws
                ' again.
                If _sqlNativeClient Is Nothing Then
                    Throw New Exception("Es wurde kein passender SQL Server Native Client gefunden.")
                End If


            End If
            Return _sqlNativeClient
        End Get
    End Property
    Private _sqlNativeClient As SqlNativeClient

    ''' <summary>
    ''' Reads the optional dsn and odbcclientversion entries through GetParameter and passes
    ''' everything to the private constructor.
    ''' </summary>
    Public Sub New(ByVal dbPath As Contracts.Data.IDbSettings)
        Me.New(dbPath.Server, dbPath.Database, dbPath.GetParameter("dsn"), dbPath.UserName, dbPath.Password, dbPath.IntegratedSecurity, dbPath.GetParameter("odbcclientversion"))
    End Sub

    Private Sub New(ByVal svrName As String, ByVal dbName As String, ByVal odbcName As String,
                    ByVal username As String, ByVal password As String, ByVal integratedsecurity As Boolean,
                    ByVal odbcclientversion As String)

        Me.ServerName = svrName
        Me.DatabaseName = dbName

        If Not String.IsNullOrEmpty(odbcName) Then
            Me.OdbcName = odbcName
        Else
            ' Without an explicit DSN the name is SQLServer_<database>_<Windows user>, which gives
            ' each user a separate data source per database.
            Me.OdbcName = $"{PrefixOdbcname}_{DatabaseName}_{Environment.UserName}"
        End If

        ' Names are cut to 32 characters. The generated prefix SQLServer_ takes 10 of them,
        ' leaving 22 for the database name, underscore and user name, so two long names can
        ' collapse to the same DSN.
        If Me.OdbcName.Length > 32 Then
            Me.OdbcName = Me.OdbcName.Substring(0, 32)
        End If

        Me.Description = PrefixOdbcname
        ' An empty user name falls back to the current Windows account; this value is written only
        ' when integrated security is off.
        Me.UserName = If(String.IsNullOrEmpty(username), System.Environment.UserName, username)
        Me.Password = password
        Me.IntegratedSecurity = integratedsecurity

        Dim oc = 0
        ' The value must parse as an integer above 9: "11" gives 11, while "9", "abc" or blank
        ' give 0, which GetSqlNativeClient later treats as 10.
        If Integer.TryParse(odbcclientversion.Trim(), oc) AndAlso oc > 9 Then
            Me.OdbcClientVersion = oc
        Else
            Me.OdbcClientVersion = 0
        End If

    End Sub

    Private Property ServerName As String
    Private Property DatabaseName As String
    Private Property OdbcName As String
    Private Property UserName As String
    Private Property Password As String
    Private Property Description As String
    Private Property IntegratedSecurity As Boolean
    Private Property OdbcClientVersion As Integer

    Public Function CreateDsnEntries() As String
        Return CreateOrDeleteDsnEntries(EntriesDo.Create)
    End Function

    Public Enum EntriesDo
        Delete
        Create
    End Enum

    ''' <summary>
    ''' Create must run CreateDsnFolder first, because OpenSubKey returns Nothing for missing keys
    ''' and both steps below would then be skipped. Delete expects the DSN key and its Data Sources
    ''' value to exist; the single-argument DeleteSubKey and DeleteValue throw when they do not.
    ''' Delete never touches GetSqlNativeClient, so its returned message is whatever an earlier
    ''' Create on this instance left.
    ''' </summary>
    Public Function CreateOrDeleteDsnEntries(ByVal decision As EntriesDo) As String
        If (decision = EntriesDo.Create) Then
            CreateDsnFolder()
        End If

        Dim myKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBCIni, True)

        If (myKey IsNot Nothing) Then
            If (decision = EntriesDo.Create) Then
                myKey.CreateSubKey(OdbcName)
            Else
                Select Case decision
                    Case EntriesDo.Delete
                        myKey.DeleteSubKey(OdbcName)
                End Select
            End If
            myKey.Close()
        End If

        myKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBCIni & RegODBCDataSources, True)
        If (myKey IsNot Nothing) Then
            If (decision = EntriesDo.Create) Then
                ' The data source list maps the DSN name to the driver name, such as SQL Server
                ' Native Client 11.0; this is the first point where a Create can throw because no
                ' client is installed.
                myKey.SetValue(OdbcName, GetSqlNativeClient.Type)
            Else
                Select Case decision
                    Case EntriesDo.Delete
                        myKey.DeleteValue(OdbcName)
                End Select
            End If
            myKey.Close()
        End If

        If decision = EntriesDo.Create Then
            SetDsnAttributes()
        End If

        Return InfoMessage
    End Function

    ''' <summary>
    ''' Builds Software\ODBC, then ODBC.ini, then ODBC Data Sources one level at a time, since each
    ''' parent must exist before it can be opened to create its child; existing keys are left as
    ''' they are.
    ''' </summary>
    Private Sub CreateDsnFolder()
        If (Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBC, True) Is Nothing) Then
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegSoftware, True).CreateSubKey(StrODBC)
        End If

        If (Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBCIni, True) Is Nothing) Then
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBC, True).CreateSubKey("ODBC.ini")
        End If

        If (Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBCIni & RegODBCDataSources, True) Is Nothing) Then
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegODBCIni, True).CreateSubKey(RegODBCDataSources.Remove(0, 1))
        End If
    End Sub

    Private Sub SetDsnAttributes()
        ' Opens the DSN key created by CreateOrDeleteDsnEntries; if that key is missing, nothing
        ' is written.
        Dim strDsnEntries As String = RegODBCIni & "\" & OdbcName
        Dim myKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strDsnEntries, True)

        If (myKey IsNot Nothing) Then
            myKey.SetValue(RegDatabase, DatabaseName)
            myKey.SetValue(RegDescription, Description)
            ' The Driver value is the DLL file name, not the driver name stored under ODBC Data
            ' Sources.
            myKey.SetValue(RegDriver, GetSqlNativeClient.Dll)
            myKey.SetValue(RegServer, ServerName)
            ' Each mode removes the other mode's values with throwOnMissing False, so switching a
            ' DSN between Windows and SQL login leaves no stale entries.
            If (IntegratedSecurity) Then
                myKey.SetValue(RegTrustedConnection, "Yes")
                myKey.DeleteValue(RegUserName, False)
                myKey.DeleteValue(RegPassword, False)
            Else
                myKey.DeleteValue(RegTrustedConnection, False)
                myKey.SetValue(RegUserName, UserName)
                ' The password is not kept in the DSN; it is supplied with the connection.
                myKey.DeleteValue(RegPassword, False)
            End If
            myKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Pairs the ODBC driver name with the DLL file whose presence decides whether that client
    ''' counts as installed.
    ''' </summary>
    Private Class SqlNativeClient
        Public Property Type As String
        Public Property Dll As String
    End Class

    ''' <summary>
    ''' IDbSettings built from server, database, optional credentials and a DSN, where the DSN is
    ''' kept in AdditionalParameters rather than in a field.
    ''' </summary>
    Public Class DbConnSettings
        Implements Contracts.Data.IDbSettings
        Private ReadOnly _server As String
        Private ReadOnly _database As String

        Public ReadOnly Property Server As String Implements Contracts.Data.IDbSettings.Server
            Get
                ' Null server and database come back as empty strings, so GetHashCode can call
                ' GetHashCode on them directly.
                Return If(_server Is Nothing, "", _server)
            End Get
        End Property

        Public ReadOnly Property Database As String Implements Contracts.Data.IDbSettings.Database
            Get
                Return If(_database Is Nothing, "", _database)
            End Get
        End Property

        Public ReadOnly Property UserName As String Implements Contracts.Data.IDbSettings.UserName

        Public ReadOnly Property Password As String Implements Contracts.Data.IDbSettings.Password

        Public Property Dsn As String
            Get
                ' The DSN is stored as the dsn entry of AdditionalParameters and is read and
                ' written through the interface's GetParameter and SetParameter.
                Return CType(Me, Contracts.Data.IDbSettings).GetParameter("dsn")
            End Get
            Private Set
                CType(Me, Contracts.Data.IDbSettings).SetParameter("dsn", Value)
            End Set
        End Property

        Public ReadOnly Property IntegratedSecurity As Boolean Implements Contracts.Data.IDbSettings.IntegratedSecurity

        Public ReadOnly Property AdditionalParameters As List(Of Contracts.Data.IDbSettings.DbParameter) Implements Contracts.Data.IDbSettings.AdditionalParameters

        ''' <summary>
        ''' Derived from GetHashCode, so two settings with the same server, database, credentials,
        ''' mode and DSN get the same id.
        ''' </summary>
        Public ReadOnly Property AutoId As Integer Implements Contracts.Data.IDbSettings.AutoId
            Get
                Return Me.GetHashCode()
            End Get
        End Property

        Private Sub New()
            ' Seeds AdditionalParameters with an empty dsn entry; both public constructors call
            ' this first, so the list exists before Me.Dsn is assigned.
            _AdditionalParameters = New List(Of Contracts.Data.IDbSettings.DbParameter) From {New Contracts.Data.IDbSettings.DbParameter("dsn", "")}
        End Sub

        Public Sub New(ByVal server As String, ByVal database As String, ByVal dsn As String)
            Me.New()
            _server = server
            _database = database
            ' This overload takes no credentials, so it always uses integrated security.
            _IntegratedSecurity = True
            Me.Dsn = dsn
        End Sub

        Public Sub New(ByVal server As String, ByVal database As String, ByVal username As String, ByVal password As String, ByVal dsn As String)
            Me.New()
            _server = server
            _database = database
            ' A null or empty user name switches to integrated security; any non-empty name
            ' selects SQL login.
            _IntegratedSecurity = username Is Nothing OrElse username.Length = 0
            _UserName = username
            _Password = password
            Me.Dsn = dsn
        End Sub

        ''' <summary>
        ''' Uses 17/23 combining over every setting. Each step multiplies the current 32-bit value
        ''' by 23 in 64-bit arithmetic and adds the field's hash; the first step, for example, gives
        ''' 17 * 23 = 391 plus the server hash. The next step reads back only the low 32 bits, so
        ''' the sum never raises an overflow exception.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hash As HashCodeNoOverflow
            hash.Int32 = 17
            hash.Int64 = hash.Int32 * 23L + Server.GetHashCode()
            hash.Int64 = hash.Int32 * 23L + If(UserName, "").GetHashCode()
            hash.Int64 = hash.Int32 * 23L + If(Password, "").GetHashCode()
            hash.Int64 = hash.Int32 * 23L + Database.GetHashCode()
            hash.Int64 = hash.Int32 * 23L + IntegratedSecurity.GetHashCode()
            hash.Int64 = hash.Int32 * 23L + Dsn.GetHashCode()
            Return hash.Int32
        End Function

        ''' <summary>
        ''' Int64 and Int32 share offset 0, so writing the 64-bit sum and then reading Int32 yields
        ''' its low 32 bits on little-endian platforms, dropping the carry instead of overflowing.
        ''' </summary>
        <StructLayout(LayoutKind.Explicit)>
        Private Structure HashCodeNoOverflow
            <FieldOffset(0)> Public Int64 As Long
            <FieldOffset(0)> Public Int32 As Integer
        End Structure
    End Class
End Class
