' Holds the program's application-wide state in one lazily created instance, reached through
' GetInfo. That state covers paths, INI and XML configuration, the database connection, user and
' session data, logging objects and settings stored as database metadata. Most properties compute
' their value on first read and cache it in a private field, so later reads are cheap but stay
' unchanged until RefreshConfig, RefreshConnection or the AppPath setter clears the matching
' fields. Data flows from AppPath to Config, then through CynoDorManagementName and DbConfig to
' the connection info and its entity connection string, from which each ProjektManagementDataStore
' and ProjektManagementDataStoreBL is built. The metadata-backed setters open their own
' ProjektManagementDataStoreBL in a Using block, write the value and save at once.
Imports System.IO
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Text
Imports CynoDor.Contracts
Imports CynoDor.Data.SqlServer
Imports CynoDor.UpdateBase.[Lib]
Imports System.Data.SqlClient
Imports CynoDor.Contracts.Update
Imports CynoDor.Project.Management.[Shared].LicenseService
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Operations
Imports CynoDor.Project.Management.[Shared].Serializer
Imports CynoDor.[Shared]
Imports CynoDor.[Shared].[Error]
Imports CynoDor.[Shared].Tools
Imports CynoDor.SharedUI.ViewModel
''' <summary>
''' The class implements both IAppInfo and ILogger, so this same instance is handed to logging
''' objects such as Protocol, Message and the update library's log.
''' </summary>
Public NotInheritable Class ApplicationInfo
    Implements IAppInfo, [Error].ILogger

    ''' <summary>
    ''' The single instance handed out by GetInfo; it is created on the first read of GetInfo and
    ''' not replaced afterwards.
    ''' </summary>
    Private Shared _applicationInfo As ApplicationInfo
    Private ReadOnly _creationTime As Date
    Private ReadOnly _instanceId As String
    Public ReadOnly Property AppName As String = "CynoDor" Implements IAppInfo.AppName

    Private Sub New()

        _creationTime = Date.Now
        ' A short instance id for debug output: the hash code of a new GUID as text, with any
        ' minus sign removed, then passed to TrimToMaxLength with a limit of 3.
        _instanceId = TrimToMaxLength(Guid.NewGuid().GetHashCode().ToString().Replace("-", ""), 3)
        ' Registering WPF metadata can fail, and any exception here is ignored so that
        ' construction continues.
        Try
            OverrideWpfMetadata()
        Catch ex As Exception

        End Try


        ' Writing debug info already reads the Debug property, which builds its object from the
        ' INI settings and the configured connection string; a failure is logged through Protocol
        ' and does not stop construction.
        Try
            WriteDebugInfos()
        Catch ex As Exception
            Protocol?.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A method of its own, so that where WPF is missing (Mono) the load failure is thrown at the
    ''' call inside the constructor's Try and swallowed there like any other failure.
    ''' </summary>
    Private Shared Sub OverrideWpfMetadata()
        ' Makes FrameworkElement use the current culture's IETF tag as its default Language, so
        ' WPF bindings format numbers and dates in that culture instead of the WPF default.
        System.Windows.FrameworkElement.LanguageProperty.OverrideMetadata(GetType(System.Windows.FrameworkElement), New System.Windows.FrameworkPropertyMetadata(System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)))
        ' Tool tips are shown even while their element is disabled.
        System.Windows.Controls.ToolTipService.ShowOnDisabledProperty.OverrideMetadata(GetType(System.Windows.FrameworkElement), New System.Windows.FrameworkPropertyMetadata(True))
    End Sub

    Private Sub WriteDebugInfos()
        ' Debug here is this class's lazily built Debug property, not System.Diagnostics.Debug, so
        ' the first debug write also creates that object.
        Debug.InstanceId = _instanceId
        Debug.Write($"CreationTime: {_creationTime.ToString("HH:mm:ss")}", "ApplicationInfo")
        Dim currentProcess As Process = Process.GetCurrentProcess()
        Debug.Write($"Id: {currentProcess.Id}, ProcessName: {currentProcess.ProcessName}, SessionId: {currentProcess.SessionId}, StartTime: {currentProcess.StartTime.ToString("HH:mm:ss")}", "CurrentProcess")
    End Sub

    ''' <summary>
    ''' Order matters here. The instance is stored before the update library logging is wired and
    ''' before the proxy is set, because both steps use _applicationInfo. The process proxy is
    ''' captured before SetDefaultWebProxy replaces it, so that a later call without a stored proxy
    ''' can restore it.
    ''' </summary>
    Public Shared ReadOnly Property GetInfo As ApplicationInfo
        Get
            If _applicationInfo.IsNull() Then

                _applicationInfo = New ApplicationInfo()
                ' The update library (009) writes through this application's Debug and Protocol.
                Dim updateLibLog As New UpdateLibLog(_applicationInfo)
                Global.CynoDor.UpdateBaseLib.Globals.GetInfo.Debug = updateLibLog
                Global.CynoDor.UpdateBaseLib.Globals.GetInfo.Protocol = updateLibLog
                ' Captured only on the very first GetInfo, so InitialWebProxy holds the proxy that
                ' was in effect before this class changed it.
                InitialWebProxy = Net.WebRequest.DefaultWebProxy
                _applicationInfo.SetDefaultWebProxy()
            End If
            Return _applicationInfo
        End Get
    End Property

    Public ReadOnly Property HelpDirectory As String
        Get
            Return IO.Path.Combine(AppPath, "Help")
        End Get
    End Property
    Private _helpVersion As Integer
    Public ReadOnly Property HelpVersion As Integer
        Get
            ' Zero doubles as "not read yet", so when the INI has no value or 0 the INI is read
            ' again on each access.
            If _helpVersion = 0 Then
                _helpVersion = Ini.GetInteger("Allgemein", "VersionProject", 0)
            End If
            Return _helpVersion
        End Get
    End Property

    Private _appversion As Version

    Public ReadOnly Property AppVersion As String Implements IAppInfo.AppVersion
        Get
            ' The version comes from the entry assembly's file version; it is read once and then
            ' returned as its string form.
            If _appversion.IsNull Then
                _appversion = Tools.AssemblyInfo.GetEntryAssembly.GetFileVersion2
            End If
            Return _appversion.ToString()
        End Get
    End Property

    Private _appAlias As String
    Public ReadOnly Property AppAlias As String
        Get
            ' An empty alias counts as missing, so it is looked up again on the next read; AppName
            ' is passed as the second argument of the metadata lookup.
            If String.IsNullOrEmpty(_appAlias) Then
                _appAlias = ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.AppAlias, AppName)

            End If
            Return _appAlias
        End Get
    End Property

    Public ReadOnly Property SystemInfos As String
        Get
            Dim osInfo As CynoDor.[Shared].OsInfo = New CynoDor.[Shared].OsInfo()
            Dim asm As Reflection.Assembly = Tools.AssemblyInfo.GetExecutingAssembly
            ' Reading DbVersionString queries the GSysVersion table, so building this text needs a
            ' working database connection.
            Return $" Systeminformationen:{Environment.NewLine} Assembly Name:     {asm.GetName2}{Environment.NewLine} Assembly Version:     {asm.GetFileVersion}{Environment.NewLine} Betriebssystem:     {osInfo.Caption}{Environment.NewLine}" _
                   & $" Betriebssystemversion:     {osInfo.Version}{Environment.NewLine} CynoDor Datenbankversion:     {DbVersionString}{Environment.NewLine} Anwendungspfad:     {AppPath}{Environment.NewLine}"
        End Get
    End Property

    Private _appPath As String
    Public Property AppPath As String

        Get
            ' The path is found once. Starting from the executing assembly's folder, the search
            ' climbs at most two levels until a folder holding a Project*.mbx file turns up. For
            ' example, with the assembly in C:\App\bin\x64 and the file in C:\App, it checks x64,
            ' then bin, then C:\App, which passes the final check.
            If _appPath.IsNull() Then
                Try
                    Dim dir As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
                    For i As Integer = 0 To 1
                        If New IO.DirectoryInfo(dir).GetFiles("Project*.mbx").Count = 0 Then
                            dir = Path.GetFullPath(Path.Combine(dir, ".."))
                        End If
                    Next
                    If New DirectoryInfo(dir).GetFiles("Project*.mbx").Count > 0 Then
                        _appPath = dir
                    End If
                Catch

                End Try

                If _appPath.IsNull Then
                    ' Falls back to the CynoDorDir entry of the INI; an empty string returned here
                    ' is kept and cached as it is, so the folder search is not repeated.
                    _appPath = Ini.GetString("Allgemein", "CynoDorDir", "")

                End If
                If _appPath.IsNotEmpty Then
                    _appPath = _appPath.Trim
                End If

            End If
            Return _appPath
        End Get
        Set(value As String)
            ' A changed path is trimmed and written to the INI, so the next start finds it. The
            ' configuration and connection caches are then cleared, because Config is loaded from
            ' a file under AppPath.
            If _appPath <> value Then
                value = value.Trim
                Ini.WriteString("Allgemein", "CynoDorDir", value)

                _appPath = value
                ResetAppPath()
            End If
        End Set
    End Property
    Private _TempPath As String
    Public ReadOnly Property TempPath As String
        Get
            ' The folder is created on first use, so callers can write into it directly.
            If _TempPath.IsNullOrEmpty Then
                _TempPath = IO.Path.Combine(IO.Path.GetTempPath, "EVVAZO")
                If Not IO.Directory.Exists(_TempPath) Then
                    Directory.CreateDirectory(_TempPath)
                End If
            End If
            Return _TempPath
        End Get
    End Property
    Private _logPath As String
    Public ReadOnly Property LogPath As String Implements IAppInfo.LogPath, [Error].ILogger.LogPath
        Get
            ' Derived from AppPath once. If combining the path or creating the Log folder fails,
            ' the system temp folder is used instead and the error is logged; that fallback then
            ' stays cached.
            If _logPath.IsNull Then
                Try
                    _logPath = IO.Path.Combine(AppPath, "Log")
                    If Not Directory.Exists(_logPath) Then
                        Directory.CreateDirectory(_logPath)
                    End If
                Catch ex As Exception
                    _logPath = Path.GetTempPath
                    Protocol?.Write(ex)
                End Try
            End If
            Return _logPath
        End Get
    End Property

    Private _libPath As String
    Public ReadOnly Property LibPath As String
        Get
            If _libPath.IsNull Then
                _libPath = IO.Path.Combine(AppPath, "Lib")
            End If
            Return _libPath
        End Get
    End Property
    Private _cynoDorServerName As String
    Public ReadOnly Property CynoDorServerName As String
        Get
            If _cynoDorServerName.IsNull Then
                If AppPath.StartsWithIC("\\") Then
                    ' For a UNC path like \\fs01\apps\CynoDor this takes "fs01". Local paths
                    ' use the machine name instead.
                    Dim path As String = AppPath.Substring(2)
                    Dim index As Integer = path.IndexOf(IO.Path.DirectorySeparatorChar)
                    _cynoDorServerName = path.Substring(0, index)
                Else
                    _cynoDorServerName = Environment.MachineName
                End If
            End If
            Return _cynoDorServerName
        End Get
    End Property

    Public Property IniMiVersion As Integer
        Get
            ' Not cached: each read and write goes straight to the INI file.
            Return Ini.GetInteger("Allgemein", "MIVersion", 0)
        End Get
        Set(value As Integer)
            Ini.WriteInteger("Allgemein", "MIVersion", value)
        End Set
    End Property

    Public ReadOnly Property PersistSessionId As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "PersistSessionId", False)
        End Get
    End Property

    Public ReadOnly Property SessionId As String
        Get
            ' With PersistSessionId set, the id stored in the INI is reused. Otherwise it is
            ' recomputed from machine and user name on each read, which gives the same value for
            ' the same machine and user.
            If PersistSessionId Then
                Return SessionIdPersisted
            Else
                Return SessionIdDynamic
            End If
        End Get
    End Property

    Private ReadOnly Property SessionIdDynamic As String
        Get
            Return GetSessionIdHash(ComputerName & ClientUserName)
        End Get
    End Property

    Private Property SessionIdPersisted As String
        Get
            ' A stored id is cut to at most four characters. An empty entry triggers
            ' ResetSessionId, which stores the dynamic id and returns it.
            Dim persistedId As String = Ini.GetString("Allgemein", "SessionId", "").TrimToMaxLength(4)
            If persistedId.IsEmpty Then
                persistedId = ResetSessionId()
            End If
            Return persistedId
        End Get
        Set(value As String)
            Ini.WriteString("Allgemein", "SessionId", value)
        End Set
    End Property

    ''' <summary>
    ''' Builds a four-character id. It takes SHA-1 of the UTF-8 text and Base64-encodes it, keeping
    ''' only letters and digits, so the Base64 characters plus, slash and equals sign are dropped.
    ''' It then takes the first four and upper-cases them. Equal inputs always give the same id.
    ''' </summary>
    Private Function GetSessionIdHash(value As String) As String
        Dim hashProvider As New SHA1CryptoServiceProvider()
        Dim hash As Byte() = hashProvider.ComputeHash(Encoding.UTF8.GetBytes(value))
        Dim chars As Char() = Convert.ToBase64String(hash).ToCharArray()
        Dim result As String = chars.Where(Function(x) Char.IsLetterOrDigit(x)).Take(4).ToArray().Join("").ToUpper()
        Return result
    End Function

    Private Function ResetSessionId() As String
        ' Writes through the SessionIdPersisted setter to the INI, then computes the dynamic id
        ' again for the return value; both computations give the same result for the same machine
        ' and user.
        SessionIdPersisted = SessionIdDynamic
        Return SessionIdDynamic
    End Function

    Private _licenseLogDirectory As String
    Public ReadOnly Property LicenseLogDirectory As String
        Get
            If _licenseLogDirectory.IsNull Then
                ' The log folder lives under the network path of the Programmpfad file path stored
                ' in the database, or under AppPath when that entry is Nothing. The result is
                ' cached until RefreshConfig clears it.
                Dim programPath As FilePath = ProjektManagementDataStoreBL.GetFilePath("Programmpfad")
                Dim serverName As String = If(programPath.IsNull(), AppPath, programPath.NetworkPath)
                Dim logFolder As String = IO.Path.Combine(serverName, "Log")
                ' The folder name combines server and database, with "\" replaced by "_" and
                ' spaces removed. For example SQL01\INST with database "Torve Nia" gives
                ' SQL01_INST_CynoDor.
                Dim logDirectory = IO.Path.Combine(logFolder, $"{DbConfig(False).Server}_{DbConfig(False).Database}".Replace("\"c, "_"c).Replace(" ", ""))
                Debug.Write($"LicenseLogDirectory {logDirectory}", "LicenseLogDirectory")
                ' The directory is created on first read, and an error while creating it is not
                ' caught here but reaches the caller.
                If Not Directory.Exists(logDirectory) Then
                    Directory.CreateDirectory(logDirectory)


                End If
                _licenseLogDirectory = logDirectory
            End If
            Return _licenseLogDirectory
        End Get
    End Property

    Private _ini As IniFile
    Public ReadOnly Property Ini As IniFile
        Get

            If _ini.IsNull Then

                ' The INI is placed in the folder returned by Helper.GetAppDataPath rather than
                ' under AppPath, and every INI-backed property and UserSettings reads from it.
                _ini = New IniFile(Path.Combine(Helper.GetAppDataPath, "CynoDor64.ini"))
            End If
            Return _ini
        End Get
    End Property

    Private _config As Config

    Public ReadOnly Property Config As Config
        Get
            If _config Is Nothing Then
                ' Loaded from CynoDor.Config.xml under AppPath. The HasSaved handler makes any
                ' save drop this cached copy and the connection caches, so the next read reloads
                ' the file.
                _config = Config.LoadFromFile(Path.Combine(AppPath, "CynoDor.Config.xml"))
                AddHandler _config.HasSaved, AddressOf RefreshConfigInternal
            End If
            Return _config
        End Get
    End Property

    ''' <summary>
    ''' Default property: DbConfig can be reached through the instance itself (Item). It returns the
    ''' entry named by CynoDorManagementName.
    ''' </summary>
    Public ReadOnly Property DbConfig(Optional createNewSetting As Boolean = False) As ManagementConfiguration
        Get
            ' Uses the Config indexer with the management name from the user settings and passes
            ' createNewSetting on to it.
            Return Config(CynoDorManagementName, createNewSetting)
        End Get
    End Property
    Default Public ReadOnly Property Item(createNewSetting As Boolean) As ManagementConfiguration
        Get
            Return DbConfig(createNewSetting)
        End Get
    End Property
    Private _cynoDorManagementName As String
    Public ReadOnly Property CynoDorManagementName As String
        Get

            If _cynoDorManagementName.IsNull Then
                ' Taken from the INI-based user settings and cached until RefreshConnection clears
                ' it.
                _cynoDorManagementName = UserSettings.CynoDorManagement
            End If
            Return _cynoDorManagementName
        End Get
    End Property
    Private _cynoDorConfigConnectionInfo As EntityConnectionInfo

    Public ReadOnly Property CynoDorConfigConnectionInfo(Optional createNewSetting As Boolean = False) As EntityConnectionInfo
        Get
            ' Once a value is cached, createNewSetting has no effect. It only matters for the
            ' first successful read, where DbConfig(createNewSetting) is checked before DbConfig()
            ' builds the connection info.
            If _cynoDorConfigConnectionInfo.IsNull AndAlso DbConfig(createNewSetting).IsNotNull Then
                _cynoDorConfigConnectionInfo = DbConfig().ToEntityConnectionInfo
            End If
            Return _cynoDorConfigConnectionInfo
        End Get
    End Property

    Private _cynoDorConfigEntityConnectionString As String

    Private ReadOnly Property CynoDorConfigEntityConnectionString As String
        Get
            ' Stays Nothing as long as no connection info can be built, and is retried on every
            ' read until one exists.
            If _cynoDorConfigEntityConnectionString.IsNull AndAlso CynoDorConfigConnectionInfo(False).IsNotNull Then
                _cynoDorConfigEntityConnectionString = CynoDorConfigConnectionInfo(False).EntityConnectionString
            End If
            Return _cynoDorConfigEntityConnectionString
        End Get
    End Property
    Public ReadOnly Property ProjektManagementDataStore As CynoDor_ProjektManagementDataStore
        Get
            ' A new data store is created on every read, so callers that dispose it, as the
            ' setters below do with the BL wrapper, each get their own context.
            Return New CynoDor_ProjektManagementDataStore(CynoDorConfigEntityConnectionString)
        End Get
    End Property

    Public ReadOnly Property ProjektManagementDataStoreBL As ProjektManagementDataStoreBL
        Get
            ' Also new on every read, wrapping a fresh data store.
            Return New ProjektManagementDataStoreBL(ProjektManagementDataStore)
        End Get
    End Property

    Public ReadOnly Property ConnectionInfoString As String
        Get
            Return ProjektManagementDataStoreBL.ConnectionInfoString
        End Get
    End Property

    Private _userSettings As CynoDorIni

    Public ReadOnly Property UserSettings As CynoDorIni
        Get
            If _userSettings.IsNull Then
                _userSettings = New CynoDorIni(Ini)
            End If
            Return _userSettings
        End Get
    End Property

    Private _user As User

    Public Property User As User
        Get
            Return _user
        End Get
        Set(value As User)
            _user = value
            ' Assigning a user, including Nothing, always sets UserState to Locked.
            UserState = UserState.Locked
        End Set
    End Property

    Public Property Groups As New Generic.List(Of Group)

    Public ReadOnly Property UserName As String Implements IAppInfo.UserName
        Get
            ' Falls back to the last user saved in the INI and then to the account name of the
            ' process.
            If User.IsNotNull Then
                Return User.Name
            ElseIf UserSettings.IsNotNull AndAlso UserSettings.LastUser.IsNotEmpty Then
                Return UserSettings.LastUser
            Else
                Return Environment.UserName
            End If
        End Get
    End Property

    Public Property UserState As UserState
    Public Property DontShowDeleteMessage As Boolean = False
    Public Property DontShowConflictMessage As Boolean = False
    Private _dbVersion As Version
    Public ReadOnly Property DbVersion As Version
        Get
            If _dbVersion Is Nothing Then
                Try
                    ' The first GSysVersion row decides the version. An empty table gives 0.0.0,
                    ' and a stored text such as 2.5.1 is parsed by the Version constructor.
                    Dim lastUpdate As GSysVersion = ProjektManagementDataStore.GSysVersion.FirstOrDefault
                    If lastUpdate.IsNull Then
                        _dbVersion = New Version(0, 0, 0)
                    Else
                        _dbVersion = New Version(lastUpdate.Version)
                    End If
                Catch ex As Exception
                    ' If the entity query fails, the version is read with a plain SQL query built
                    ' from the same connection info. It omits user name and password when
                    ' integrated security is set and a user id is present, and passes both
                    ' otherwise. When this also fails the field stays Nothing, so the next read
                    ' tries again.
                    Try
                        Dim sqlSettings As SqlSettings = If(CynoDorConfigConnectionInfo(False).IntegratedSecurity AndAlso Not String.IsNullOrEmpty(CynoDorConfigConnectionInfo(False).UserID), New SqlSettings(CynoDorConfigConnectionInfo(False).DataSource, CynoDorConfigConnectionInfo(False).InitialCatalog), New SqlSettings(CynoDorConfigConnectionInfo(False).DataSource, CynoDorConfigConnectionInfo(False).InitialCatalog, CynoDorConfigConnectionInfo(False).UserID, CynoDorConfigConnectionInfo(False).Password))
                        Dim sqlDataBase As New SqlDatabase(sqlSettings)
                        Dim version As String = sqlDataBase.ExecuteScalar("Select version from dbo.GSysVersion").ToString
                        _dbVersion = New Version(version)
                    Catch ex1 As Exception
                        Protocol?.Write(ex1)
                    End Try

                End Try
            End If
            Return _dbVersion
        End Get
    End Property
    Public ReadOnly Property DbVersionString As String
        Get
            ' Queries the table again on each read and compares the Type column with the
            ' UpdateStage names. A missing row, Release or any unknown type gives the bare
            ' version; Beta and Alpha add a suffix.
            Dim lastUpdate As GSysVersion = ProjektManagementDataStore.GSysVersion.FirstOrDefault
            If lastUpdate.IsNull OrElse lastUpdate.Type = UpdateStage.Release.ToString Then
                Return DbVersion.ToString
            ElseIf lastUpdate.Type = UpdateStage.Beta.ToString Then
                Return $"{DbVersion.ToString} (Beta)"
            ElseIf lastUpdate.Type = UpdateStage.Alpha.ToString Then
                Return $"{DbVersion.ToString} (Alpha)"
            End If
            Return DbVersion.ToString

        End Get
    End Property
    Public Property CopyObject As Object

    Public Property ApplicationType As ApplicationTypeEnum
    Private _debug As Debug
    Public ReadOnly Property Debug As Debug
        Get
            If _debug.IsNull Then
                ' The designer gets a Debug with no connection. Without WPF (Mono) the check fails: no designer.
                Dim inDesigner As Boolean
                Try
                    ' Designer detection is wrapped because it touches WPF types; a failure leaves
                    ' inDesigner False.
                    inDesigner = ViewModelBase.IsInDesignModeStatic
                Catch ex As Exception
                End Try
                If inDesigner Then
                    _debug = New Debug(CynoDorIni.DebugTypeEnum.None, "")
                Else
                    Try
                        ' Logs with the INI's debug type and the configured connection string. If
                        ' building it fails, for example because no configuration can be read,
                        ' file logging without a connection string is used.
                        _debug = New Debug(UserSettings.DebugType, CynoDorConfigEntityConnectionString)
                    Catch ex As Exception
                        _debug = New Debug(CynoDorIni.DebugTypeEnum.File, "")
                    End Try

                End If
            End If
            Return _debug
        End Get
    End Property

    Private _protocol As Protocol
    Public ReadOnly Property Protocol As Protocol
        Get
            If ObjectExtensions.IsNull(_protocol) Then
                ' Protocol and Message receive this instance so they can reach its paths and
                ' settings; each is created once and then reused.
                _protocol = New Protocol(Me)
            End If
            Return _protocol
        End Get
    End Property

    Private _message As Message
    Public ReadOnly Property Message As Message
        Get
            If ObjectExtensions.IsNull(_message) Then
                _message = New Message(Me)
            End If
            Return _message
        End Get
    End Property

    Private _accessLog As AccessLogging
    Public ReadOnly Property AccessLog As AccessLogging
        Get
            If _accessLog Is Nothing Then
                ' Built with the entity connection string at first use; RefreshConnection does not
                ' replace this object.
                _accessLog = New AccessLogging(CynoDorConfigEntityConnectionString)
            End If
            Return _accessLog
        End Get

    End Property

    Private _customer As Customer
    Public ReadOnly Property Customer As Customer
        Get
            If _customer Is Nothing Then
                _customer = New Customer()
            End If
            Return _customer
        End Get

    End Property

    Public Property UseEnhancedRendering As Boolean
        Get
            ' Not cached: each read queries the metadata, with True passed to ConvertTo as the
            ' default, unlike the False of the other flags below.
            Return ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.UseEnhancedRendering).ConvertTo(Of Boolean)(True)
        End Get
        Set(value As Boolean)
            ' The setter opens its own BL in a Using block, so the write is saved and the data
            ' store disposed right away, independent of any other open store.
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.UseEnhancedRendering, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
        End Set
    End Property

    Public Property UseGroupFolders As Boolean
        Get
            Return ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.UseGroupFolders).ConvertTo(Of Boolean)(False)
        End Get
        Set(value As Boolean)
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.UseGroupFolders, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
        End Set
    End Property
    Public Property LockFullLicensesForInfoUsers As Boolean
        Get
            Return ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.LockFullLicensesForInfoUsers).ConvertTo(Of Boolean)(False)
        End Get
        Set(value As Boolean)
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.LockFullLicensesForInfoUsers, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
        End Set
    End Property

    Public Property IsLocked As Boolean
        Get
            Return ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.IsLocked).ConvertTo(Of Boolean)(False)
        End Get
        Set(value As Boolean)
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.IsLocked, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
        End Set
    End Property

    Private _useDbSearch As Boolean?
    Public Property UseDbSearch As Boolean
        Get
            ' Cached after the first read, and the setter saves to the database before updating
            ' the cache. Later reads of this instance therefore do not query again, and changes
            ' made by other clients are not seen.
            If Not _useDbSearch.HasValue Then
                _useDbSearch = ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.UseDbSearch).ConvertTo(Of Boolean)(False)
            End If
            Return _useDbSearch.Value
        End Get
        Set(value As Boolean)
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.UseDbSearch, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
            _useDbSearch = value
        End Set
    End Property

    Private _useAuthSelection As Boolean?
    Public Property UseAuthSelection As Boolean
        Get
            ' Same caching as UseDbSearch: read once, then kept in sync only by this setter.
            If Not _useAuthSelection.HasValue Then
                _useAuthSelection = ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.UseAuthSelection).ConvertTo(Of Boolean)(False)
            End If
            Return _useAuthSelection.Value
        End Get
        Set(value As Boolean)
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.UseAuthSelection, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
            _useAuthSelection = value
        End Set
    End Property

    Public Property LogoPath As String
        Get
            ' Read directly from the metadata on every access, with no default.
            Return ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.LogoPath)
        End Get
        Set(value As String)
            Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.LogoPath, value, False)
                projektManagementDataStoreBL.SaveChanges()
            End Using
        End Set
    End Property

    Private _lockMessage As String
    Public Property LockMessage As String
        Get
            ' An empty message in the database is replaced by a default text, which is also
            ' written back so other clients then read the same message.
            If String.IsNullOrEmpty(_lockMessage) Then
                _lockMessage = ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.CynoDorLockMessage)
                If String.IsNullOrEmpty(_lockMessage) Then
                    _lockMessage = "CynoDor ist im Moment gesperrt."
                    Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                        projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.CynoDorLockMessage, _lockMessage, False)
                        projektManagementDataStoreBL.SaveChanges()
                    End Using
                End If
            End If
            Return _lockMessage
        End Get
        Set(value As String)
            ' The database is written only when the value differs from the cached one, so setting
            ' the same value again causes no round trip.
            If _lockMessage <> value Then
                _lockMessage = value
                Using projektManagementDataStoreBL As ProjektManagementDataStoreBL = Me.ProjektManagementDataStoreBL
                    projektManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.CynoDorLockMessage, value, False)
                    projektManagementDataStoreBL.SaveChanges()
                End Using

            End If
        End Set
    End Property
    Private _dbTabPath As String

    Public ReadOnly Property DbTabPath As String
        Get
            ' The folder sits under Helper.GetAppDataPath beside the INI and is created on first
            ' read.
            If _dbTabPath.IsEmpty Then
                _dbTabPath = Path.Combine(Helper.GetAppDataPath, "dbTabFiles")
                If Not Directory.Exists(_dbTabPath) Then
                    Directory.CreateDirectory(_dbTabPath)
                End If
            End If
            Return _dbTabPath
        End Get
    End Property

    ''' <summary>
    ''' ComputerName and ClientUserName are read once when the instance is built and feed the
    ''' dynamic session id.
    ''' </summary>
    Public ReadOnly Property ComputerName As String = Environment.MachineName Implements IAppInfo.ComputerName
    Public ReadOnly Property ClientUserName As String = Environment.UserName


    Private Shared Property InitialWebProxy As Net.IWebProxy
    ''' <summary>
    ''' Handler for Config.HasSaved that forwards to RefreshConfig.
    ''' </summary>
    Private Sub RefreshConfigInternal(sender As Object, e As EventArgs)
        RefreshConfig()
    End Sub

    ''' <summary>
    ''' Clears the loaded configuration and the caches derived from it, so the next reads load
    ''' Config from disk and build a new connection. It also drops the license log directory, whose
    ''' name depends on the database.
    ''' </summary>
    Public Sub RefreshConfig()
        _config = Nothing
        _licenseLogDirectory = Nothing
        RefreshConnection()
    End Sub

    ''' <summary>
    ''' Only the management name and connection caches are cleared, so a changed management entry in
    ''' the INI or in Config takes effect on the next read.
    ''' </summary>
    Public Sub RefreshConnection()
        _cynoDorManagementName = Nothing
        _cynoDorConfigEntityConnectionString = Nothing
        _cynoDorConfigConnectionInfo = Nothing
    End Sub

    ''' <summary>
    ''' Clears what depends on AppPath through Config; the management name is kept because it comes
    ''' from the INI.
    ''' </summary>
    Private Sub ResetAppPath()
        _config = Nothing
        _cynoDorConfigConnectionInfo = Nothing
        _cynoDorConfigEntityConnectionString = Nothing
    End Sub


    Public Sub SetDefaultWebProxy()
        Try
            ' A proxy stored in the database wins. Without one, the proxy captured by the first
            ' GetInfo is restored, so switching the database setting off undoes an earlier
            ' override. Expect100Continue is then turned off for all later HTTP requests of the
            ' process.
            Dim proxy = ProjektManagementDataStoreBL.GetProxy()
            If Not proxy.IsNull Then
                Debug.Write($"Proxy setzen", "SetDefaultWebProxy")
                Net.WebRequest.DefaultWebProxy = proxy

                Net.WebRequest.DefaultWebProxy = proxy
            Else
                Net.WebRequest.DefaultWebProxy = InitialWebProxy
                Net.WebRequest.DefaultWebProxy = InitialWebProxy
            End If
            Net.ServicePointManager.Expect100Continue = False
        Catch ex As Exception
            Protocol?.Write(ex)
        End Try
    End Sub

    Private _licenseServerConfigConnectionInfo As EntityConnectionInfo
    Private ReadOnly Property LicenseServerConfigConnectionInfo As EntityConnectionInfo
        Get
            ' Cached separately from the main connection info and not cleared by RefreshConfig or
            ' RefreshConnection.
            If _licenseServerConfigConnectionInfo Is Nothing Then

                _licenseServerConfigConnectionInfo = DbConfig(False).ToEntityConnectionInfo
            End If
            Return _licenseServerConfigConnectionInfo
        End Get
    End Property

    Public ReadOnly Property LicenseServerProjektManagementDataStoreBL As ProjektManagementDataStoreBL
        Get
            ' A new BL on each read, built on the connection info cached above.
            Return New ProjektManagementDataStoreBL(New CynoDor_ProjektManagementDataStore(LicenseServerConfigConnectionInfo.EntityConnectionString))
        End Get
    End Property

    Public ReadOnly Property LicenseServiceClient As LicenseServiceClient


        Get
            ' A new WCF client is built on every read, so each caller gets its own instance.
            Dim builder = New EndpointAddressBuilder With {
                    .Uri = New Uri("http://license.example/LicenseService/CynoDor.LicenseService.LicenseService.svc")
                }
            Dim address As EndpointAddress = builder.ToEndpointAddress

            ' Responses up to 131072 bytes (128 KiB) are accepted; a larger reply from the license
            ' service is rejected by the binding.
            Dim binding As New BasicHttpBinding With {.MaxReceivedMessageSize = 131072}
            Return New LicenseServiceClient(binding, address)
        End Get
    End Property

    ''' <summary>
    ''' Deletes the user app data entry <paramref name="key"/> of every user (006's installer: ReactivateHint).
    ''' </summary>
    Public Sub UserAppData_DeleteForAllUsers(key As String)
        Using pmds As ProjektManagementDataStoreBL = ProjektManagementDataStoreBL
            ' Keys are matched regardless of case by lowering both sides. ToList copies the
            ' matches first, so entries can be deleted while looping, and the single SaveChanges
            ' at the end stores all deletions together.
            For Each uad As UserAppData In pmds.DataStore.UserAppData.Where(Function(d) d.Key.ToLower = key.ToLower).ToList()
                pmds.DeleteObject(uad)
            Next
            pmds.SaveChanges()
        End Using
    End Sub

    Public Sub ShowHelp(topicId As Integer, Optional helpConfigName As String = "CynoDor")
        ' The URL combines the help configuration, the help version from the INI, the UI
        ' culture and the topic. For example .../help/CynoDor/5/de-DE/1200. Process.Start
        ' opens it with the default browser.
        Dim url As String = $"https://help.example/cynodor-lib/api/help/{helpConfigName}/{HelpVersion}/{System.Globalization.CultureInfo.CurrentUICulture.Name}/{topicId}"
        Process.Start(url)
    End Sub

    ''' <summary>
    ''' Explicit implementation of IAppInfo.SessionId that returns the public SessionId, so both
    ''' always give the same value.
    ''' </summary>
    Private ReadOnly Property IAppInfo_SessionId As String Implements IAppInfo.SessionId
        Get
            Return SessionId
        End Get
    End Property
End Class
