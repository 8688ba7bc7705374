Imports System.Data.Entity.Core.Objects
Imports System.IO
Imports System.Windows
Imports CynoDor.Developer
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.Management.Client.DatabaseManagement
Imports CynoDor.Project.Management.Client.Licenses
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.Management.Client.Settings
Imports CynoDor.Project.Management.Client.Update.ViewModel
Imports CynoDor.Project.Management.Client.Windows
Imports CynoDor.Project.Managementdata
Imports CynoDor.Project.Managementdata.EntityExtensions
Imports CynoDor.Project.Management.Shared
Imports License = CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project2.ConfigTables
Imports CynoDor.Project2.Fehler
Imports CynoDor.Project2.CynoDor
Imports CynoDor.Project2.CynoDorWrapper
Imports CynoDor.Project2.Manager
Imports CynoDor.Project2.MITools
Imports CynoDor.Project2.Ribbon
Imports CynoDor.Project2.Windows
Imports CynoDor.SharedUI.Windows.TaskDialog
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Extensions
Imports Message = CynoDor.Project2.Fehler.Message
Imports Protocol = CynoDor.Project2.Fehler.Protocol

Partial Public Class MapBasicEntryPoints
    ''' <summary>
    ''' Professional is the first member, so it is also the value of an unset field. MapInfoType
    ''' relies on this to tell that no runtime edition has been detected yet.
    ''' </summary>
    Private Enum MapInfoTypeEnum
        Professional
        Runtime
    End Enum

    ''' <summary>
    ''' Allows only one groupcollection having grouplocked groups!
    ''' </summary>
    Private Shared _groupHandler As GroupHandler
    ''' <summary>
    ''' The instance is created on first read and then shared. Both collection load methods write
    ''' its RecentlyAddedGroupIds, and ExecuteAutoStartMacro reads them, so auto-start macros target
    ''' the groups of the last successful load.
    ''' </summary>
    Private Shared ReadOnly Property GroupHandler As GroupHandler
        Get
            If _groupHandler Is Nothing Then _groupHandler = New GroupHandler()
            Return _groupHandler
        End Get
    End Property

    Private Shared _groupCollectionName As String
    ''' <summary>
    ''' Reading never yields an empty name: a null or empty backing field is replaced with
    ''' "Standard" on read. After CloseGroupCollection sets it to Nothing, the next read returns
    ''' "Standard", and ManagementBL calls receive that name.
    ''' </summary>
    Public Shared Property GroupCollectionName As String
        Get
            If String.IsNullOrEmpty(_groupCollectionName) Then _groupCollectionName = "Standard"
            Return _groupCollectionName
        End Get
        Set(value As String)
            _groupCollectionName = value
        End Set
    End Property

    Private Shared _user As User
    ''' <summary>
    ''' The setter copies the value into Globals.AppInfo.User, so both places hold the same user.
    ''' CheckLicense builds LicenseBL from Globals.AppInfo.User, while the other methods use this
    ''' property. ClearUser and an unknown name in InitUser clear both.
    ''' </summary>
    Private Shared Property User As User
        Get
            Return _user
        End Get
        Set(value As User)
            _user = value
            Globals.AppInfo.User = value
        End Set
    End Property
    ''' <summary>
    ''' Set from the selected, loaded or saved collection's user group and passed to ManagementBL
    ''' when saving and closing. ShowGroupCollectionChooser uses it to find the current collection
    ''' by user group instead of by user.
    ''' </summary>
    Private Shared Property Usergrp As UserGroup
    Private Shared _managerRibbonBl As ManagerRibbon.ManagerRibbonBl
    ''' <summary>
    ''' Created on first read and shared. It is handed to RibbonBL when a collection is closed and
    ''' unloaded in Unload.
    ''' </summary>
    Private Shared ReadOnly Property ManagerRibbonBl As ManagerRibbon.ManagerRibbonBl
        Get
            If _managerRibbonBl.IsNull() Then _managerRibbonBl = New ManagerRibbon.ManagerRibbonBl()
            Return _managerRibbonBl
        End Get
    End Property
    Private Shared _mapInfoVersion As Integer
    ''' <summary>
    ''' Turns the host version string into hundredths, computed while the cached field is still 0.
    ''' "15.0" and "12.5" are mapped directly. Other strings are parsed with the en-US culture, so a
    ''' dot is read as the decimal separator whatever the user's locale: "16.0" gives 16.0 × 100 =
    ''' 1600. DisableTools compares this number with the INI value and passes it to MiToolDisabler.
    ''' </summary>
    Private Shared ReadOnly Property MapInfoVersion As Integer
        Get
            If _mapInfoVersion = Nothing Then
                Select Case Globals.Info.AppGis.Version
                    Case "15.0"
                        _mapInfoVersion = 1500
                    Case "12.5"
                        _mapInfoVersion = 1250
                    Case Else
                        _mapInfoVersion = _
                         Integer.Parse(Double.Parse(Globals.Info.AppGis.Version,
                                                    Globalization.CultureInfo.GetCultureInfoByIetfLanguageTag("en-US")) * 100)
                End Select
            End If
            Return _mapInfoVersion
        End Get
    End Property

    Private Shared _mapInfoType As MapInfoTypeEnum
    ''' <summary>
    ''' Becomes Runtime once the host application name contains "runtime". Because Professional is
    ''' also the unset value, the name check runs again on every read while the result is
    ''' Professional; only Runtime stays cached.
    ''' </summary>
    Private Shared ReadOnly Property MapInfoType As MapInfoTypeEnum
        Get
            If _mapInfoType = MapInfoTypeEnum.Professional Then
                If Globals.Info.AppGis.Name.ContainsIc("runtime") Then
                    _mapInfoType = MapInfoTypeEnum.Runtime
                Else
                    _mapInfoType = MapInfoTypeEnum.Professional
                End If
            End If
            Return _mapInfoType
        End Get
    End Property

    Private Shared _licenseLogManager As License.LicenseLogManager
    ''' <summary>
    ''' The single registry of license log entries for this session. CheckLicense adds entries and
    ''' FreeLicense removes them by application name.
    ''' </summary>
    Private Shared ReadOnly Property LicenseLogManager As License.LicenseLogManager
        Get
            'Hier muss als Eigenschaft der LicenseLogManager gespeichert sein, 
            'da hier sonst die ProjectErrors nicht korrekt funktionieren
            If _licenseLogManager Is Nothing Then _licenseLogManager = New License.LicenseLogManager()
            Return _licenseLogManager
        End Get
    End Property

    Private Shared _developer2Entrypoints As Developer2.EntryPoints
    ''' <summary>
    ''' Created on first read, so every method in the Developer2 region delegates to the same
    ''' instance.
    ''' </summary>
    Private Shared ReadOnly Property Developer2Entrypoints As Developer2.EntryPoints
        Get
            If _developer2Entrypoints.IsNull() Then _developer2Entrypoints = New Developer2.EntryPoints()
            Return _developer2Entrypoints
        End Get
    End Property

    ''' <summary>
    ''' Erzeugt eine neue Objektverwaltung
    ''' </summary>
    Public Shared Sub NewMainWindow()
        ' Does nothing while no groups are loaded. Otherwise it opens the management window for
        ' the loaded groups and the current collection name. The data store is disposed after the
        ' call returns, and errors are shown instead of propagated.
        Try
            If Globals.AppInfo.Groups Is Nothing Then Exit Sub

            Using ds As Global.CynoDor.Project.Management.Shared.ProjektManagementDataStoreBL =
                    Globals.Info.ProjektManagementDataStoreBL
                Dim Man As New ManagementBL(Globals.AppInfo.Groups)
                Man.NewMainWindow(ds, GroupCollectionName)
            End Using
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Implements functionality for UI Button, to release actual logged product license in database
    ''' </summary>
    Public Shared Sub DebugClearLicense()
        ' Repeats the release sequence that ShowLoginWindow runs before login. The four named
        ' product licenses are removed from the license log manager, then the shared license log
        ' cleanup runs.
        FreeLicense("CynoDor")

        FreeLicense("ALKIS")

        FreeLicense("CynoDor_City")
        FreeLicense("CynoDor_City_F")

        ClearLicense()
    End Sub

    ''' <summary>
    ''' Zeigt das Loginfenster an.
    ''' </summary>
    ''' <param name="loginName">Der angemeldete Benutzer</param>
    ''' <returns>True bei Erfolgs
    ''' </returns>
    Public Shared Function ShowLoginWindow(ByRef refGroupCollectionName As String, _
                                           ByRef loginName As String, _
                                           ByRef accessRights As Short, _
                                           ByRef applicationType As Short) As Boolean
        ' The checks run in a fixed order before any user is resolved: connection settings,
        ' database, application path, first-login setup, then customer ID. Each can throw, for
        ' example when the database dialog is cancelled. The catch below then shows the error and
        ' returns False, and the Finally writes the END debug marker on every path.
        Try
            Globals.Info?.Debug?.Write("CheckConnectionSettings",
                           "MapbasicEntryPoints:ShowLoginWindow")
            ' May open the database management dialog and throws when it is cancelled, so the
            ' later checks only run against a confirmed connection.
            CheckConnectionSettings()

            Globals.Info?.Debug?.Write("CheckDataBase",
                           "MapbasicEntryPoints:ShowLoginWindow")
            CheckDataBase()

            Globals.Info?.Debug?.Write("CheckAppPath",
                           "MapbasicEntryPoints:ShowLoginWindow")
            CheckAppPath()

            Globals.Info?.Debug?.Write("CheckFirstLogin",
                           "MapbasicEntryPoints:ShowLoginWindow")
            ' Runs after the database and path checks, so first-time setup writes users, groups
            ' and the program path into a database that has already been checked.
            CheckFirstLogin()

            Globals.Info?.Debug?.Write("CheckCustomerID",
                           "MapbasicEntryPoints:ShowLoginWindow")
            CheckCustomerID()

            'kill all licenses from it's process id if IsUernameCynoDor=false
            Globals.Info?.Debug?.Write("FreeLicense",
                           "MapbasicEntryPoints:ShowLoginWindow")

            ' Removes any license log entries held under these product names in this process, so
            ' the new login starts without them.
            FreeLicense("CynoDor")

            FreeLicense("ALKIS")

            FreeLicense("CynoDor_City")
            FreeLicense("CynoDor_City_F")

            'check all licenses from process id if not match in sessionid clear license
            Globals.Info?.Debug?.Write("ClearLicense",
                           "MapbasicEntryPoints:ShowLoginWindow")
            ClearLicense()

            Globals.Info?.Debug?.Write("CheckIsLocked",
                           "MapbasicEntryPoints:ShowLoginWindow")

            ' A locked database writes and opens the lock page, then ends the process with exit
            ' code 1 before any user is logged in.
            If Globals.AppInfo.IsLocked Then
                CheckIsLocked()
                Environment.[Exit](1)
                Return False
            End If

            Globals.Info?.Debug?.Write("winUserRights",
                           "MapbasicEntryPoints:ShowLoginWindow")

            Dim windowsUser = Environment.UserName
            ' Automatic login by Windows account applies only when the user's app data flags
            ' IsWinUserRights as True and no separate DB user name is stored. An unconvertible
            ' flag counts as False and a missing name as empty. Example: flag "True" with
            ' DBUserName "" gives True; the same flag with DBUserName "sql1" gives False.
            Dim isWinUserRights = UserAppDataBL.GetUserAppDataValue(windowsUser, UserAppDataKey.IsWinUserRights).
                ConvertTo(Of Boolean)(False) AndAlso _
                UserAppDataBL.GetUserAppDataValue(windowsUser, UserAppDataKey.DBUserName).
                ConvertTo(Of String)("").Trim().IsEmpty

            Dim loadedGroupCollectionId As String = String.Empty
            Dim showAllUsersMessage = True

            ' The two last-user login types force automatic login as the user last stored in the
            ' settings, with the stored collection ID, and suppress the all-users message for this
            ' login.
            Select Case Globals.Info.UserSettings.LoginType
                Case CynoDorIni.LoginTypeEnum.ByLastUser, _
                     CynoDorIni.LoginTypeEnum.ByLastUserAndGroupCollection
                    showAllUsersMessage = False
                    isWinUserRights = True
                    windowsUser = Globals.Info.UserSettings.LastUser
                    loadedGroupCollectionId = Globals.Info.UserSettings.LoadGroupCollectionId
            End Select
            ' Reset right after it is read, so a last-user login applies to one start only. Later
            ' starts use Windows-rights login unless the type is set again.
            Globals.Info.UserSettings.LoginType = CynoDorIni.LoginTypeEnum.ByWindowsRights

            Dim userNameFromAlias As String

            ' Without Windows rights, an alias registered for the Windows account can still enable
            ' automatic login under the database user name it maps to.
            If isWinUserRights = False Then
                userNameFromAlias = UserAppDataBL.GetUserNameFromAlias(windowsUser)
                If userNameFromAlias.IsNotEmpty() Then
                    isWinUserRights = True
                    windowsUser = userNameFromAlias
                End If
            End If

            Globals.Info?.Debug?.Write("BEGIN",
                           "MapbasicEntryPoints:ShowLoginWindow")

            ' The automatic path is taken only while no user is logged in; if a user already
            ' exists, the dialog is shown even with Windows rights. loginName is set before
            ' InitUser, which reports its own errors and leaves User as Nothing on failure, hence
            ' the check that returns False.
            If isWinUserRights AndAlso User.IsNull() Then
                loginName = windowsUser
                InitUser(windowsUser)
                If User.IsNull() Then Return False

                ' Without an ID from the settings, the user's configured start collection is used.
                If loadedGroupCollectionId.IsEmpty() Then
                    loadedGroupCollectionId =
                        User.GetStartGroupCollection(False)
                End If

                ' "AutoStart" is a marker value, replaced by the ID stored as the last loaded
                ' collection.
                If loadedGroupCollectionId = "AutoStart" Then

                    loadedGroupCollectionId = Globals.Info.UserSettings.LastGroupCollectionId
                End If
                SetLoginParams(loadedGroupCollectionId, accessRights, applicationType)
                ShowAdminMessage()

                If showAllUsersMessage Then
                    MapBasicEntryPoints.ShowAllUsersMessage()
                End If

                ' On the automatic path the name passed back is the current collection name, which
                ' reads "Standard" when none is set.
                refGroupCollectionName = GroupCollectionName

                Return True
            Else
                ' On the interactive path the login window is owned by the GIS window and shown
                ' modally, and its result becomes the return value.
                Dim w As New LoginWindow()
                Globals.Info.SetWindowOwnerGis(w)
                w.ShowDialog()

                If w.CynoDorDialogResult = True Then
                    loginName = w.LoginName

                    ' When the dialog supplies a start collection, its name and ID are used.
                    ' Otherwise the name passed back is empty, while loadedGroupCollectionId keeps
                    ' any ID taken from the settings above.
                    If w.CynoDorAutoStartGroupCollection.IsNotNull() _
                        AndAlso w.CynoDorAutoStartGroupCollection.Id.IsNotEmpty() Then
                        refGroupCollectionName = w.CynoDorAutoStartGroupCollection.Name
                        loadedGroupCollectionId = w.CynoDorAutoStartGroupCollection.Id
                    Else
                        refGroupCollectionName = ""
                    End If

                    If loadedGroupCollectionId = "AutoStart" Then
                        loadedGroupCollectionId = Globals.Info.UserSettings.LastGroupCollectionId
                    End If

                    SetLoginParams(loadedGroupCollectionId, accessRights, applicationType)
                    ShowAdminMessage()

                    If showAllUsersMessage Then
                        MapBasicEntryPoints.ShowAllUsersMessage()
                    End If
                End If

                ' When the dialog is cancelled, no ByRef argument is changed and no login
                ' parameters are set.
                Return w.CynoDorDialogResult
            End If

        Catch ex As Exception
            Message.Show(ex)
            Return False
        Finally
            Globals.Info?.Debug?.Write("END",
                           "MapbasicEntryPoints:ShowLoginWindow")
        End Try
    End Function

    ''' <summary>
    ''' Prüft, ob ein Kundenschlüssel vorhanden ist.
    ''' Anderfalls wird versucht, diesen über das Internet zu holen.
    ''' </summary>
    Private Shared Sub CheckCustomerID()
        ' When no customer ID exists, the registration dialog asks for a key that LicenseBL
        ' exchanges for an ID. Endpoint-not-found and protocol failures get one retry if
        ' AddProxyServer returns True; otherwise the original exception is rethrown to
        ' ShowLoginWindow. A non-empty ID is stored and the license updated; an empty result
        ' changes nothing.
        Dim strCustomerID = Globals.AppInfo.Customer.ID

        If String.IsNullOrEmpty(strCustomerID) Then
            Dim win As New RegistrationWindow()
            Globals.Info.SetWindowOwnerGis(win)

            If win.ShowDialog() Then
                Dim regKey = win.RegistrationKey
                Dim license As New License.LicenseBL()
                Dim customerID As String

                Try
                    customerID = license.GetCustomerID(regKey)
                Catch ex As ServiceModel.EndpointNotFoundException
                    ' AddProxyServer returns True whenever the user agrees to configure a proxy,
                    ' even if the proxy dialog is then cancelled. So exactly one more attempt
                    ' follows, and a second failure is not caught here.
                    If AddProxyServer(ex) Then
                        customerID = license.GetCustomerID(regKey)
                    Else
                        Throw
                    End If
                Catch ex As ServiceModel.ProtocolException
                    If AddProxyServer(ex) Then
                        customerID = license.GetCustomerID(regKey)
                    Else
                        Throw
                    End If
                End Try

                If Not String.IsNullOrEmpty(customerID) Then
                    Globals.AppInfo.Customer.ID = customerID
                    license.UpdateLicense()
                End If
            End If
        End If

        ' Read again because registration may have set the ID. If it is still empty, importing the
        ' license file is the remaining way to obtain one.
        strCustomerID = Globals.AppInfo.Customer.ID

        'zusätzlich: wenn keine Lizenzdatei dann wird CynoDor beendet
        If String.IsNullOrEmpty(strCustomerID) Then
            Dim license As New License.LicenseBL()
            license.ImportLicenseFile()
        End If
    End Sub

    ''' <summary>
    ''' Decides from the exception returned by GetFirstException whether to offer proxy
    ''' configuration. A WebException leads to a question only when it is an HTTP protocol error
    ''' with status 407, Proxy Authentication Required; any other WebException returns False without
    ''' asking. Any non-Web exception asks with a general connection message. After Yes, the proxy
    ''' dialog opens, and on confirmation the default web proxy is applied. Errors inside are logged
    ''' and yield False.
    ''' </summary>
    Private Shared Function AddProxyServer(ByVal ex As Exception) As Boolean
        Try
            Dim addProxy = False
            Dim innerException = GetFirstException(ex)

            If TypeOf innerException Is System.Net.WebException Then
                Dim webException = DirectCast(innerException, System.Net.WebException)

                If webException.Status = System.Net.WebExceptionStatus.ProtocolError Then
                    ' TryCast gives Nothing when the response is not an HTTP response, and the
                    ' question is then skipped.
                    Dim response = TryCast(webException.Response, System.Net.HttpWebResponse)

                    If response.IsNotNull() Then
                        If response.StatusCode = System.Net.HttpStatusCode.ProxyAuthenticationRequired Then
                            Dim msg = $"Es konnte keine Verbindung zum CynoDor Lizenzserver über Ihren Proxy aufgebaut werden.{Environment.NewLine}Möchten Sie einen Proxy konfigurieren?"

                            If MessageBoxYesNo(msg, title:=Nothing, TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                                addProxy = True
                            End If
                        End If
                    End If
                End If
            Else
                Dim msg = $"Es konnte keine Verbindung zum CynoDor Lizenzserver aufgebaut werden.{Environment.NewLine}Möchten Sie einen Proxy konfigurieren?"

                If MessageBoxYesNo(msg, title:=Nothing, TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                    addProxy = True
                End If
            End If

            If addProxy Then
                Dim win As New ProxySettingsWindow()

                Globals.Info.SetWindowOwnerGis(win)

                If win.ShowDialog() Then Globals.AppInfo.SetDefaultWebProxy()

                Return True
            End If
        Catch ex2 As Exception
            Protocol.Write(ex2)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The FirstLogin flag defaults to True when it is missing or unconvertible, so a fresh
    ''' database gets its setup. Default groups and the Administrator account are created only when
    ''' no user exists, and the program path only when no file path exists. The flag is then stored
    ''' as False, so the block runs once per database.
    ''' </summary>
    Private Shared Sub CheckFirstLogin()
        Using ds = Globals.Info.ProjektManagementDataStoreBL
            '-------------------------------------------------------------------------------
            'wird nur einmal bei Installation gemacht
            If ds.GetCynoDorMetaData(CynoDorMetaDataKey.FirstLogin).ConvertTo(Of Boolean)(True) Then
                If ds.DataStore.User.Count() = 0 Then
                    ds.CreateUserGroup("Administratoren", True)

                    ' The Administrator account joins the "Jeder" group; the "Administratoren"
                    ' group is created here without members.
                    Dim JederGruppe = ds.CreateUserGroup("Jeder", True)
                    Dim admin = ds.CreateUser("Administrator", "Administrator", True, True, True)
                    ds.AddUserToUserGroup(admin, JederGruppe, True)
                End If

                If ds.DataStore.FilePath.Count() = 0 Then
                    Dim pDs As New PathBL(ds.DataStore)
                    Dim fp = pDs.CreateFilePath("Programmpfad", Globals.Info.AppPath)
                    pDs.AddToFilePath(fp, True)
                End If

                ds.SetCynoDorMetaData(CynoDorMetaDataKey.FirstLogin, False.ToString(), False)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The stored general IsShowHintsEnabled value is read as a hide flag. True suppresses the
    ''' window, while a missing value falls back to "False" and the window shows. It opens
    ''' non-modally, owned by the GIS window.
    ''' </summary>
    Private Shared Sub ShowHintWindow()
        Dim user = Globals.AppInfo.User
        Dim config = UserAppDataBL.GetUserAppData(user, UserAppDataKey.IsShowHintsEnabled,
                                                  ApplicationNameKey.General)
        Dim hideHint = config.FirstOrDefault("False").ConvertTo(Of Boolean)(False)

        If Not hideHint Then
            Dim w As New HintWindow(user)
            Globals.Info.SetWindowOwnerGis(w)
            w.Show()
        End If
    End Sub

    ''' <summary>
    ''' The disabler runs only when the MapInfo version stored in the INI differs from the detected
    ''' one, and the detected version is stored afterwards, so disabling happens once per version.
    ''' If the disabler throws, the stored version stays unchanged, the next call tries again, and
    ''' the error is shown.
    ''' </summary>
    Private Shared Sub DisableTools()
        Try
            If Globals.AppInfo.IniMiVersion = MapInfoVersion Then Exit Sub

            Globals.Info.Debug.Write("DisableTools", "Cynodor")
            Dim disabler As New MiToolDisabler("Mapinfo", MapInfoType.ToString, MapInfoVersion.ToString)
            disabler.DisableTools()
            Globals.AppInfo.IniMiVersion = MapInfoVersion
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gibt die Message für alle User aus
    ''' </summary>
    Private Shared Sub ShowAllUsersMessage()
        ' Project and ALKIS-only application types read the project keys; both city types read the
        ' city keys. A message appears only when its flag parses as Boolean True and its text is
        ' non-empty. Other application types show nothing.
        Using ds = Globals.Info.ProjektManagementDataStoreBL
            Select Case Globals.AppInfo.ApplicationType
                Case ApplicationTypeEnum.CynoDor, ApplicationTypeEnum.CynoDorAlkisOnly
                    'Projektlizenzen
                    Dim allUsersMessage As Boolean

                    If _
                        Boolean.TryParse(ds.GetCynoDorMetaData(CynoDorMetaDataKey.IsProjectAllUsersMessage),
                                         allUsersMessage) AndAlso allUsersMessage Then
                        Dim messageValue = ds.GetCynoDorMetaData(CynoDorMetaDataKey.ProjectAllUsersMessage)

                        If Not String.IsNullOrEmpty(messageValue) Then _
                            MessageBoxOk(messageValue, TaskDialogIcon.ShieldBlueBar)
                    End If
                Case ApplicationTypeEnum.CynoDor_City, ApplicationTypeEnum.CynoDor_City_F
                    'Kommunallizenz
                    Dim allUsersMessage As Boolean

                    If _
                        Boolean.TryParse(ds.GetCynoDorMetaData(CynoDorMetaDataKey.IsCityAllUsersMessage),
                                         allUsersMessage) AndAlso allUsersMessage Then
                        Dim messageValue = ds.GetCynoDorMetaData(CynoDorMetaDataKey.CityAllUsersMessage)

                        If Not String.IsNullOrEmpty(messageValue) Then _
                            MessageBoxOk(messageValue, TaskDialogIcon.ShieldBlueBar)
                    End If
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Gibt die Message für den Admin aus
    ''' </summary>
    Private Shared Sub ShowAdminMessage()
        ' Runs only for administrators. It compares database and program versions, then starts the
        ' update check on a separate thread when the data store reports that this user may update.
        ' Errors are wrapped with an update-service message and shown, without stopping the login.
        If User.Admin Then
            Try
                CheckVersion()

                Using ds = Globals.Info.ProjektManagementDataStoreBL
                    If ds.CanUpdate(User.Name) Then GetUpdateMessageAsync()
                End Using
            Catch ex As Exception
                Message.Show(New Exception("Es ist ein Fehler beim Zugriff auf den Updateservice aufgetreten.", ex))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Vergleicht die Version des GSys mit der Version des Programms
    ''' </summary>
    Private Shared Sub CheckVersion()
        ' The first GSysVersion row supplies the type passed to UpdateDatabase; with no row the
        ' type is Nothing. A version mismatch shows a support hint, and any failure is only
        ' logged.
        Try
            Dim gsysVersion = Globals.Info.ProjektManagementDataStore.GSysVersion.FirstOrDefault
            Dim updater As New UpdateDatabase(Globals.AppInfo.CynoDorConfigConnectionInfo(False), gsysVersion?.Type)

            If updater.AreVersionsDifferent() Then MessageBoxOk(
                $"Die Datenbankversion unterscheidet sich von der CynoDor-Version. {Environment.NewLine}Bitte wenden Sie sich an den Support.",
                TaskDialogIcon.ShieldBlueBar)
        Catch ex As Exception
            Protocol.Write(ex)
        End Try
    End Sub

    Private Shared Sub GetUpdateMessageAsync()
        ' GetUpdateMessage runs on a new thread, so the login path returns without waiting for the
        ' update service.
        Dim th As New System.Threading.Thread(AddressOf GetUpdateMessage)
        th.Start()
    End Sub

    ''' <summary>
    ''' Holt die Updates-Message
    ''' </summary>
    Private Shared Sub GetUpdateMessage()
        Try
            ' The worker is initialised with the application name, the customer ID, and the server
            ' and database taken from DbConfig. The cast throws when DbConfig is not a
            ' Serializer.SqlServer, and that error is shown wrapped like any update-service
            ' failure. An empty update message shows nothing.
            Dim updateWorker As New CynoDorUpdateWorker(Globals.AppInfo.Config.UpdateStage)
            updateWorker.Init(False, Globals.AppInfo.AppName, Globals.AppInfo.Customer.ID,
                              CType(Globals.Info.DbConfig, Serializer.SqlServer).Server,
                              CType(Globals.Info.DbConfig, Serializer.SqlServer).Database)
            Dim updatemessage = updateWorker.GetDetailedUpdateMessage()

            If Not String.IsNullOrEmpty(updatemessage) Then MessageBoxOk(updatemessage, TaskDialogIcon.ShieldBlueBar)
        Catch ex As Exception
            Message.Show(New Exception("Es ist ein Fehler beim Zugriff auf den Updateservice aufgetreten.", ex))
        End Try
    End Sub

    ''' <summary>
    ''' Zeigt die Info Seite an.
    ''' </summary>
    Public Shared Sub ShowAboutWindow()
        Try
            Dim w As New AboutWindow(Reflection.Assembly.GetExecutingAssembly())
            Dim ag = Globals.Info.AppGis

            Dim applicationType As String
            Dim applicationRights As String

            ' Both city types show the city description and city rights. Every other application
            ' type, including ALKIS-only, shows the project description and project rights.
            Select Case Globals.AppInfo.ApplicationType
                Case ApplicationTypeEnum.CynoDor_City, ApplicationTypeEnum.CynoDor_City_F
                    applicationType = CynoDorAppType.CynoDor_City.GetEnumDescription().ToString()
                    applicationRights = GetCityRights()
                Case Else
                    applicationType = CynoDorAppType.CynoDor.GetEnumDescription().ToString()
                    applicationRights = GetProjectRights()
            End Select

            w.AddInfo("Anwendung", applicationType)
            w.AddInfo("Lizenzart", applicationRights)
            w.AddInfo("Datenbankversion", Globals.AppInfo.DbVersionString)
            w.AddInfo("Datenbank", Globals.AppInfo.ConnectionInfoString)
            w.AddInfo("Benutzer", Globals.Info.UserName)
            w.AddDirectoryPath()
            w.AddInfo(ag.Name, $"{ag.FullVersion}")
            w.AddSystemAndSupportInfo()
            Globals.Info.SetWindowOwnerGis(w)
            ' Shown non-modally, so the about window stays open beside the GIS.
            w.Show()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Shared Function GetProjectRights() As String
        ' Two app-data values of the CynoDor application decide the result: the stored license
        ' type number, plus 2 when the override flag is True. Examples: type "1" with override
        ' "True" gives 3, which is Echtzeit; type "0" without override gives Basis; anything above
        ' 2 is Echtzeit. An override value that does not parse as Boolean counts as False.
        Dim referenced1 = From uad In User.UserAppData
                Where uad.Key = UserAppDataKey.HasOverrideLicense.ToString() AndAlso
                      uad.CynoDorApplication.Name = ApplicationNameKey.CynoDor.ToString()
                Select uad.Value
        Dim overrideLicense As Boolean
        Dim licenses = referenced1.FirstOrDefault
        Boolean.TryParse(licenses, overrideLicense)

        Dim referenced2 = From uad In User.UserAppData
                Where uad.Key = UserAppDataKey.CynoDorProjectLicenseType.ToString() AndAlso
                      uad.CynoDorApplication.Name = ApplicationNameKey.CynoDor.ToString()
                Select uad.Value
        Dim appDataValue = referenced2.FirstOrDefault
        ' The string value is converted implicitly to Integer. A non-numeric value throws, and
        ' ShowAboutWindow shows the error.
        Dim licenseId As Integer = appDataValue

        If overrideLicense Then licenseId += 2

        Dim licenseType As String

        Select Case licenseId
            Case 0
                licenseType = ProjectLicenceType.Basis.GetEnumDescription().ToString()
            Case 1
                licenseType = ProjectLicenceType.Classic.GetEnumDescription().ToString()
            Case 2
                licenseType = ProjectLicenceType.WebLookUp.GetEnumDescription().ToString()
            Case Else
                licenseType = ProjectLicenceType.Echtzeit.GetEnumDescription().ToString()
        End Select

        Return licenseType
    End Function

    Private Shared Function GetCityRights() As String
        Dim applicationType As String = String.Empty
        Dim machinename As String = String.Empty

        ' Reads the city license type for the CynoDor_City application. Only SingleUser also reads
        ' the machine name, which is appended as " | Rechnername: <name>". A value matching
        ' neither type returns an empty string.
        Dim referenced1 = From uad In User.UserAppData
                Where uad.Key = UserAppDataKey.CynoDorCityLicenseType.ToString() AndAlso
                      uad.CynoDorApplication.Name = ApplicationNameKey.CynoDor_City.ToString()
                Select uad.Value
        Dim appDataValue = referenced1.FirstOrDefault

        ' CInt throws for a non-numeric value, and the caller shows the error.
        Select Case CInt(appDataValue)
            Case CityLicenceType.SingleUser
                applicationType = CityLicenceType.SingleUser.GetEnumDescription().ToString()

                Dim referenced2 = From uad In User.UserAppData
                        Where uad.Key = UserAppDataKey.MachineName.ToString() AndAlso
                              uad.CynoDorApplication.Name = ApplicationNameKey.CynoDor_City.ToString()
                        Select uad.Value
                machinename = referenced2.FirstOrDefault
            Case CityLicenceType.MultiUser : applicationType = CityLicenceType.MultiUser.GetEnumDescription().ToString()
        End Select

        If Not String.IsNullOrEmpty(machinename) Then
            applicationType = $"{applicationType} | Rechnername: {machinename}"
        End If

        Return applicationType
    End Function

    ''' <summary>
    ''' Zeigt die Auswahlliste der Gruppen und Gruppensammlungen
    ''' </summary>
    ''' <param name="name">Ausgewählte Gruppensammlung.</param>
    Public Shared Function ShowGroupCollectionChooser(ByRef name As String,
                                                      app As MapInfo.Types.IMapBasicApplication) As Boolean
        ' Requires a logged-in user; otherwise the thrown warning is shown and False returned. The
        ' current collection is looked up by user group when one is set, else by user, and is
        ' preselected in the chooser. Guid.Empty means no preselection.
        Try
            Dim gruppeladen = False

            If User.IsNotNull() Then
                Dim gruppensammlung As GroupCollection = Nothing

                Using ds As New ProjektManagementDataStoreBL(Globals.Info.ProjektManagementDataStore)
                    If Usergrp.IsNotNull() Then
                        gruppensammlung = ds.GetGroupCollectionusergroup(GroupCollectionName, Usergrp.UserGroupID)
                    ElseIf User.IsNotNull() Then
                        gruppensammlung = ds.GetGroupCollection(GroupCollectionName, User.UserID)
                    End If
                End Using

                Dim win As New GroupCollectionChooserWindow(User, If(gruppensammlung.IsNull(), Guid.Empty, gruppensammlung.GroupCollectionID))
                Globals.Info.SetWindowOwnerGis(win)

                If win.ShowDialog() Then
                    ' The user group is taken from the selection before loading, and
                    ' LoadGroupCollectionById replaces it again on success. The ByRef name changes
                    ' only when loading succeeds.
                    Usergrp = win.SelectedGroupCollection.UserGroup

                    gruppeladen = LoadGroupCollectionById(win.SelectedGroupCollection.GroupCollectionID.ToString(),
                                                          win.ViewModel.LoadWorkspace)

                    If gruppeladen Then name = GroupCollectionName
                End If
            Else
                Throw New WarningException("Sie sind nicht eingeloggt.")
            End If

            Return gruppeladen
        Catch ex As Exception
            Message.Show(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The manager's groups are refreshed before the current collection is closed by name. If
    ''' closing fails, False is returned and nothing is reset.
    ''' </summary>
    Public Shared Function CloseGroupCollection(app As MapInfo.Types.IMapBasicApplication) As Boolean
        Try
            Dim mgr As New ManagementBL(Usergrp, Globals.AppInfo.Groups)
            mgr.RefreshGroups(Globals.AppInfo.Groups)

            Dim closed = mgr.CloseGroupCollection(GroupCollectionName)

            If closed Then
                ' RibbonBL is built while the loaded groups are still present, before they are
                ' cleared at the end.
                Dim ribbonbl As New RibbonBL(Globals.AppInfo.Groups, app, ManagerRibbonBl)
                GroupCollectionName = Nothing
                Usergrp = Nothing
                ' FreeGroupLicenses reads the loaded groups, so it must run before they are
                ' cleared. The reset name now reads as "Standard".
                FreeGroupLicenses()

                'Drop all temp tables
                CloseTempTables(True)

                'Cancel GmRefresh all groups
                mgr.AddRemoveGmRefreshGroup(Nothing)

                ribbonbl.RemoveDeveloper(Nothing)

                'clear all loadd groups
                Globals.AppInfo.Groups.Clear()

                Return True
            End If

            Return False
        Catch ex As Exception
            Message.Show(ex)
            Return False
        End Try
    End Function

    Public Shared Function LoadGroupCollectionById(ByVal groupCollectionId As String, _
                                                   ByVal loadWorkspace As Boolean) As Boolean
        ' Licenses of the currently loaded groups are released first, while Globals.AppInfo.Groups
        ' still holds them. An ID that ConvertTo turns into Guid.Empty, its fallback, reports a
        ' not-found message and returns False.
        Try
            FreeGroupLicenses()

            Dim gguid = groupCollectionId.ConvertTo(Of Guid)(Guid.Empty)

            If gguid = Guid.Empty Then
                MessageBoxOk($"Die Collection {groupCollectionId.Highlight()} wurde nicht gefunden",
                             TaskDialogIcon.ShieldBlueBar)

                Return False
            End If

            Dim mgr As New ManagementBL(Globals.AppInfo.Groups)
            ' Whatever is open is closed before loading. A failed load returns False without
            ' restoring the previous collection.
            mgr.CloseGroupCollection(Nothing)

            If Not mgr.LoadGroupCollection(gguid, User, loadWorkspace) Then Return False

            If mgr.GroupCollection IsNot Nothing Then
                GroupCollectionName = mgr.GroupCollection.Name
                Usergrp = mgr.GroupCollection.UserGroup
                Globals.AppInfo.Groups = mgr.Groups

                ' Records the IDs of the freshly loaded groups for ExecuteAutoStartMacro.
                GroupHandler.RecentlyAddedGroupIds =
                    Globals.AppInfo.Groups.Select(Function(g) g.GroupID).ToList()

                Return True
            End If

            Return False
        Catch ex As Exception
            Message.Show(ex)
            Return False
        End Try
    End Function    

    Public Shared Sub LoadGroupCollection(ByRef name As String)
        ' If the requested name matches the current collection, auto-end macros of every loaded
        ' group run for the user before the tables are closed. An empty name falls back to the
        ' current name, which reads "Standard" when none is set. On success the ByRef name
        ' receives the loaded collection's name.
        Try
            FreeGroupLicenses()

            Dim isEqual As Boolean = name.IsEqual(GroupCollectionName, True)

            If String.IsNullOrEmpty(name) Then name = GroupCollectionName

            Dim mgr As New ManagementBL

            If isEqual Then
                Globals.Info.Debug.Write("EndeMacros ausführen",
                           "LoadGroupCollection")
                If Globals.AppInfo.Groups IsNot Nothing Then
                    For Each Grp In Globals.AppInfo.Groups
                        ' Each group is read again through its own data store, so its macros can
                        ' be loaded and filtered to the user's IsAutoEnde entries.
                        Using ds = Globals.Info.ProjektManagementDataStoreBL
                            Dim DsGrp = ds.GetGroup(Grp.GroupID)
                            DsGrp.GroupMacro.LazyLoad()

                            For Each autoEndMacro In From m In DsGrp.GetGroupMacroList(User.UserID) Where m.IsAutoEnde
                                'macro ausführen und closen
                                MacroBL.RunMacro(autoEndMacro, Globals.Info.MainGis)
                            Next
                        End Using
                    Next
                End If
            End If

            'close tabellen automatisch
            mgr.CloseAllTables()

            ' All tables were closed before this load, even if the load now fails.
            If mgr.LoadGroupCollection(name) Then
                If mgr.GroupCollection IsNot Nothing Then
                    GroupCollectionName = mgr.GroupCollection.Name
                    name = GroupCollectionName
                    Globals.AppInfo.Groups = mgr.Groups

                    GroupHandler.RecentlyAddedGroupIds =
                        Globals.AppInfo.Groups.Select(Function(g) g.GroupID).ToList()
                End If

            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' debuging not in db user
    ''' </summary>
    Public Shared Sub DebugInitUser(ByVal userName As String)
        ' Acts only while no user is logged in. Login parameters are set without a collection ID,
        ' and the returned rights and type are discarded.
        If User.IsNull Then
            InitUser(userName)

            Dim accessRights As Short, appType As Short
            SetLoginParams(Nothing, accessRights, appType)
        End If

    End Sub

    Public Shared Sub InitUser(ByVal userName As String)
        ' Connection settings are tested first. Any failure, such as a cancelled database dialog
        ' or an unknown user, is shown and swallowed, so callers must check User afterwards.
        ' Assigning the lookup result clears a previous user when the name is not found. On
        ' success the name is stored as LastUser, the user's references are loaded eagerly, and
        ' the global config tables are added.
        Try
            CheckConnectionSettings()

            Using ds = Globals.Info.ProjektManagementDataStoreBL
                User = ds.GetUser(userName)

                If User.IsNotNull() Then
                    Globals.Info.UserSettings.LastUser = userName

                    'Loading References for SaveOnClose and LookUp
                    User.UserAppData.LazyLoad()
                    User.UserMetaData.LazyLoad()

                    ' Each app-data entry's application reference is loaded, so the queries by
                    ' application name in GetProjectRights and GetCityRights can read it.
                    For Each uad In User.UserAppData
                        uad.CynoDorApplicationReference.LazyLoad()
                    Next

                    User.UserUserGroup.LazyLoad()
                    Dim AppDataBl = New ConfigTablesBL(User)
                    AppDataBl.AddGlobalConfigTables(ds)

                    'Show Hints
                    Dim DoNotShowHints = UserAppDataBL.GetUserAppDataValue(User, UserAppDataKey.IsShowHintsDisabled)

                    ' When the IsShowHintsDisabled value parses as True, the stored HintMessage
                    ' text is shown in a message box. An empty text shows nothing.
                    If Not String.IsNullOrEmpty(DoNotShowHints) Then
                        Dim showHints As Boolean

                        If Boolean.TryParse(DoNotShowHints, showHints) AndAlso showHints Then
                            DoNotShowHints = UserAppDataBL.GetUserAppDataValue(User, UserAppDataKey.HintMessage)

                            If Not String.IsNullOrEmpty(DoNotShowHints) Then _
                                MessageBoxOk(DoNotShowHints,
                                             TaskDialogIcon.ShieldBlueBar)
                        End If
                    End If


                Else
                    Throw New Exception(
                        $"Der Benutzer {userName.Highlight()} wurde in der Datenbank nicht gefunden.")
                End If
            End Using
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Speichert die aktuelle Gruppensammlung.
    ''' </summary>
    ''' <param name="argument">Gruppensammlung als Text für diverse Verwendungszwecke!</param>
    Public Shared Function SaveGroupCollection(ByVal argument As String, ByVal checkAutoSave As Boolean) As Boolean
        ' Without a user nothing is saved and True is returned. With the Anamnese debug type, the
        ' argument text is first written to a session-named file in the license log directory.
        ' When checkAutoSave is True, the user's SaveOnClose setting decides; a skipped save also
        ' returns True.
        Try
            If Not User.IsNull() Then
                Globals.Info.Debug.Write("Start",
                           "SaveGroupCollection")

                If Globals.Info.UserSettings.DebugType = CynoDorIni.DebugTypeEnum.Anamnese Then _
                    System.IO.File.WriteAllText(
                        IO.Path.Combine(
                        Globals.AppInfo.LicenseLogDirectory,
                        $"SaveGroupCollection_{Globals.AppInfo.SessionId}.txt"),
                        argument
                    )

                Dim save As Boolean

                If checkAutoSave = False Then
                    save = True
                Else
                    Dim AutoSave = User.GetSaveOnClose()
                    save = AutoSave
                End If

                If save Then
                    ' Saves under the current name and user group. The manager's groups replace
                    ' the loaded ones, and name and user group follow the saved collection when it
                    ' is present.
                    Dim mgr As New ManagementBL(Usergrp, Globals.AppInfo.Groups)
                    Dim result = mgr.SaveGroupCollection(GroupCollectionName, argument)
                    Globals.AppInfo.Groups = mgr.Groups

                    If mgr.GroupCollection.IsNotNull() Then
                        GroupCollectionName = mgr.GroupCollection.Name
                        Usergrp = mgr.GroupCollection.UserGroup
                    End If

                    Return result
                End If
            End If

            Return True
        Catch ex As Exception
            Message.Show(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Zeigt zuerst Dialog und speichert dann die Gruppensammlung.
    ''' </summary>
    ''' <param name="name">Gruppensammlung.Lsd als Text.</param>    
    ''' <param name="argument">Gruppensammlung als Text für diverse Verwendungszwecke!</param>
    Public Shared Function SaveGroupCollectionAs(ByRef name As String, ByVal argument As String) As Boolean
        Try
            ' With no loaded groups, True is returned without a dialog. The dialog receives the
            ' user's collection names for comparison and allows overwriting by default.
            If Globals.AppInfo.Groups Is Nothing Then Return True

            Dim win As New EnterNameDialog()
            Globals.Info.SetWindowOwnerGis(win)
            win.ViewModel.AllowOverride = True
            win.ViewModel.CompareList = GetGroupCollectionNamesOfUser()
            win.ViewModel.User = User

            If win.ShowDialog() Then
                Using ds = Globals.Info.ProjektManagementDataStoreBL
                    ' prüfen ob Name schon in DB vorhanden
                    Dim gruppensammlung = ds.GetGroupCollection(win.ViewModel.Name, User.UserID)

                    ' Saves when the name is new or the dialog left overwriting allowed; otherwise
                    ' it falls through to False. Usergrp is cleared first, so the copy is saved
                    ' for the user rather than a user group.
                    If gruppensammlung.IsNull() OrElse win.ViewModel.AllowOverride Then
                        Usergrp = Nothing
                        Dim mgr As New ManagementBL(Usergrp, Globals.AppInfo.Groups)

                        If Not mgr.SaveGroupCollection(win.ViewModel.Name, argument) Then _
                            Return False

                        Globals.AppInfo.Groups = mgr.Groups
                        GroupCollectionName = win.ViewModel.Name

                        ' Marks the saved collection as the user's start collection when the
                        ' dialog's HasStartGroupCollection is set.
                        If win.ViewModel.HasStartGroupCollection _
                            Then User.SetStartGroupCollection(mgr.GroupCollection.GroupCollectionID.ToString())

                        If mgr.GroupCollection.IsNotNull() Then name = mgr.GroupCollection.Name

                        Return True
                    End If
                End Using
            End If

            Return False
        Catch ex As Exception
            Message.Show(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Speichert die User Config Tabellens
    ''' </summary>
    Public Shared Sub SaveUserSettings()
        Try
            ' Saves the logged-in user's global config tables through the data store and commits.
            ' Does nothing without a user, and errors are shown.
            If Not User.IsNull() Then
                Using ds = Globals.Info.ProjektManagementDataStoreBL
                    Dim AppDataBl = New ConfigTablesBL(User)
                    AppDataBl.SaveGlobalConfigTables(ds)
                    ds.SaveChanges()
                End Using
            End If

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Erzeugt ein geclontes Fenster und speichert dies als file.
    ''' </summary>
    Public Shared Sub SaveCloneWindow(winId As Integer, fileName As String)
        ' Has no error handling, so exceptions reach the caller.
        Globals.Info.AppGis.Window(winId).SaveCloneWindow(fileName)
    End Sub

    Protected Friend Shared Sub ClearUser()
        ' The setter also clears Globals.AppInfo.User.
        User = Nothing
    End Sub

#Region "ShowWindows"
    ''' <summary>
    ''' Zeigt den LinkManager.
    ''' </summary>
    ''' <returns>LookUp OK oder Abbruch</returns>
    Public Shared Function ShowLinkManager(argument As String) As Boolean
        Try
            ' Opens in context-click mode with the current user, the loaded groups and the
            ' caller's argument, refreshed before showing. A dialog closed without a result
            ' returns False.
            Dim win As New LinkManager() With {.CallType = ContextType.ContextClick, .User = User,
                                               .Groups = Globals.AppInfo.Groups,
                                               .Argument = argument}

            Globals.Info.SetWindowOwnerGis(win)
            win.Refresh()
            Dim result = win.ShowDialog()

            If result.HasValue Then Return result.Value
            Return False
        Catch ex As Exception
            Message.Show(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CynoDor-Programm beenden
    ''' </summary>
    Public Shared Sub Unload()
        Try
            ' Shutdown runs in this order: ribbon, MapInfo and global config tables, then
            ' recursive deletion of the temp and DB table directories. Errors are only logged, and
            ' the first failure skips the remaining steps.
            ManagerRibbonBl.Unload()

            Dim configBL = New ConfigTablesBL(User)
            configBL.CloseMapInfoConfigTables()
            configBL.CloseGlobalConfigTables()

            If Directory.Exists(Globals.Info.TempPath) Then _
                Directory.Delete(Globals.Info.TempPath, True)

            If Directory.Exists(Globals.AppInfo.DbTabPath) Then _
                Directory.Delete(Globals.AppInfo.DbTabPath, True)
        Catch ex As Exception
            Globals.Info.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Zeigt den MacroManager
    ''' </summary>
    ''' <param name="type">Macrotyp</param>
    Public Shared Function ShowMacroManager(type As MacroTypeEnum, argument As String) As Boolean
        Try
            Dim saveEntries As Boolean = False
            Dim win As Window = Nothing

            ' Each macro type gets its own manager window, set up the same way and refreshed
            ' before it is shown. A type without a manager is logged and leaves win as Nothing, so
            ' False is returned.
            Select Case type
                Case MacroTypeEnum.Macro
                    Dim m As New MacroManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                      .Groups = Globals.AppInfo.Groups, .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.ThemeConfig
                    Dim m As New ThemeManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                      .Groups = Globals.AppInfo.Groups,
                                                      .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.NamedView
                    Dim m As New NamedViewManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                          .Groups = Globals.AppInfo.Groups,
                                                          .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.MultiSql
                    Dim m As New MultiSQLManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                         .Groups = Globals.AppInfo.Groups, .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.StyleConfig
                    Dim m As New StyleManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                      .Groups = Globals.AppInfo.Groups,
                                                      .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.MultiEditorConfig
                    Dim m As New MultiEditorManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                            .Groups = Globals.AppInfo.Groups,
                                                            .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.OnlineSearch
                    Dim m As New SearchManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                       .Groups = Globals.AppInfo.Groups, .Argument = argument}
                    m.Refresh()
                    win = m

                Case MacroTypeEnum.SaveCloneWindow
                    Dim m As New WindowManager() With {.ContextType = ContextType.ContextClick, .User = User,
                                                       .Groups = Globals.AppInfo.Groups,
                                                       .Argument = argument}
                    m.Refresh()
                    win = m
                Case Else
                    Protocol.Write(
                        New NotImplementedException(
                            $"Für den Makrotyp {type.ToString()} wurde kein Manager implementiert."))
            End Select

            If win IsNot Nothing Then
                Globals.Info.SetWindowOwnerGis(win)
                Dim result = win.ShowDialog()

                ' Both branches set saveEntries, so any manager that was shown leads to a macro
                ' refresh, however it was closed.
                If result.HasValue Then
                    saveEntries = True
                Else
                    saveEntries = True
                End If
            End If

            ' Macros are reread into the loaded groups only when groups exist.
            If saveEntries AndAlso Globals.AppInfo.Groups.IsNotNull() Then
                Dim mgr As New ManagementBL(Globals.AppInfo.Groups)
                mgr.RefreshMacros(Globals.AppInfo.Groups)
            End If

            Return saveEntries
        Catch ex As Exception
            Message.Show(ex)
        End Try

        ' Reached only after an exception has been shown.
        Return False
    End Function
#End Region

#Region "Macros"
    Public Shared Function GetMacroText(macroId As String) As String
        Try
            ' A missing macro yields an empty string plus a hint. An exception is shown and also
            ' yields an empty string.
            Dim macroText = MacroBL.GetMacroText(macroId, Globals.Info.AppGis)

            If macroText Is Nothing Then
                macroText = String.Empty
                MessageBoxOk("Das ausgewählte Makro existiert nicht mehr.", Nothing, TaskDialogIcon.ShieldBlueBar)
            End If

            Return macroText
        Catch ex As Exception
            Message.Show(ex)
        End Try

        Return ""
    End Function

    Public Shared Sub ExecuteMacro(macroId As String)
        Try
            MacroBL.ExecuteMacro(macroId, Globals.Info.AppGis)
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Shared Sub ExecuteAutoStartMacro()
        Try
            ' Uses the group IDs recorded by the last successful collection load, so only groups
            ' of that load are affected.
            MacroBL.ExecuteAutoStartMacro(GroupHandler.RecentlyAddedGroupIds, User, Globals.Info.MainGis)
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub
#End Region

    Private Shared Function CheckLicense(appName As String) As License.LicenseBL.LicenseTypeEnum
        ' Picks the first loaded group whose application name for the current user equals appName.
        ' It is Nothing when none matches or no groups are loaded. ALKIS is always checked, and
        ' the license log is never cleaned.
        Dim grp As Group = Nothing

        If Globals.AppInfo.Groups IsNot Nothing Then
            grp = (From g In Globals.AppInfo.Groups Where g.GetApplicationName(User) = appName Select g) _
                    .FirstOrDefault()
        End If

        Return CheckLicense(appName, grp, True, False)
    End Function

    ''' <summary>
    ''' Prüft, ob für die angegebene Applikation eine Lizenz frei ist.
    ''' </summary>
    ''' <param name="appName">Name der Applikation</param>
    ''' <param name="grp">Die aktuelle Gruppe</param>
    ''' <param name="checkAlkis">Soll ALKIS geprüft werden?</param>
    ''' <returns>LicenseLog Eintrag</returns>
    Public Shared Function CheckLicense(appName As String, grp As Group, checkAlkis As Boolean,
                                        cleanLicenseLog As Boolean) As License.LicenseBL.LicenseTypeEnum
        ' The check runs through Helpers.TryExecute with 3 and 1000, typed on
        ' InUseLicenseException. A returned log entry is registered with the license log manager
        ' so FreeLicense can later release it by name, and its license type is returned. Nothing
        ' yields Unknown.
        Dim licBl As New License.LicenseBL(Globals.AppInfo.User, Globals.AppInfo.ApplicationType)
        Dim relicLog = Helpers.TryExecute(Of License.InUseLicenseException, License.LicLog) _
            (3, Function() licBl.CheckLicense(appName, grp, checkAlkis, cleanLicenseLog), 1000)

        If relicLog IsNot Nothing Then
            LicenseLogManager.Add(relicLog)
            Return relicLog.LicenseType
        End If

        Return License.LicenseBL.LicenseTypeEnum.Unknown
    End Function

    Private Shared Sub FreeLicense(appName As String)
        ' Releases only through the license log manager, by application name.
        LicenseLogManager.Remove(appName)
    End Sub

    Private Shared Sub ClearLicense()
        Try
            ' Failures are only logged, so the login sequence continues.
            License.LicenseBL.CleanUpLicenseLog(True)
        Catch ex As Exception
            Protocol.Write(ex)
        End Try
    End Sub

    Private Shared Sub FreeGroupLicenses()
        ' Releases the licenses of every loaded group that has an application name for the current
        ' user. ALKIS is skipped and stays registered, and a name used by several groups is
        ' released once per group.
        If Globals.AppInfo.Groups IsNot Nothing Then
            Dim licenseNames = (From g In Globals.AppInfo.Groups Where Not String.IsNullOrEmpty(g.GetApplicationName(User)) _
                                Select g.GetApplicationName(User)).ToList()

            For Each lic In From l In licenseNames Where Not l.IsEqual("ALKIS", True) Select l
                FreeLicense(lic)
            Next
        End If
    End Sub

#Region "Developer2 Entrypoints"

    Public Shared Sub CloseTempTables()
        Try
            ' The parameterless form always closes asynchronously.
            CloseTempTables(True)
        Catch ex As Exception
            Protocol.Write(ex)
        End Try
    End Sub

    Public Shared Sub CloseTempTables(ByVal [async] As Boolean)
        Try
            ' Asynchronous mode runs the close on a BackgroundWorker and returns at once; the
            ' other mode closes on the calling thread.
            If [async] Then
                Dim th As New ComponentModel.BackgroundWorker
                AddHandler th.DoWork, AddressOf DoCloseTempTables
                th.RunWorkerAsync()
            Else
                Globals.Info.DataGis.CloseTempTables()
            End If

        Catch ex As Exception
            Protocol.Write(ex)
        End Try
    End Sub

    Private Shared Sub DoCloseTempTables(ByVal sender As Object, _
                                         ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Logs its own errors, because a BackgroundWorker keeps exceptions from DoWork in its
        ' completion event arguments and no completion handler is attached.
        Try
            Globals.Info.DataGis.CloseTempTables()

        Catch ex As Exception
            Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Speichert eine Tabelle (oder alle Tabellen einer Gruppe) in eine Datei
    ''' </summary>
    ''' <param name="tableId">Die Id der Tabelle (oder "gruppe:gruppenid")</param>
    ''' <returns>True bei Erfolg</returns>
    Public Shared Function CommitTableOrGroup(tableId As String) As Boolean
        ' An empty ID returns False before anything is logged. Errors are shown and also give
        ' False.
        If tableId.IsEmpty() Then Return False

        Globals.Info.Debug.Write("CommitTableOrGroup",
                   $"tableid {tableId}")

        Try
            Return Developer2Entrypoints.CommitTableOrGroup(tableId)
        Catch ex As Exception
            Message.Show(ex)
        End Try

        Return False
    End Function

    Public Shared Sub AccelerateDeveloperKartei()
        Try
            ' Errors are only logged, not shown.
            Developer2Entrypoints.AccelerateDeveloperKartei()
        Catch ex As Exception
            Protocol.Write(ex)
        End Try
    End Sub

    Public Shared Function ShowDeveloperKartei(
                                                appName As String,
                                                configFile As String,
                                                groupId As String,
                                                vollLizenz As Boolean,
                                                showInitErrors As Boolean
                                            ) As Integer
        ' Delegates to the MI variant. A return of -1 means an exception has already been shown.
        Try
            Globals.Info.Debug.Write("ShowDeveloperKartei-----------------------------------------------")
            Return Developer2Entrypoints.ShowDeveloperKarteiFromMI(
                                                                    appName, configFile, groupId,
                                                                    vollLizenz, showInitErrors)
        Catch ex As Exception
            Message.Show(ex)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Add Text to Accesslog
    ''' </summary>
    ''' <param name="tableId">TableId or GroupId</param>
    Public Shared Sub AddAccessLog(text As String, category As String, tableId As String)
        ' An empty ID returns right after the debug line. The ID is parsed as a Guid and looked up
        ' only as a table; a non-Guid string throws in the Guid constructor and is shown. Logging
        ' is enabled for the table's group before the entry is written under the table's display
        ' name.
        Try
            Globals.Info.Debug.Write(
                $"Add TableId={tableId} Category={category}",
                "AccessLogging")

            If tableId.IsNullOrEmpty Then Return

            Using ds = Globals.Info.ProjektManagementDataStoreBL
                Dim table = ds _
                    .GetTable(New Guid(tableId))

                table.GroupReference.LazyLoad()

                Dim grp = table.Group
                Globals.Info.AccessLog.EnableLogging(grp)
                Globals.Info.AccessLog.WriteLog(category, table.DisplayName, text)
            End Using

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Shared Sub ShowTileServicewindow()
        Try
            ' Opens modally, owned by the GIS window, using the GIS application converted by
            ' ToMiAppGis.
            Dim w As New TileServiceWindow(Globals.Info.AppGis.ToMiAppGis())
            Globals.Info.SetWindowOwnerGis(w)
            w.ShowDialog()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Shared Function DebugShowMultiEditorGisPicker(rechtswert As Double, hochwert As Double, radius As Double) _
        As Integer
        Dim winId = 0
        ' The window ID comes from the front map alias, and a non-numeric alias leaves 0.
        Integer.TryParse(Globals.Info.AppGis.FrontMapAlias(), winId)

        Return ShowMultiEditorGisPicker(rechtswert, hochwert, radius, winId)
    End Function

    Public Shared Function ShowMultiEditorGisPicker(rechtswert As Double, hochwert As Double, radius As Double,
                                                    winId As Integer) As Integer
        Try
            Globals.Info.Debug.Write($"rechtswert: {rechtswert}, hochwert: {hochwert}, radius: {radius}, winid: {winId}",
                                     "GisPicker")
            ' Returns -1 after showing an exception.
            Return Developer2Entrypoints.ShowMultiEditorGisPicker(rechtswert, hochwert, radius, winId)
        Catch ex As Exception
            Message.Show(ex)
            Return -1
        End Try
    End Function


    Public Shared Function ShowMultiEditorKarteiPicker() As Integer
        Try
            ' Returns -1 after showing an exception.
            Return Developer2Entrypoints.ShowMultiEditorKarteiPickerFromMI()
        Catch ex As Exception
            Message.Show(ex)
            Return -1
        End Try
    End Function


    Public Shared Function ShowMultiEditorAutoMenuPicker(sachTabelle As String) As Integer
        Try
            ' Returns -1 after showing an exception.
            Return Developer2Entrypoints.ShowMultiEditorAutoMenuPickerFromMI(sachTabelle)
        Catch ex As Exception
            Message.Show(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Checks if the configfile for the appname is visible
    ''' </summary>
    ''' <param name="appName">The application name</param>
    ''' <param name="configFile">The name of the config file</param>
    ''' <returns>1 if file is visible, 0 else</returns>
    Public Shared Function CheckConfigFile(appName As String, configFile As String) As Integer
        Try
            ' Besides 1 and 0, -1 signals an exception that has already been shown.
            Return Developer2Entrypoints.CheckConfigFile(appName, configFile)
        Catch ex As Exception
            Message.Show(ex)
            Return -1
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Liest einen Schlüssel
    ''' </summary>
    Public Shared Function GetIniWert(section As String, key As String, defaultValue As String) As String
        Return Globals.Info.Ini.GetString(section, key, defaultValue)
    End Function

    ''' <summary>
    ''' Speichert einen Schlüssel
    ''' </summary>
    Public Shared Sub SetIniWert(section As String, key As String, value As String)
        Globals.Info.Ini.WriteString(section, key, value)
    End Sub

    Private Shared Function GetGroupCollectionNamesOfUser() As IEnumerable(Of String)
        'Liste der verfügbaren Gruppensammlungen erzeugen
        Dim grpcols As List(Of GroupCollection)

        ' Collections are fetched with Nothing as the second argument. Their names are sorted
        ' ascending into a list that serves as the compare list for save-as.
        Using ds = Globals.Info.ProjektManagementDataStoreBL
            grpcols = ds.GetGroupCollections(User, Nothing)
        End Using

        Return (From grpcol In grpcols Order By grpcol.Name Select grpcol.Name).ToList()
    End Function

    Public Shared Sub WmsLegende()
        ' Shown non-modally, without a GIS owner.
        Dim window As New WMSLegende.Window.WMSLegende()
        window.Show()
    End Sub

    Private Shared Sub CheckConnectionSettings()
        ' When the test fails, the database dialog opens, and it may create a database only when
        ' the test message is "NewConfig". A confirmed dialog reloads the configuration. A cancel
        ' in creation mode deletes the config file and throws an info exception; any other cancel
        ' throws a warning.
        Dim result = ProjektManagementDataStoreBL.TestConnectionSettings()

        If Not result.Value Then
            Dim win = New DatabaseManagementWindow()
            win.AllowDbCreation = (result.Message = "NewConfig")

            If win.ShowDialog() Then
                Globals.AppInfo.RefreshConfig()
            Else
                If win.AllowDbCreation Then
                    Globals.AppInfo.Config.DeleteConfigFile()

                    Throw _
                        New InfoException(
                            "Die Installation wurde abgebrochen!")
                Else
                    Throw _
                        New WarningException(
                            "Die aktuelle Datenbankverbindung ist nicht valide!")
                End If
            End If
        End If
    End Sub

    Private Shared Sub CheckIsLocked()
        If Globals.AppInfo.IsLocked Then
            ' The lock message is written into Locked.html in the temp path and inserted into the
            ' HTML as stored. The file is then opened through the shell's default program.
            Dim fName As String = IO.Path.Combine(Globals.Info.TempPath, "Locked.html")

            Globals.Info.Debug.Write(Globals.AppInfo.LockMessage,
                           "LockDataBase")

            ' Write errors are shown, and the file is still closed. It is opened only if it
            ' exists.
            Using tw As TextWriter = New StreamWriter(fName)
                Try
                    tw.WriteLine("<html>")
                    tw.WriteLine("<head>")
                    tw.WriteLine("<META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=UTF-8"">")
                    tw.WriteLine("<title>CynoDor</title>")
                    tw.WriteLine("</head>")
                    tw.WriteLine("<body>")
                    tw.WriteLine("<br><br><br><br><br><br><br>")
                    tw.WriteLine("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"" align=""center"">")
                    tw.WriteLine("<tr>")
                    tw.WriteLine("<td align=""center"">")
                    tw.WriteLine(
                        $"<h1 style=""margin:0;padding:0;font-family: trebuchet ms;""> {Globals.AppInfo.LockMessage} </h1>")
                    tw.WriteLine("</td></tr></table>")
                    tw.WriteLine("</body>")
                    tw.WriteLine("</html>")
                Catch ex As Exception
                    Message.Show(ex)
                Finally
                    tw.Close()
                End Try
            End Using

            If IO.File.Exists(fName) Then Process.Start(fName)
        End If
    End Sub

    Private Shared Sub CheckDataBase()
        Globals.Info?.Debug?.Write("BEGIN",
                       "CheckDataBase")

        ' DatabaseUpdater fills the message by reference. A False result throws an info exception
        ' with that message, or a default text when it is empty, and ShowLoginWindow turns this
        ' into a False return.
        Dim dbUpdater As New DatabaseUpdater()
        Dim message As String = String.Empty

        If Not dbUpdater.CheckDataBase(message) Then

            If Not message.IsEmpty() Then
                Throw New InfoException(message)
            Else
                Throw New InfoException("CynoDor wird nun beendet!")
            End If
        End If

        Globals.Info?.Debug?.Write("END",
                       "CheckDataBase")
    End Sub

    Private Shared Sub CheckAppPath()
        ' Skips when Globals.Info is Nothing; otherwise PathBL checks the application path against
        ' the data store.
        If Globals.Info.IsNull() Then Return

        Using pDs As New PathBL(Globals.Info?.ProjektManagementDataStore)
            pDs.CheckAppPath()
        End Using
    End Sub
End Class
