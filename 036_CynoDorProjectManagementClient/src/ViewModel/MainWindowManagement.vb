' View model for the main management window. It makes sure a working database connection exists,
' shows one management control at a time in ContentData, and keeps a set of mutually exclusive
' toggle flags in step with whichever control is shown. Each Show routine asks the current control
' whether it may close, builds the new control, routes that control's status messages to the
' custom status bar label, then clears every toggle and sets its own. Collapsing the login control
' with a user present reopens the user's saved startup tab, starts the update-message and
' database-version checks, and refreshes CanUpdate. The flag that limits the update request is
' shared by every instance, and SaveUserStartupTab and SetUserStartupTab write and read the same
' per-user StartupTab number.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Forms
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.Manager
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.Update
Imports CynoDor.Shared.Error
Imports CynoDor.SharedUI.Extensions
Imports CynoDor.Project.Management.Client.ImExport
Imports CynoDor.Extensions

Namespace ViewModel
    ''' <summary>
    ''' Bound as the data context of the main window; commands, toggle flags and status bar texts
    ''' all raise change notifications through ViewModelBase.RaisePropertyChanged.
    ''' </summary>
    Public Class MainWindowManagement
        Inherits ViewModelBase

        ''' <summary>
        ''' Shared by every instance, so once any instance has started an update-message worker,
        ''' later SetUpdateStatus(False) calls return early and only SetUpdateStatus(True) issues a
        ''' new request.
        ''' </summary>
        Private Shared UpdateStatusRequested As Boolean = False

        ''' <summary>
        ''' Raised only by forwarding the UpdateControl event of the same name; the two lock events
        ''' below are forwarded the same way.
        ''' </summary>
        Public Event DoCloseWindow()

        Public Event DoLockClosingForm()

        Public Event DoUnlockClosingForm()

        Public Sub New()
            ' Runs first. If the connection test fails, the database dialog is shown modally and
            ' the configuration is reloaded, so the user check and status bar below read the
            ' refreshed settings.
            TestConnectionSettings()

            ' A user already present means no login step is needed. Collapsing the login control
            ' runs its setter, which opens the saved startup tab, runs both status checks and
            ' refreshes CanUpdate. The calls after it repeat those checks, and
            ' SetUpdateStatus(False) returns early if the setter already started a worker.
            If ApplicationInfo.GetInfo.User IsNot Nothing Then
                LoginControlVisibility = Visibility.Collapsed
                SetUpdateStatus(False)
                SetErrorStatus()
            End If

            ' Runs whether or not a user is known, so the server and version labels show even
            ' behind the login control.
            InitStatusBar()
        End Sub

#Region " Public properties "

        Private _canUpdate As Boolean

        ''' <summary>
        ''' Feeds the can-execute predicate of ShowUpdateCommand. RefreshCanUpdate sets it from the
        ''' data store for the current user.
        ''' </summary>
        Public Property CanUpdate() As Boolean
            Get
                Return _canUpdate
            End Get
            Set(ByVal value As Boolean)
                _canUpdate = value
                RaisePropertyChanged("CanUpdate")
            End Set
        End Property

        Private _contentData As BaseManagementControl

        ''' <summary>
        ''' The single control on display. Every Show routine replaces it only after
        ''' CanCloseContentControl agrees, and ShowHelp chooses the help topic from its runtime
        ''' type.
        ''' </summary>
        Public Property ContentData() As BaseManagementControl
            Get
                Return _contentData
            End Get
            Set(ByVal value As BaseManagementControl)
                _contentData = value
                RaisePropertyChanged("ContentData")
            End Set
        End Property

        ''' <summary>
        ''' True when nothing is shown; otherwise the current control decides. When it returns
        ''' False, the Show routines leave both the content and the toggles unchanged.
        ''' </summary>
        Public ReadOnly Property CanCloseContentControl As Boolean
            Get
                If ContentData Is Nothing Then Return True

                Return ContentData.CanClose
            End Get
        End Property

        Private _showUserCommandIsChecked As Boolean

        ''' <summary>
        ''' One of nine toggle flags. UncheckToggleButtons clears all nine, each Show routine then
        ''' sets its own, and SaveUserStartupTab maps the checked flag to a StartupTab value.
        ''' </summary>
        Public Property ShowUserCommandIsChecked() As Boolean
            Get
                Return _showUserCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showUserCommandIsChecked = value
                RaisePropertyChanged("ShowUserCommandIsChecked")
            End Set
        End Property

        Private _showUserInterfaceCommandIsChecked As Boolean

        Public Property ShowUserInterfaceCommandIsChecked() As Boolean
            Get
                Return _showUserInterfaceCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showUserInterfaceCommandIsChecked = value
                RaisePropertyChanged("ShowUserInterfaceCommandIsChecked")
            End Set
        End Property

        Private _showPathCommandIsChecked As Boolean

        Public Property ShowPathCommandIsChecked() As Boolean
            Get
                Return _showPathCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showPathCommandIsChecked = value
                RaisePropertyChanged("ShowPathCommandIsChecked")
            End Set
        End Property

        Private _showImExportCommandIsChecked As Boolean

        Public Property ShowImExportCommandIsChecked() As Boolean
            Get
                Return _showImExportCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showImExportCommandIsChecked = value
                RaisePropertyChanged("ShowImExportCommandIsChecked")
            End Set
        End Property

        Private _showManagerCommandIsChecked As Boolean

        Public Property ShowManagerCommandIsChecked() As Boolean
            Get
                Return _showManagerCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showManagerCommandIsChecked = value
                RaisePropertyChanged("ShowManagerCommandIsChecked")
            End Set
        End Property

        Private _showGroupCommandIsChecked As Boolean

        Public Property ShowGroupCommandIsChecked() As Boolean
            Get
                Return _showGroupCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showGroupCommandIsChecked = value
                RaisePropertyChanged("ShowGroupCommandIsChecked")
            End Set
        End Property

        Private _showLicenseCommandIsChecked As Boolean

        ''' <summary>
        ''' StartupTab has no license member. With only this flag checked, SaveUserStartupTab
        ''' matches no branch and saves Group.
        ''' </summary>
        Public Property ShowLicenseCommandIsChecked() As Boolean
            Get
                Return _showLicenseCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showLicenseCommandIsChecked = value
                RaisePropertyChanged("ShowLicenseCommandIsChecked")
            End Set
        End Property

        Private _showOptionCommandIsChecked As Boolean

        Public Property ShowOptionCommandIsChecked() As Boolean
            Get
                Return _showOptionCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showOptionCommandIsChecked = value
                RaisePropertyChanged("ShowOptionCommandIsChecked")
            End Set
        End Property

        Private _showUpdateCommandIsChecked As Boolean

        Public Property ShowUpdateCommandIsChecked() As Boolean
            Get
                Return _showUpdateCommandIsChecked
            End Get
            Set(ByVal value As Boolean)
                _showUpdateCommandIsChecked = value
                RaisePropertyChanged("ShowUpdateCommandIsChecked")
            End Set
        End Property

        Private _statusBarLabel As String

        ''' <summary>
        ''' Set once by InitStatusBar to the alias plus the database version string.
        ''' </summary>
        Public Property StatusBarLabel() As String
            Get
                Return _statusBarLabel
            End Get
            Set(ByVal value As String)
                _statusBarLabel = value
                RaisePropertyChanged("StatusBarLabel")
            End Set
        End Property

        Private _statusBarLabelCustom As String

        ''' <summary>
        ''' Receives ShowStatusMessage text from the shown controls and the update control through
        ''' SetCustomStatusBarLabel.
        ''' </summary>
        Public Property StatusBarLabelCustom() As String
            Get
                Return _statusBarLabelCustom
            End Get
            Set(ByVal value As String)
                _statusBarLabelCustom = value
                RaisePropertyChanged("StatusBarLabelCustom")
            End Set
        End Property

        Private _statusBarLabelCustomForeground As Media.Brush

        Public Property StatusBarLabelCustomForeground() As Media.Brush
            Get
                Return _statusBarLabelCustomForeground
            End Get
            Set(ByVal value As Media.Brush)
                _statusBarLabelCustomForeground = value
                RaisePropertyChanged("StatusBarLabelCustomForeground")
            End Set
        End Property

        Private _statusBarLabelServer As String

        Public Property StatusBarLabelServer() As String
            Get
                Return _statusBarLabelServer
            End Get
            Set(ByVal value As String)
                _statusBarLabelServer = value
                RaisePropertyChanged("StatusBarLabelServer")
            End Set
        End Property

        Private _statusBarLabelUpdate As String

        Public Property StatusBarLabelUpdate() As String
            Get
                Return _statusBarLabelUpdate
            End Get
            Set(ByVal value As String)
                _statusBarLabelUpdate = value
                RaisePropertyChanged("StatusBarLabelUpdate")
                ' UpdateAndErrorStatusNotEmpty is computed from this label and StatusBarLabelError
                ' and has no setter of its own, so both setters must notify it.
                RaisePropertyChanged("UpdateAndErrorStatusNotEmpty")
            End Set
        End Property

        Private _statusBarLabelUpdateForeground As Media.Brush

        Public Property StatusBarLabelUpdateForeground() As Media.Brush
            Get
                Return _statusBarLabelUpdateForeground
            End Get
            Set(ByVal value As Media.Brush)
                _statusBarLabelUpdateForeground = value
                RaisePropertyChanged("StatusBarLabelUpdateForeground")
            End Set
        End Property

        ''' <summary>
        ''' True only when both labels hold text, for example an update message plus the
        ''' version-mismatch message. If either is Nothing or empty, the result is False.
        ''' </summary>
        Public ReadOnly Property UpdateAndErrorStatusNotEmpty As Boolean
            Get
                Return Not StatusBarLabelUpdate.IsNullOrEmpty() AndAlso Not StatusBarLabelError.IsNullOrEmpty()
            End Get
        End Property

        Private _statusBarLabelError As String

        Public Property StatusBarLabelError() As String
            Get
                Return _statusBarLabelError
            End Get
            Set(ByVal value As String)
                _statusBarLabelError = value
                RaisePropertyChanged("StatusBarLabelError")
                ' Notified here for the same reason as in the StatusBarLabelUpdate setter.
                RaisePropertyChanged("UpdateAndErrorStatusNotEmpty")
            End Set
        End Property

        Private _statusBarLabelErrorForeground As Media.Brush

        Public Property StatusBarLabelErrorForeground() As Media.Brush
            Get
                Return _statusBarLabelErrorForeground
            End Get
            Set(ByVal value As Media.Brush)
                _statusBarLabelErrorForeground = value
                RaisePropertyChanged("StatusBarLabelErrorForeground")
            End Set
        End Property

        Private ReadOnly Property HelpConfigName As String
            Get
                ' Passed together with the help topic to ApplicationInfo.ShowHelp.
                Return "CynoDor_Management"
            End Get
        End Property

        ''' <summary>
        ''' Starts Visible, so the login control shows and the toolbar stays hidden until the value
        ''' is set to Collapsed.
        ''' </summary>
        Private _loginControlVisibility As Visibility = Visibility.Visible

        Public Property LoginControlVisibility() As Visibility
            Get
                Return _loginControlVisibility
            End Get
            Set(ByVal value As Visibility)
                _loginControlVisibility = value

                ' Only a switch to Collapsed with a logged-in user restores the startup tab and
                ' starts the status checks. Setting Visible only refreshes CanUpdate and raises
                ' the notifications.
                If value = Visibility.Collapsed AndAlso ApplicationInfo.GetInfo.User IsNot Nothing Then
                    ' Runs before the status checks, so a saved Update tab issues its forced
                    ' request first and the following SetUpdateStatus(False) returns early.
                    SetUserStartupTab()
                    SetUpdateStatus(False)
                    SetErrorStatus()
                End If

                ' Runs on every set and reads the user name from ApplicationInfo, so the update
                ' command's enablement follows the current user.
                RefreshCanUpdate()

                RaisePropertyChanged("LoginControlVisibility")
                ' ToolbarVisibility is derived from this property, so it is notified here.
                RaisePropertyChanged("ToolbarVisibility")
            End Set
        End Property

        ''' <summary>
        ''' The inverse of the login control: hidden while the login control is Visible, and shown
        ''' when it is Collapsed or Hidden.
        ''' </summary>
        Public ReadOnly Property ToolbarVisibility() As Visibility
            Get
                If LoginControlVisibility = Visibility.Visible Then
                    Return Visibility.Collapsed
                Else
                    Return Visibility.Visible
                End If
            End Get
        End Property

        Private _updateControl As UpdateInfoControl

        ''' <summary>
        ''' Created on first access and then reused, unlike the other views, which are rebuilt on
        ''' every Show. Its four events are wired once here: status text goes to the custom label,
        ''' and the three window events are re-raised by this view model.
        ''' </summary>
        Public ReadOnly Property UpdateControl As UpdateInfoControl
            Get
                If (IsNothing(_updateControl)) Then
                    _updateControl = New UpdateInfoControl()
                    AddHandler _updateControl.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    AddHandler _updateControl.DoCloseWindow, AddressOf updatecontrol_DoCloseWindow
                    AddHandler _updateControl.DoLockClosingForm, AddressOf updatecontrol_DoLockClosingForm
                    AddHandler _updateControl.DoUnlockClosingForm, AddressOf updatecontrol_DoUnLockClosingForm
                End If

                Return _updateControl
            End Get
        End Property

#End Region

#Region " RelayCommands "

        Private _showGroupCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowGroupCommand As System.Windows.Input.ICommand
            Get
                If _showGroupCommand.IsNull Then
                    ' Each command is built lazily once per instance. Function() True keeps it
                    ' always executable, and the handler itself checks whether the current control
                    ' may close.
                    _showGroupCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowGroup)
                End If

                Return _showGroupCommand
            End Get
        End Property

        Private _showUserCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowUserCommand As System.Windows.Input.ICommand
            Get
                If _showUserCommand.IsNull Then
                    _showUserCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowUser)
                End If

                Return _showUserCommand
            End Get
        End Property

        Private _showUserInterfaceCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowUserInterfaceCommand As System.Windows.Input.ICommand
            Get
                If _showUserInterfaceCommand.IsNull Then
                    _showUserInterfaceCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowUserInterface)
                End If

                Return _showUserInterfaceCommand
            End Get
        End Property

        Private _showManagerCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowManagerCommand As System.Windows.Input.ICommand
            Get
                If _showManagerCommand.IsNull Then
                    _showManagerCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowManager)
                End If

                Return _showManagerCommand
            End Get
        End Property

        ''' <summary>
        ''' Hidden when the application alias matches "quavovo". The import/export and update
        ''' visibilities use the same test.
        ''' </summary>
        Public ReadOnly Property ShowManagerCommandVisibility As Boolean
            Get
                Return Not CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias.IsEqual("quavovo", True)
            End Get
        End Property

        Private _showPathCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowPathCommand As System.Windows.Input.ICommand
            Get
                If _showPathCommand.IsNull Then
                    _showPathCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowPath)
                End If

                Return _showPathCommand
            End Get
        End Property

        Private _showImExportCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowImExportCommand As System.Windows.Input.ICommand
            Get
                If _showImExportCommand.IsNull Then
                    _showImExportCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowImExport)
                End If

                Return _showImExportCommand
            End Get
        End Property

        ''' <summary>
        ''' The same alias test as ShowManagerCommandVisibility, read on every access.
        ''' </summary>
        Public ReadOnly Property ShowImExportCommandVisibility As Boolean
            Get
                Return Not CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias.IsEqual("quavovo", True)
            End Get
        End Property

        Private _showLicenseCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowLicenseCommand As System.Windows.Input.ICommand
            Get
                If _showLicenseCommand.IsNull Then
                    _showLicenseCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ExecuteShowLicenseCommand)
                End If

                Return _showLicenseCommand
            End Get
        End Property

        Public ReadOnly Property ShowLicenseCommandVisibility As Boolean
            Get
                ' Always True, unlike the manager, import/export and update visibilities.
                Return True
            End Get
        End Property

        Private _showOptionCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowOptionCommand As System.Windows.Input.ICommand
            Get
                If _showOptionCommand.IsNull Then
                    _showOptionCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowOption)
                End If

                Return _showOptionCommand
            End Get
        End Property

        Public ReadOnly Property ShowOptionCommandVisibility As Boolean
            Get
                ' Always True, like the license visibility.
                Return True
            End Get
        End Property

        Private _showUpdateCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowUpdateCommand As System.Windows.Input.ICommand
            Get
                If _showUpdateCommand.IsNull Then
                    ' The only command with a real predicate: it executes only while CanUpdate is
                    ' True.
                    _showUpdateCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() CanUpdate, AddressOf ShowUpdate)
                End If

                Return _showUpdateCommand
            End Get
        End Property

        Public ReadOnly Property ShowUpdateCommandVisibility As Boolean
            Get
                ' The same alias test as the manager and import/export visibilities.
                Return Not CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias.IsEqual("quavovo", True)
            End Get
        End Property

        Private _sendErrorCommand As System.Windows.Input.ICommand

        Public ReadOnly Property SendErrorCommand As System.Windows.Input.ICommand
            Get
                If _sendErrorCommand.IsNull Then
                    ' Always executable and independent of ContentData; it only opens the
                    ' send-error dialog.
                    _sendErrorCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ExecuteSendErrorCommand)
                End If

                Return _sendErrorCommand
            End Get
        End Property

        Private _showHelpCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowHelpCommand As System.Windows.Input.ICommand
            Get
                If _showHelpCommand.IsNull Then
                    ' Always executable; the chosen topic depends on the control shown when the
                    ' command runs.
                    _showHelpCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowHelp)
                End If

                Return _showHelpCommand
            End Get
        End Property

        Private _showAboutCommand As System.Windows.Input.ICommand

        Public ReadOnly Property ShowAboutCommand As System.Windows.Input.ICommand
            Get
                If _showAboutCommand.IsNull Then
                    _showAboutCommand = New ViewModelCommand(Of MainWindowManagement)(Me, Function() True, AddressOf ShowAbout)
                End If

                Return _showAboutCommand
            End Get
        End Property
#End Region

        Private _DisplayName As String

        Public ReadOnly Property DisplayName As String
            Get
                ' Built on first read and then cached, so the alias is read at that moment and not
                ' again.
                If (String.IsNullOrEmpty(_DisplayName)) Then
                    _DisplayName = $"{CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias} Management"
                End If

                Return _DisplayName
            End Get
        End Property

        Private Sub RefreshCanUpdate()
            ' The Using block opens a data store context only for this one query and disposes of
            ' it afterwards.
            Using entityContext = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                CanUpdate = entityContext.CanUpdate(ApplicationInfo.GetInfo.User.Name)
            End Using
        End Sub

        Private Sub SetErrorStatus()
            Try
                ' Compares database and program versions over the configured connection. On a
                ' mismatch the error label gets a red message; otherwise the label keeps whatever
                ' it held.
                Dim checkUpdate = New Project.ManagementData.UpdateDatabase(ApplicationInfo.GetInfo.CynoDorConfigConnectionInfo)

                If checkUpdate.AreVersionsDifferent Then
                    StatusBarLabelError = "Die Datenbankversion unterscheidet sich von der Programmversion."
                    StatusBarLabelErrorForeground = Media.Brushes.Red
                End If

            Catch ex As Exception
                ' Failures are logged, not shown, so an error in the version check does not stop
                ' the constructor or the login setter.
                Fehler.Protocol.Write(ex)
            End Try
        End Sub

        Private Sub SetUpdateStatus(ByVal doRequest As Boolean)
            Try

                ' And evaluates both operands. The sub returns early only when a request has
                ' already started and this call does not force one: the setter's False call after
                ' a worker started returns here, while ShowUpdate passes True and requests again.
                If UpdateStatusRequested And doRequest = False Then
                    Exit Sub
                End If

                Using projectManagementDataContext As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    ' Only users the data store allows to update trigger the background fetch; for
                    ' others the update label stays as it was.
                    If projectManagementDataContext.CanUpdate(ApplicationInfo.GetInfo.User.Name) Then
                        Dim updateMessageWorker As New UpdateMessageGetter
                        ' The completion handler is attached before RunWorkerAsync, so the result
                        ' is not missed.
                        AddHandler updateMessageWorker.RunWorkerCompleted, AddressOf UpdateMessageGetter_Finished
                        ' Set before the worker starts, so the repeated call in the constructor
                        ' already sees it and returns.
                        UpdateStatusRequested = True
                        updateMessageWorker.RunWorkerAsync()
                    End If
                End Using
            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try
        End Sub

        Private Sub UpdateMessageGetter_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            ' The worker reports through Result. An Exception is logged, a non-empty string
            ' becomes the red update label, and anything else leaves the label unchanged.
            If TypeOf e.Result Is Exception Then
                Fehler.Protocol.Write(e.Result)
            ElseIf TypeOf e.Result Is String AndAlso Not String.IsNullOrEmpty(e.Result.ToString) Then
                StatusBarLabelUpdate = e.Result.ToString
                StatusBarLabelUpdateForeground = Media.Brushes.Red
            End If
        End Sub

        Private Sub updatecontrol_DoCloseWindow()
            ' Re-raised so listeners of this view model receive the update control's request
            ' without subscribing to the control.
            RaiseEvent DoCloseWindow()
        End Sub

        Private Sub updatecontrol_DoLockClosingForm()
            RaiseEvent DoLockClosingForm()
        End Sub

        Private Sub updatecontrol_DoUnLockClosingForm()
            RaiseEvent DoUnlockClosingForm()
        End Sub

        Private Sub SetCustomStatusBarLabel(ByVal text As String)
            ' Shared target for every control's ShowStatusMessage event.
            StatusBarLabelCustom = text
        End Sub

        Private Sub UncheckToggleButtons()
            ' Clears every toggle, including the user-interface flag, so the caller can then check
            ' only its own. Each setter raises its own change notification.
            ShowGroupCommandIsChecked = False
            ShowOptionCommandIsChecked = False
            ShowUpdateCommandIsChecked = False
            ShowPathCommandIsChecked = False
            ShowImExportCommandIsChecked = False
            ShowManagerCommandIsChecked = False
            ShowUserCommandIsChecked = False
            ShowUserInterfaceCommandIsChecked = False
            ShowLicenseCommandIsChecked = False
        End Sub

#Region "ShowCommands"

        ''' <summary>
        ''' Each Show routine follows the same order: guard the close, build a fresh control,
        ''' subscribe to its status messages, swap it in, reset the toggles, check its own.
        ''' Exceptions are shown to the user.
        ''' </summary>
        Private Sub ShowUser()

            Try
                ' If the current control refuses to close, nothing changes and the previously
                ' checked toggle stays checked.
                If CanCloseContentControl Then
                    Dim userView = New Client.UserManagement.UserManagementControl()
                    ' Messages from the new control land in StatusBarLabelCustom.
                    AddHandler userView.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ContentData = userView
                    ' Cleared after the content swap and before this toggle is set, so only this
                    ' toggle ends up checked.
                    UncheckToggleButtons()
                    ShowUserCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowPath()

            Try
                If CanCloseContentControl Then
                    Dim pathView = New Client.PathManagement.PathManagementControl
                    AddHandler pathView.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ' Replacing ContentData raises its change notification, so the view switches
                    ' to the new control here.
                    ContentData = pathView
                    UncheckToggleButtons()
                    ShowPathCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowImExport()

            Try
                If CanCloseContentControl Then
                    Dim imExportManagement = New ImExportControl
                    AddHandler imExportManagement.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ' The import/export control is rebuilt on every call, so it starts fresh each
                    ' time it is shown.
                    ContentData = imExportManagement
                    UncheckToggleButtons()
                    ShowImExportCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowManager()

            Try
                If CanCloseContentControl Then
                    Dim managerView = New ManagerMainControl
                    AddHandler managerView.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ' The toggle is only set once the swap has succeeded; an exception thrown
                    ' while building the control leaves the old toggle in place.
                    ContentData = managerView
                    UncheckToggleButtons()
                    ShowManagerCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowGroup()

            Try
                If CanCloseContentControl Then
                    Dim groupView = New Client.GroupManagement.GroupManagementControl
                    AddHandler groupView.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ' Group is also the fallback that SetUserStartupTab opens when no tab is
                    ' stored.
                    ContentData = groupView
                    UncheckToggleButtons()
                    ShowGroupCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowUserInterface()

        End Sub

        Private Sub ShowOption()

            Try
                If CanCloseContentControl Then
                    Dim optionManagement = New Client.Settings.OptionManagementControl
                    AddHandler optionManagement.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ' Status messages from the options control are routed to the custom label like
                    ' those of the other views.
                    ContentData = optionManagement
                    UncheckToggleButtons()
                    ShowOptionCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowUpdate()

            Try
                If CanCloseContentControl Then
                    ' Reuses the single lazily built update control and refreshes it each time it
                    ' is shown.
                    ContentData = UpdateControl
                    UpdateControl.Refresh()
                    UncheckToggleButtons()
                    ShowUpdateCommandIsChecked = True
                    ' True forces a new update-message request even if one already ran, so
                    ' reopening this view re-fetches the message.
                    SetUpdateStatus(True)
                End If
            Catch ex As InfoException
            Catch ex As Exception
                ' InfoException is swallowed by the empty catch above it. Other errors are logged
                ' rather than shown, unlike in the other Show routines.
                Fehler.Protocol.Write(ex)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Follows the same pattern as the Show routines. Its toggle is cleared with the others but
        ''' has no StartupTab counterpart.
        ''' </summary>
        Private Sub ExecuteShowLicenseCommand()
            Try
                If CanCloseContentControl Then
                    Dim licenseView = New Client.Licenses.LicenseControl
                    AddHandler licenseView.ShowStatusMessage, AddressOf SetCustomStatusBarLabel
                    ContentData = licenseView
                    UncheckToggleButtons()
                    ShowLicenseCommandIsChecked = True
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Public Sub ShowHelp()
            Try
                ' Stays 0 when ContentData is Nothing or of a type not listed below, and then no
                ' help opens.
                Dim helpTopic = 0

                ' TypeOf checks the runtime type of the shown control. For example, with the path
                ' control shown, its HelpID is taken and, if above 0, passed along with
                ' HelpConfigName.
                If TypeOf ContentData Is UserManagement.UserManagementControl Then
                    Dim userView = DirectCast(ContentData, UserManagement.UserManagementControl)
                    helpTopic = userView.HelpID
                ElseIf TypeOf ContentData Is GroupManagement.GroupManagementControl Then
                    Dim groupView = DirectCast(ContentData, GroupManagement.GroupManagementControl)
                    helpTopic = groupView.HelpID
                ElseIf TypeOf ContentData Is PathManagement.PathManagementControl Then
                    Dim pathView = DirectCast(ContentData, PathManagement.PathManagementControl)
                    helpTopic = pathView.HelpID
                ElseIf TypeOf ContentData Is Settings.OptionManagementControl Then
                    Dim optionView = DirectCast(ContentData, Settings.OptionManagementControl)
                    helpTopic = optionView.HelpID
                ElseIf TypeOf ContentData Is Licenses.LicenseControl Then
                    Dim licenseView = DirectCast(ContentData, Licenses.LicenseControl)
                    helpTopic = licenseView.HelpID
                ElseIf TypeOf ContentData Is ManagerMainControl Then
                    Dim managerView = DirectCast(ContentData, ManagerMainControl)
                    helpTopic = managerView.HelpID
                ElseIf TypeOf ContentData Is UpdateInfoControl Then
                    Dim updateView = DirectCast(ContentData, UpdateInfoControl)
                    helpTopic = updateView.HelpID
                ElseIf TypeOf ContentData Is ImExportControl Then
                    Dim imExportView = DirectCast(ContentData, ImExportControl)
                    helpTopic = imExportView.HelpID
                End If

                ' A HelpID of 0 or less from a matched control also opens no help.
                If helpTopic > 0 Then
                    ApplicationInfo.GetInfo().ShowHelp(helpTopic, HelpConfigName)
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Public Sub ShowAbout()
            ' Owner is resolved to its containing Window, so the dialog opens owned by the main
            ' window. ShowDialog below blocks until the dialog is closed.
            Dim aboutDialog = New Client.Windows.AboutWindow(System.Reflection.Assembly.GetExecutingAssembly()) With {.Owner = Window.GetWindow(Owner)}
            ' Adds the database version and connection string, the same values the status bar
            ' shows.
            aboutDialog.AddInfo("Datenbankversion", ApplicationInfo.GetInfo.DbVersionString)
            aboutDialog.AddInfo("Datenbank", ApplicationInfo.GetInfo.ConnectionInfoString)
            aboutDialog.AddDirectoryPath()
            aboutDialog.AddSystemAndSupportInfo()
            aboutDialog.ShowDialog()
        End Sub

        Private Sub ExecuteSendErrorCommand()
            Try
                ' Opened modally over the main window. Exceptions are shown instead of logged.
                Dim sendError = New SendErrorReport With {.Owner = Window.GetWindow(Owner)}
                sendError.ShowDialog()

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub TestConnectionSettings()
            ' The check runs once per view model, from the constructor, before anything reads
            ' ApplicationInfo.User.
            If Not ProjektManagementDataStoreBL.TestConnectionSettings.Value Then
                Dim managementDatabaseWindow = New DatabaseManagement.DatabaseManagementWindow()
                managementDatabaseWindow.ShowDialog()

                ' Reloads the configuration after the dialog closes, so later ApplicationInfo
                ' reads use whatever settings the dialog saved.
                ApplicationInfo.GetInfo.RefreshConfig()
            End If
        End Sub

        ''' <summary>
        ''' The numbers are stored per user as the startup tab, and both startup-tab routines depend
        ''' on them, so existing members must keep their values.
        ''' </summary>
        Private Enum StartupTab
            Group = 0
            User = 1
            UserInterface = 2
            Manager = 3
            Path = 4
            Options = 6
            Update = 7
            ImExport = 8
        End Enum

        ''' <summary>
        ''' If no toggle is checked, startupTabNumber stays at its default, Group (0), and that value
        ''' is saved. Nothing is saved while no user is logged in.
        ''' </summary>
        Public Sub SaveUserStartupTab()
            If ApplicationInfo.GetInfo.User IsNot Nothing Then
                Dim startupTabNumber As StartupTab
                ' The first checked flag in this order wins; the Show routines normally leave only
                ' one flag set.
                If ShowGroupCommandIsChecked Then
                    startupTabNumber = StartupTab.Group
                ElseIf ShowUserCommandIsChecked Then
                    startupTabNumber = StartupTab.User
                ElseIf ShowUserInterfaceCommandIsChecked Then
                    startupTabNumber = StartupTab.UserInterface
                ElseIf ShowManagerCommandIsChecked Then
                    startupTabNumber = StartupTab.Manager
                ElseIf ShowPathCommandIsChecked Then
                    startupTabNumber = StartupTab.Path
                ElseIf ShowImExportCommandIsChecked Then
                    startupTabNumber = StartupTab.ImExport
                ElseIf ShowOptionCommandIsChecked Then
                    startupTabNumber = StartupTab.Options
                ElseIf ShowUpdateCommandIsChecked Then
                    startupTabNumber = StartupTab.Update
                End If

                ' Saves the enum's number for the user under the management application and
                ' startup-tab keys.
                UserAppDataBL.AddUpdateUserAppData(ApplicationInfo.GetInfo.User, ApplicationNameKey.Management, UserAppDataKey.ManagementStartupTab, startupTabNumber)
            End If
        End Sub

        Private Sub SetUserStartupTab()
            ' Returns the user's stored values for that key; only the first value is used.
            Dim startupTabList = UserAppDataBL.GetUserAppData(ApplicationInfo.GetInfo.User, UserAppDataKey.ManagementStartupTab, ApplicationNameKey.Management)
            Dim selectedTab As StartupTab

            ' The Count is converted to Boolean, so any non-zero count reads the first value. With
            ' nothing stored, selectedTab stays 0, which is Group.
            If startupTabList.Count Then
                ' CInt, then conversion to the enum. A stored number with no member matches no
                ' Case below, so no tab opens.
                selectedTab = CInt(startupTabList.First)
            End If

            ' Cleared first, so that if the chosen routine opens nothing (a refused close, or
            ' ShowUserInterface), no stale toggle stays checked.
            UncheckToggleButtons()

            Select Case selectedTab
                Case StartupTab.Group
                    ShowGroup()
                Case StartupTab.User
                    ShowUser()
                Case StartupTab.UserInterface
                    ShowUserInterface()
                Case StartupTab.Manager
                    ShowManager()
                Case StartupTab.Path
                    ShowPath()
                Case StartupTab.Options
                    ShowOption()
                Case StartupTab.Update
                    ' Forces an update request when CanUpdate allows it. The setter's
                    ' SetUpdateStatus(False) that follows then returns early because the shared
                    ' flag is set.
                    ShowUpdate()
                Case StartupTab.ImExport
                    ShowImExport()
            End Select
        End Sub

        Private Sub InitStatusBar()
            ' The connection string goes to the server label, and the product title line combines
            ' the alias with the database version string.
            StatusBarLabelServer = ApplicationInfo.GetInfo.ConnectionInfoString
            StatusBarLabel = $"{ CynoDor.Project.Management.Shared.Globals.AppInfo.AppAlias} Management Version {ApplicationInfo.GetInfo.DbVersionString}"
        End Sub

    End Class
End Namespace
