' Backs a WPF login window. On construction it loads saved user settings, and from the entered
' login name it works out which start application and group collection to preselect. When OK is
' executed it authenticates either by the Windows identity alone or by login name plus password.
' Most data flows through property setters: setting LoginName or ConfigurationName reloads the
' user, the recent group collections and the start-application flags. A successful login saves
' settings and the chosen start application, sets DialogResult and closes the owner window. A
' failure sets LoginFailed, so the next change to the name or password restores the connection
' status text.
Imports CynoDor.Project.Management.Shared
Imports System.Data.Entity
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.UserManagement.ViewModel
Imports System.Windows
Imports CynoDor.SharedUI
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports System.Windows.Data
Imports CynoDor.Project2.Fehler
Imports System.Windows.Input
Namespace ViewModel
Public Class LoginWindowManagementVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised only from the User setter, and only when the user actually changes, not when the same
    ''' user is loaded again.
    ''' </summary>
    Public Event UserChanged()

#Region "Ctor"
    ''' <summary>
    ''' The window passed in receives the wait cursor, is closed after a successful login and
    ''' becomes the owner of the password dialog.
    ''' </summary>
    Public Sub New(ownerWindow As Window)
        Try
            ' The BEGIN/END pair encloses the defaults refresh, and the Finally block makes sure
            ' END is logged even if RefreshDefaultSettings throws.
            Info.Debug.Write("BEGIN", "LoginWindowManagementVM  New")
            MyWindow = ownerWindow
            RefreshDefaultSettings()
        Finally
            Info.Debug.Write("END", "LoginWindowManagementVM  New")
        End Try
    End Sub
#End Region

#Region "Properties"

    Private _iconFileName As String
    ''' <summary>
    ''' Visibility follows AppInfo.LogoPath, not the stored value. When LogoPath is non-empty, the
    ''' getter overwrites the backing field with it and shows the logo. Otherwise it returns
    ''' whatever was last stored and collapses the logo. Each read goes through the
    ''' LogoPathVisibility setter and therefore raises its change notification.
    ''' </summary>
    Public Property IconFileName As String
        Get
            If Not String.IsNullOrEmpty(AppInfo.LogoPath) Then
                _iconFileName = AppInfo.LogoPath
                LogoPathVisibility = Visibility.Visible
            Else
                LogoPathVisibility = Visibility.Collapsed
            End If
            Return _iconFileName
        End Get
        Set
            _iconFileName = Value
            If Not String.IsNullOrEmpty(AppInfo.LogoPath) Then
                _iconFileName = Value
                LogoPathVisibility = Visibility.Visible
            Else
                LogoPathVisibility = Visibility.Collapsed
            End If
            RaisePropertyChanged(NameOf(IconFileName))
            RaisePropertyChanged(NameOf(LogoPathVisibility))
        End Set
    End Property

    Private _logopathVisibility As Visibility
    Public Property LogoPathVisibility As Visibility
        Get
            Return _logopathVisibility
        End Get
        Set(value As Visibility)
            _logopathVisibility = value
            RaisePropertyChanged(NameOf(LogoPathVisibility))
        End Set
    End Property

    Private _appName As String
    ''' <summary>
    ''' Read lazily with a fallback chain: the stored value, then AppInfo.AppAlias, then the literal
    ''' "CynoDor". The first non-null result is cached, so later alias changes are not picked up
    ''' unless the property is set explicitly.
    ''' </summary>
    Public Property AppName As String
        Get
            If _appName Is Nothing Then _appName = AppInfo.AppAlias
            If _appName Is Nothing Then _appName = "CynoDor"
            Return _appName
        End Get
        Set
            _appName = Value
            RaisePropertyChanged(NameOf(AppName))
        End Set
    End Property

    Private _appVersion As String
    Public Property AppVersion As String
        Get
            ' Computed on first read from AppInfo.DbVersion formatted with ToString(2), then
            ' cached.
            If _appVersion Is Nothing Then _appVersion = AppInfo.DbVersion.ToString(2)
            Return _appVersion
        End Get
        Set
            _appVersion = Value
            RaisePropertyChanged(NameOf(AppVersion))
        End Set
    End Property

    Private Property MyWindow As Window

    Private _okCommand As ICommand
    Public ReadOnly Property OkCommand As ICommand
        Get
            ' Created on first access and cached. The can-execute delegate always returns True, so
            ' the command is always enabled and all input checks happen inside ExecuteOkCommand.
            If _okCommand.IsNull Then _
                _okCommand = New ViewModelCommand(Of LoginWindowManagementVM)(Me, Function(vm) True,
                                 Sub(vm) ExecuteOkCommand())
            Return _okCommand
        End Get
    End Property

    Private _newPasswordCommand As ICommand
    Public ReadOnly Property NewPasswordCommand As ICommand
        Get
            If _newPasswordCommand.IsNull Then _
                _newPasswordCommand = New ViewModelCommand(Of LoginWindowManagementVM)(Me, Function(vm) True,
                                   Sub(vm) ExecuteNewPasswordCommand())
            Return _newPasswordCommand
        End Get
    End Property

    Private _user As User
    Friend Property User As User
        Get
            Return _user
        End Get
        Set
            ' AndAlso binds tighter than OrElse, so the condition is true when exactly one of old
            ' and new is Nothing, or when both exist with different UserIDs. For example,
            ' reloading a User whose UserID is 5 while UserID 5 is held changes nothing: the old
            ' instance stays, AppInfo.User is not touched and no event is raised.
            If _user.IsNotNull AndAlso value.IsNull OrElse _user.IsNull AndAlso value.IsNotNull OrElse (_user.IsNotNull AndAlso value.IsNotNull AndAlso _user.UserID <> value.UserID) Then
                _user = Value
                AppInfo.User = Value
                RaiseEvent UserChanged()
            End If
        End Set
    End Property

    Private _loginName As String
    Public Property LoginName As String
        Get
            ' Defaults lazily to the last user saved in the settings.
            If _loginName Is Nothing Then _loginName = Info.UserSettings.LastUser
            Return _loginName
        End Get
        Set
            ' The equality check avoids a round trip to the data store when the binding writes
            ' back the same text. The order matters: RefreshLastGroupCollectionList loads User,
            ' and RefreshStartApp then derives the start-application flags from that user.
            If _loginName = Value Then Exit Property
            _loginName = Value
            RefreshLastGroupCollectionList(Value)
            RefreshStartApp()
            ResetLoginFailed()
            RaisePropertyChanged(NameOf(LoginName))
            RaisePropertyChanged(NameOf(SelectedLastGroupCollection))
        End Set
    End Property

    Private _password As String
    ''' <summary>
    ''' The getter is private, so bindings can only write the password, and only ExecuteOkCommand
    ''' reads it.
    ''' </summary>
    Public Property Password As String
        Private Get
            Return _password
        End Get
        Set
            _password = Value
            ResetLoginFailed()
            RaisePropertyChanged(NameOf(Password))
        End Set
    End Property

    Private _autostart As Boolean
    Public Property Autostart As Boolean
        Get
            Return _autostart
        End Get
        Set
            _autostart = Value
            RaisePropertyChanged(NameOf(Autostart))
        End Set
    End Property

    Public Property DialogResult As Boolean

    Private _configurationDataEnabled As Boolean
    Public Property ConfigurationDataEnabled As Boolean
        Get
            Return _configurationDataEnabled
        End Get
        Set
            _configurationDataEnabled = Value
            ' Turning the option on loads the configuration list and selection. Turning it off
            ' leaves the last loaded list in place.
            If Value Then RefreshConfigurationData()
            RaisePropertyChanged(Function() ConfigurationDataEnabled)
        End Set
    End Property

    Private _configurationName As String
    Public Property ConfigurationName As String
        Get
            Return _configurationName
        End Get
        Set
            _configurationName = Value
            ' Persisting the name, reloading the configuration, updating the status text and
            ' checking the database happen only when the name differs from the saved one. The
            ' group collections are reloaded on every set. IconFileName is re-raised so its getter
            ' re-reads AppInfo.LogoPath after a possible configuration reload.
            If Info.UserSettings.CynoDorManagement <> Value Then
                Info.UserSettings.CynoDorManagement = Value
                AppInfo.RefreshConfig()
                SetStatusText(AppInfo.ConnectionInfoString, StatusTextTypeEnum.Normal)
                UpdateDatabaseWorker.CheckDataBase()
            End If
            RefreshLastGroupCollectionList(LoginName)
            RaisePropertyChanged(NameOf(SelectedLastGroupCollection))
            RaisePropertyChanged(NameOf(ConfigurationName))
            RaisePropertyChanged(NameOf(IconFileName))
            RaisePropertyChanged(NameOf(LogoPathVisibility))
        End Set
    End Property

    Private _configurationData As List(Of String)
    Private _configurationDataView As CollectionView
    Public Property ConfigurationData As List(Of String)
        Get
            Return _configurationData
        End Get
        Set
            _configurationData = Value
            ' The view is positioned on the saved configuration name, or on the first entry when
            ' none is saved. This happens before the CurrentChanged handler is attached, so the
            ' initial positioning does not write back into ConfigurationName.
            _configurationDataView = CollectionViewSource.GetDefaultView(_configurationData)
            If Not String.IsNullOrEmpty(Info.UserSettings.CynoDorManagement) Then _
            _configurationDataView.MoveCurrentTo(Info.UserSettings.CynoDorManagement) Else _
            _configurationDataView.MoveCurrentToFirst()
            AddHandler _configurationDataView.CurrentChanged, AddressOf ConfigurationDataViewCurrentChanged
            RaisePropertyChanged(NameOf(ConfigurationData))
        End Set
    End Property

    Private _startAppChooserVisibility As Visibility
    Public Property StartAppChooserVisibility As Visibility
        Get
            Return _startAppChooserVisibility
        End Get
        Set
            _startAppChooserVisibility = Value
            RaisePropertyChanged(NameOf(StartAppChooserVisibility))
        End Set
    End Property

    ''' <summary>
    ''' A plain auto property without change notification. It is set to Visible when
    ''' StartCynoDorProject becomes True.
    ''' </summary>
    Public Property AutoStartCollectionVisibility As Visibility = Visibility.Visible

    Private _startCynoDorManagement As Boolean
    Public Property StartCynoDorManagement As Boolean
        Get
            Return _startCynoDorManagement
        End Get
        Set
            _startCynoDorManagement = Value
            ' Only a True value records the application type. Setting False leaves
            ' AutoStartApplicationType as it was.
            If Value Then AutoStartApplicationType = ApplicationTypeEnum.CynoDorManagement
            RaisePropertyChanged(NameOf(StartCynoDorManagement))
        End Set
    End Property

    Private _startCynoDorProject As Boolean
    Public Property StartCynoDorProject As Boolean
        Get
            Return _startCynoDorProject
        End Get
        Set
            _startCynoDorProject = Value
            ' Project and City exclude each other: setting one True sets the other False. Setting
            ' False does not touch the other flag, so the two setters cannot recurse.
            If Value Then
                StartCynoDorCity = False
                AutoStartApplicationType = ApplicationTypeEnum.CynoDorProject
                AutoStartCollectionVisibility = Visibility.Visible
            End If
            RaisePropertyChanged(NameOf(StartCynoDorProject))
        End Set
    End Property

    Private _startCynoDorCity As Boolean
    Public Property StartCynoDorCity As Boolean
        Get
            Return _startCynoDorCity
        End Get
        Set
            _startCynoDorCity = Value
            If Value Then
                StartCynoDorProject = False
                AutoStartApplicationType = ApplicationTypeEnum.CynoDorCity
            End If
            RaisePropertyChanged(NameOf(StartCynoDorCity))
        End Set
    End Property

    Public ReadOnly Property CanChangePassword As Boolean
        Get
            ' Computed on each read from whether a user is currently loaded. That user comes from
            ' the login name, not from a successful login.
            Return User.IsNotNull
        End Get
    End Property

    ''' <summary>
    ''' Changed only by the three Start* setters when they are set True, and saved on successful
    ''' login through SetLastApplicationType.
    ''' </summary>
    Private Property AutoStartApplicationType As ApplicationTypeEnum

    ''' <summary>
    ''' Set by a failed OK attempt and cleared by ResetLoginFailed.
    ''' </summary>
    Private Property LoginFailed As Boolean

    Private _integratedSecurity As Boolean
    Public Property IntegratedSecurity As Boolean
        Get
            Return _integratedSecurity
        End Get
        Set
            _integratedSecurity = Value
            If Value Then
                ' The operating-system user name is used first, then replaced by the data store's
                ' Windows user name when that is non-empty. Each assignment runs the LoginName
                ' setter and its reloads.
                LoginName = Environment.UserName
                Dim username = Info.ProjektManagementDataStoreBL.GetWindowUserName
                If Not String.IsNullOrEmpty(username) Then LoginName = username

            End If
            RaisePropertyChanged(Function() IntegratedSecurity)
            RaisePropertyChanged(Function() LoginVisible)
            RaisePropertyChanged(Function() LoginName)
        End Set
    End Property
    Private _loginvisible As Boolean
    Public Property LoginVisible As Boolean
        Get
            ' The stored value is ignored: the login fields are hidden only when integrated
            ' authentication is both enabled and selected. For example, enabled True with
            ' IntegratedSecurity False makes them visible.
            If IntegratedAuthenticationEnabled And IntegratedSecurity Then
                _loginvisible = False
            Else
                _loginvisible = True
            End If
            Return _loginvisible
        End Get
        Set
            _loginvisible = Value
            RaisePropertyChanged(Function() LoginVisible)
        End Set
    End Property

    Public ReadOnly Property AuthenticationTypes As Dictionary(Of Boolean, String)
        Get
            ' A new dictionary is built on each read. Its Boolean keys correspond to the values of
            ' IntegratedSecurity.
            Return New Dictionary(Of Boolean, String) From {
            {True, "Windows-Authentifizierung"},
            {False, "CynoDor-Authentifizierung"}
        }
        End Get
    End Property

    Private _integratedAuthenticationEnabled As Boolean
    Public Property IntegratedAuthenticationEnabled As Boolean
        Get
            Return _integratedAuthenticationEnabled
        End Get
        Set
            _integratedAuthenticationEnabled = Value
            RaisePropertyChanged(Function() IntegratedAuthenticationEnabled)
        End Set
    End Property

#End Region

#Region "Funktionen"

#Region "General"

    ''' <summary>
    ''' IntegratedSecurity is set early because, when True, it rewrites LoginName and triggers its
    ''' reloads. ConfigurationDataEnabled comes after the group-collection and start-app refresh, so
    ''' when True it can switch the configuration and reload the collections again.
    ''' </summary>
    Private Sub RefreshDefaultSettings()
        Autostart = Info.UserSettings.AutoStart
        IntegratedSecurity = Info.UserSettings.IntegratedSecurity
        IntegratedAuthenticationEnabled = AppInfo.UseAuthSelection
        RefreshLastGroupCollectionList(Info.UserSettings.LastUser)
        RefreshStartApp()
        ConfigurationDataEnabled = Info.UserSettings.UseMultiCynoDorManagement
        SetStatusText(AppInfo.ConnectionInfoString, StatusTextTypeEnum.Normal)
        RaisePropertyChanged(NameOf(SelectedLastGroupCollection))
    End Sub

#End Region

#Region "LastApplication Start"

    Private Sub RefreshConfigurationData()
        ConfigurationData = AppInfo.Config.ConfigurationNameList
        ConfigurationName = Info.UserSettings.CynoDorManagement
    End Sub

    ''' <summary>
    ''' Resets the chooser to collapsed and management to off, then decides from the user's flags.
    ''' With both Project and City, the chooser is shown and the last used type selects one: Lite or
    ''' City gives City, anything else gives Project. With only one flag, that application is
    ''' started without a chooser. With neither flag, management is started only for admins. An
    ''' empty login name leaves User unchanged.
    ''' </summary>
    Private Sub RefreshStartApp()
        StartAppChooserVisibility = Visibility.Collapsed
        StartCynoDorManagement = False
        If LoginName.IsNotEmpty Then
            User = Info.ProjektManagementDataStoreBL.GetUser(LoginName)
            If User.IsNotNull() Then
                If User.Project AndAlso User.City Then
                    StartAppChooserVisibility = Visibility.Visible
                    Select Case ProjektManagementDataStoreBL.GetLastApplicationType(User)
                        Case ApplicationTypeEnum.Unknown, ApplicationTypeEnum.CynoDorProject
                            StartCynoDorProject = True
                        Case ApplicationTypeEnum.CynoDorLite, ApplicationTypeEnum.CynoDorCity
                            StartCynoDorCity = True
                        Case Else
                            StartCynoDorProject = True
                    End Select
                ElseIf User.Project Then
                    StartCynoDorProject = True
                ElseIf User.City Then
                    StartCynoDorCity = True
                ElseIf Not User.City AndAlso Not User.Project Then
                    If User.Admin Then StartCynoDorManagement = True
                End If
            End If
        End If
    End Sub

#End Region

#Region "Login"

    Private Sub ResetLoginFailed()
        ' Runs only once after a failure, so each keystroke does not rewrite the status text.
        If LoginFailed Then
            SetStatusText(AppInfo.ConnectionInfoString, StatusTextTypeEnum.Normal)
            LoginFailed = False
        End If
    End Sub

#End Region

#Region "New Password"

    Private Sub ExecuteOkCommand()
        Try
            ' When both integrated flags are True, the inner Not(...) is False, so only an empty
            ' LoginName is rejected here. An empty password on the password path is handled below
            ' by leaving loginUser Nothing.
            If String.IsNullOrEmpty(LoginName) OrElse ((IntegratedSecurity And IntegratedAuthenticationEnabled) AndAlso Not (IntegratedSecurity OrElse String.IsNullOrEmpty(Password))) Then
                LoginFailed = True
                SetStatusText("Login nicht möglich.", StatusTextTypeEnum.Error)
                Return
            End If

            ' Restored to the arrow cursor in the Finally block, including on early errors.
            MyWindow.Cursor = Cursors.Wait

            Using ManagementBL = Info.ProjektManagementDataStoreBL

                Dim loginUser As User = Nothing
                ' The Windows path looks the user up by name only, with no password. The password
                ' path queries the store only for a non-empty password; otherwise loginUser stays
                ' Nothing and the attempt counts as failed.
                If IntegratedSecurity And IntegratedAuthenticationEnabled Then
                    LoginName = Environment.UserName
                    Dim userName = Info.ProjektManagementDataStoreBL.GetWindowUserName
                    If Not String.IsNullOrEmpty(userName) Then LoginName = userName
                    loginUser = ManagementBL.GetUser(LoginName)
                ElseIf Not String.IsNullOrEmpty(Password) Then
                    loginUser = ManagementBL.GetUser(LoginName, Password)
                End If
                If loginUser.IsNotNull Then
                    SetStatusText("Login erfolgreich.", StatusTextTypeEnum.Success)
                    ' Loaded inside the Using block, before the data store object is disposed.
                    loginUser.UserAppData.LazyLoad()
                    AppInfo.User = Nothing
                    Info.UserSettings.AutoStart = Autostart
                    Info.UserSettings.IntegratedSecurity = IntegratedSecurity
                    ' Only a WarningException from saving the start type or from InitUser is
                    ' caught. It leaves the window open with the message shown, and DialogResult
                    ' stays False. Other exceptions propagate past the Finally block.
                    Try
                        ManagementBL.SetLastApplicationType(loginUser.Name, AutoStartApplicationType)
                        MapBasicEntryPoints.InitUser(loginUser.Name)
                        DialogResult = True
                        MyWindow.Close()
                    Catch ex As CynoDor.Shared.Error.WarningException
                        SetStatusText(ex.Message, StatusTextTypeEnum.Error)
                    End Try
                Else
                    ' A failed attempt clears the user from MapBasicEntryPoints and sets
                    ' LoginFailed. The licence notice is shown only when the CheckLicence metadata
                    ' value converts to True.
                    MapBasicEntryPoints.ClearUser()
                    LoginFailed = True
                    SetStatusText("Login nicht erfolgreich.", StatusTextTypeEnum.Error)
                    If Extensions.ObjectExtensions.ConvertToBoolean(ManagementBL.GetCynoDorMetaData(CynoDorMetaDataKey.CheckLicence), False) Then Project.Management.Shared.Helper.MessageBoxOk($"Diese Managementdatenbank wurde noch nicht lizenziert.{Environment.NewLine}Bitte starten Sie CynoDor neu.", "Hinweis", CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Information)
                End If
            End Using

        Finally
            ' Guarded because the Finally block also runs when an exception is thrown.
            If MyWindow IsNot Nothing Then MyWindow.Cursor = Cursors.Arrow
        End Try
    End Sub

    Private Sub ExecuteNewPasswordCommand()
        Try
            ' Needs only a user loaded from the typed login name, not a successful login. The
            ' dialog result is not used afterwards.
            If User.IsNull Then Exit Sub
            Dim win = New Client.UserManagement.NewPasswordWindow(User, NewPasswordWindowVM.Mode.ChangePassword)
            ' The owner is the window that hosts MyWindow, so the dialog stays centred on and
            ' above it.
            If MyWindow.IsNotNull Then win.Owner = Window.GetWindow(MyWindow)
            If win.ShowDialog Then

            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub ConfigurationDataViewCurrentChanged(sender As Object, e As EventArgs)
        Try
            ' Picking an entry writes ConfigurationName, which saves and reloads the configuration
            ' when the name changed. A Nothing current item, such as one outside the list, is
            ' ignored.
            If _configurationDataView.CurrentItem IsNot Nothing Then ConfigurationName = DirectCast(_configurationDataView.CurrentItem, String)
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

#End Region

#Region "LastGroupCollections"

    Private _lastGropCollections As List(Of GroupCollectionVM)
    Public Property LastGroupCollections As List(Of GroupCollectionVM)
        Get
            Return _lastGropCollections
        End Get
        Set
            _lastGropCollections = value
            RaisePropertyChanged(NameOf(LastGroupCollections))
            RaisePropertyChanged(NameOf(SelectedLastGroupCollection))
        End Set
    End Property

    Private _groupCollections As ListCollectionView
    ''' <summary>
    ''' Built lazily on first read from the current LastGroupCollections list.
    ''' </summary>
    Public Property LastGroupCollectionsView As ListCollectionView
        Get
            If _groupCollections.IsNull Then _groupCollections = GetGroupCollections()
            Return _groupCollections
        End Get
        Set
            _groupCollections = value
            RaisePropertyChanged(Function() LastGroupCollectionsView)
        End Set
    End Property

    Private _selectedLastGroupCollection As GroupCollectionVM
    Public Property SelectedLastGroupCollection As GroupCollectionVM
        Get
            Return _selectedLastGroupCollection
        End Get
        Set
            _selectedLastGroupCollection = value
            RaisePropertyChanged(NameOf(SelectedLastGroupCollection))
        End Set
    End Property

    Private Sub RefreshLastGroupCollectionList(username As String)

        ' The last used group collection id is read from the user's app data before the list is
        ' rebuilt, so it can drive the selection below.
        Dim lastAppType = UserAppDataBL.GetUserAppDataValue(username, UserAppDataKey.LastUsedGroupCollection, ApplicationNameKey.CynoDor)

        ' Two header entries of types LastGroups and Groups come first. One entry per collection
        ' returned by the store is added after them.
        Dim lastgroupCollections As New List(Of GroupCollectionVM) From {
            New GroupCollectionVM With {.Type = GroupCollectionVM.CollectionType.LastGroups},
            New GroupCollectionVM With {.Type = GroupCollectionVM.CollectionType.Groups}
        }

        Using ManagementBL = Info.ProjektManagementDataStoreBL
            ' This also sets User, which may raise UserChanged and update AppInfo.User as a side
            ' effect.
            User = ManagementBL.GetUser(username)
            If User.IsNotNull Then
                For Each g In ManagementBL.GetLatestTenGroupCollections(User)
                    lastgroupCollections.Add(New GroupCollectionVM With {.GroupCollection = g})
                Next
            End If
        End Using
        LastGroupCollections = lastgroupCollections
        ' A fresh view is built over the new list. Its constructor picks a default selection,
        ' which the code below then replaces.
        LastGroupCollectionsView = GetGroupCollections()

        If lastAppType.IsNotEmpty Then

            ' Selects the entry whose Id matches the stored value. If no entry matches,
            ' FirstOrDefault gives Nothing and the selection is cleared.
            SelectedLastGroupCollection = LastGroupCollectionsView.OfType(Of GroupCollectionVM)().Where(Function(gc) gc.Id.IsEqual(lastAppType, True)).Select(Function(gc) gc).FirstOrDefault

        Else

            ' With no stored value, the LastGroups header entry is selected.
            SelectedLastGroupCollection = LastGroupCollectionsView.OfType(Of GroupCollectionVM)().Where(Function(gc) gc.Type = GroupCollectionVM.CollectionType.LastGroups).Select(Function(gc) gc).FirstOrDefault

        End If

    End Sub

    Private Function GetGroupCollections() As System.Windows.Data.ListCollectionView
        ' The view wraps the list itself, so it shows the list as it is when this runs.
        Dim v As New System.Windows.Data.ListCollectionView(LastGroupCollections)
        ' Sorted by Type first, so the header entries stay ahead of the individual collections,
        ' then by Name. Entries are grouped by UserGroup.
        v.SortDescriptions.Add(New System.ComponentModel.SortDescription("Type", System.ComponentModel.ListSortDirection.Ascending))
        v.SortDescriptions.Add(New System.ComponentModel.SortDescription("Name", System.ComponentModel.ListSortDirection.Ascending))
        v.GroupDescriptions.Add(New System.Windows.Data.PropertyGroupDescription("UserGroup"))
        ' Uses the view's initial current item as a default selection. TryCast yields Nothing when
        ' there is no current item.
        SelectedLastGroupCollection = TryCast(v.CurrentItem, GroupCollectionVM)
        Return v
    End Function

#End Region

#End Region

End Class
End Namespace
