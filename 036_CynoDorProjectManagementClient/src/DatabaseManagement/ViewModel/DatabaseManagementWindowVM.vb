' Runs the WPF dialog that lists the application's database configurations and lets the user pick,
' add, delete or check one. RefreshConfigurationData rebuilds the bound collection from
' AppInfo.Config: the management configurations, plus the SQL server entry when one exists. The
' add and delete commands change AppInfo.Config, save it and then rebuild the list. Changing the
' selection first saves unsaved edits on the outgoing item and records its reference name in
' ChangedConfigNames. The window passed to the constructor is closed by the Ok and Close commands,
' and Ok sets its DialogResult only after the selected connection is checked or accepted.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Forms
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.SharedUI.ViewModel.RoutedViewModels
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Const
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.SharedUI.ViewModel
Imports Fehler = CynoDor.Project.Management.Client.Fehler
Imports SWL = CynoDor.SharedWithLoggingExceptions

Namespace DatabaseManagement.ViewModel
    Public Class DatabaseManagementWindowVM
        Inherits ViewModelBase

#Region "Fields"

        ''' <summary>
        ''' View over _configurationData that supplies the Name sort and the current position. It is
        ''' assigned only in the ConfigurationData setter, so it stays Nothing until a non-null
        ''' collection has been set there.
        ''' </summary>
        Private _configurationDataView As CollectionView
        Private _configurationData As ObservableCollection(Of DatabaseSettingsViewItem)
        Private _selectedConfiguration As DatabaseSettingsViewItem
        Private _visibility As Visibility
        Private _okCommand As ICommand
        Private _closeCommand As ICommand
        Private _addCommand As ICommand
        Private _deleteCommand As ICommand
        Private _addDatabaseCommand As ICommand
        Private _deleteDatabaseCommand As ICommand
        Private _refreshCommand As ICommand

#End Region 'Fields

#Region "Constructor"

        ''' <summary>
        ''' Loads the list, then preselects the entry whose trimmed name equals the application's
        ''' management name. Otherwise it takes the first entry, or Nothing when the list is empty.
        ''' The setter's save step does nothing here because no item was selected before.
        ''' </summary>
        Public Sub New(ByVal opener As Window)
            Me.Opener = opener

            RefreshConfigurationData()

            ' Both sides are trimmed, so an entry named " Main " still matches a management name
            ' "Main".
            Dim selectedByDefault As DatabaseSettingsViewItem = ConfigurationData.FirstOrDefault(Function(cd As DatabaseSettingsViewItem) Trim(cd.Name) = ApplicationInfo.GetInfo.CynoDorManagementName.Trim)
            SelectedConfiguration = If(selectedByDefault, ConfigurationData.FirstOrDefault)
        End Sub

#End Region 'Constructor


#Region "Private Properties"

        ''' <summary>
        ''' Collects the reference names of configurations whose edits were saved while this dialog
        ''' was open, added through AddUnique in SaveSelectedSettings.
        ''' </summary>
        Public Property ChangedConfigNames As List(Of String) = New List(Of String)
        ''' <summary>
        ''' When True, Ok refuses an invalid connection outright instead of asking the user whether
        ''' to keep it.
        ''' </summary>
        Public Property IsInitialInstallation As Boolean = False
        Private Property Opener As Window

#End Region 'Private Properties

#Region "Public Properties"

        Private ReadOnly Property AppInfo As [Shared].ApplicationInfo
            Get
                Return ApplicationInfo.GetInfo()
            End Get
        End Property

        Public Property ConfigurationData As ObservableCollection(Of DatabaseSettingsViewItem)
            Set(ByVal Value As ObservableCollection(Of DatabaseSettingsViewItem))
                _configurationData = Value
                If _configurationData.IsNotNull Then
                    ' Each new collection gets its own default view, and the Name sort is attached
                    ' to it here. The view therefore shows items by name even when an item was
                    ' inserted at index 0 of the collection.
                    _configurationDataView = CType(CollectionViewSource.GetDefaultView(_configurationData), CollectionView)
                    _configurationDataView.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))
                End If
                Me.RaisePropertyChanged(Function() Me.ConfigurationData)

            End Set
            Get
                Return _configurationData
            End Get
        End Property
        Public Property SelectedConfiguration As DatabaseSettingsViewItem
            Set(ByVal value As DatabaseSettingsViewItem)
                ' Saves pending edits on the outgoing item before it is replaced, so switching
                ' entries does not drop changes. This also runs when the same item is assigned
                ' again.
                SaveSelectedSettings()
                _selectedConfiguration = value
                If _selectedConfiguration.IsNotNull() Then
                    _selectedConfiguration.Refresh()
                End If
                Me.RaisePropertyChanged(Function() Me.SelectedConfiguration)
            End Set
            Get
                Return _selectedConfiguration
            End Get
        End Property

        Public Property MyVisibility As Visibility
            Get
                Return _visibility
            End Get
            Set(value As Visibility)
                _visibility = value
                Me.RaisePropertyChanged(Function() MyVisibility)
            End Set
        End Property

        Public ReadOnly Property ConfigurationsVisible As Boolean
            Get
                ' The selector shows only with at least two entries and with the multi-management
                ' user setting on. A null or one-entry list hides it.
                Return ConfigurationData.IsNotNull AndAlso ConfigurationData.Count > 1 AndAlso AppInfo.UserSettings.UseMultiCynoDorManagement
            End Get
        End Property

#End Region 'Public Properties

#Region "Commands"

        ''' <summary>
        ''' Each command is created lazily on first access and then cached in its backing field, so
        ''' bindings always get the same instance.
        ''' </summary>
        Public ReadOnly Property OkCommand As ICommand
            Get
                If _okCommand.IsNull Then
                    _okCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() True, Sub() ExecuteOkCommand())
                End If
                Return _okCommand
            End Get
        End Property

        Public ReadOnly Property CloseCommand As ICommand
            Get
                If _closeCommand.IsNull Then
                    _closeCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() True, Sub() ExecuteCloseCommand())
                End If
                Return _closeCommand
            End Get
        End Property

        Public ReadOnly Property AddCommand As ICommand
            Get
                If _addCommand.IsNull Then
                    ' AddCommand and AddDatabaseCommand share one handler. The flag decides
                    ' whether the add window is told to create a new database or only to register
                    ' settings.
                    _addCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() CanAdd(), Sub() ExecuteAddDatabaseCommand(False))
                End If
                Return _addCommand
            End Get
        End Property

        Public ReadOnly Property DeleteCommand As ICommand
            Get
                If _deleteCommand.IsNull Then
                    _deleteCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() CanDelete(), Sub() ExecuteDeleteCommand())
                End If
                Return _deleteCommand
            End Get
        End Property

        Public ReadOnly Property AddDatabaseCommand As ICommand
            Get
                If _addDatabaseCommand.IsNull Then
                    _addDatabaseCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() CanAdd(), Sub() ExecuteAddDatabaseCommand(True))
                End If
                Return _addDatabaseCommand
            End Get
        End Property

        Public ReadOnly Property DeleteDatabaseCommand As ICommand
            Get
                If _deleteDatabaseCommand.IsNull Then
                    _deleteDatabaseCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() CanDelete(), Sub() ExecuteDeleteDatabaseCommand())
                End If
                Return _deleteDatabaseCommand
            End Get
        End Property

        Public ReadOnly Property RefreshCommand As ICommand
            Get
                If _refreshCommand.IsNull Then
                    _refreshCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of DatabaseManagementWindowVM)(Me, Function() True, Sub() ExecuteRefreshCommand())
                End If
                Return _refreshCommand
            End Get
        End Property

#End Region 'Commands

#Region "Control Methods"

        Private Sub SaveSelectedSettings()
            ' Only an item reporting HasChanged is saved and recorded. Unchanged items leave
            ' ChangedConfigNames untouched.
            If SelectedConfiguration.IsNotNull AndAlso SelectedConfiguration.HasChanged Then
                ChangedConfigNames.AddUnique(SelectedConfiguration.ReferenceName)
                SelectedConfiguration.SaveSettings()
            End If
        End Sub

        Private Sub SaveSettings()
            ' Persists the whole shared configuration, including the management configuration list
            ' changed by add and delete.
            AppInfo.Config.Save()
        End Sub

        Private Sub RefreshConfigurationData()
            Try
                ' Each stored ManagementConfiguration becomes a view item, taken in name order.
                Dim newConfigData = (From mc As ManagementConfiguration In AppInfo.Config.ManagementConfigurations Order By mc.Name Select DatabaseSettingsViewItem.FromManagementConfiguration(mc)).ToList()
                ConfigurationData = New ObservableCollection(Of DatabaseSettingsViewItem)(newConfigData)
                If AppInfo.Config.SqlServer.IsNotNull Then
                    ' The SQL server entry is put at index 0 of the collection. It appears before
                    ' the others only in collection order, because the view still sorts by Name.
                    ConfigurationData.Insert(0, DatabaseSettingsViewItem.FromSqlServerConfiguration(AppInfo.Config.SqlServer))
                End If
                ' Moves the view's current item to the first sorted entry. It does not assign
                ' SelectedConfiguration.
                _configurationDataView.MoveCurrentToFirst()
                ' ConfigurationsVisible depends on the entry count, so it is re-announced after
                ' every rebuild.
                Me.RaisePropertyChanged(Function() Me.ConfigurationsVisible)
            Catch ex As Exception
                ' Errors are logged and swallowed, so the dialog stays open with whatever
                ' collection was last assigned.
                Fehler.Protocol.Write(ex)
            End Try
        End Sub

        Private Sub ExecuteOkCommand()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                ' During initial installation the check is called with False, so a failed
                ' connection returns False at once and the dialog stays open.
                If Not CheckSelectedConfiguration(Not IsInitialInstallation) Then Return
                ' Saves again, because edits made on the current item without a selection change
                ' have not yet gone through the setter.
                SaveSelectedSettings()
                ' DialogResult is set before Close so that the caller of ShowDialog receives True.
                ' Close alone leaves the result False.
                Opener.DialogResult = True
                ExecuteCloseCommand()
            Catch ex As Exception
                Fehler.Message.Show(ex)
            Finally
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End Sub

        Private Sub ExecuteCloseCommand()
            Opener.Close()
        End Sub

        Private Function CanAdd() As Boolean
            Return ApplicationInfo.GetInfo.User.IsNotNull AndAlso ApplicationInfo.GetInfo.User.Admin
        End Function

        Private Sub ExecuteAddDatabaseCommand(withDb As Boolean)
            ' The draft starts with an empty name and a connect timeout of 15, which the add
            ' window can change.
            Dim newMconfig = New ManagementConfiguration With {.Name = String.Empty, .ConnectTimeout = 15}
            Dim dbSettingsCtrl As New AddDatabaseSettingsItemWindow With {.Owner = Opener, .SelectedConfiguration = DatabaseSettingsViewItem.FromManagementConfiguration(newMconfig), .CreateNewDatabase = withDb}
            ' ShowDialog returns a nullable Boolean, and only an explicit True applies the
            ' settings. Cancel or closing the window (False or Nothing) leaves the configuration
            ' unchanged.
            If dbSettingsCtrl.ShowDialog() = True Then
                'Übernahme der Einstellungen
                AppInfo.Config.ManagementConfigurations.Add(dbSettingsCtrl.SelectedConfiguration.ToDbManagementConfiguration)
                SaveSettings()
                RefreshConfigurationData()
                ' After the rebuild the new entry is found again by the name entered in the add
                ' window. First throws if no entry carries that name.
                SelectedConfiguration = ConfigurationData.First(Function(mc) mc.Name = dbSettingsCtrl.SelectedConfiguration.Name)
            End If
        End Sub

        Private Function CanDelete() As Boolean
            ' Deletion requires a selected entry that is not "[Default]" and a logged-in admin
            ' user.
            Return SelectedConfiguration.IsNotNull AndAlso SelectedConfiguration.Name <> "[Default]" AndAlso ApplicationInfo.GetInfo.User.IsNotNull AndAlso ApplicationInfo.GetInfo.User.Admin
        End Function

        Private Sub ExecuteDeleteCommand()
            ' Repeats the non-admin part of CanDelete, so a direct call cannot remove the
            ' "[Default]" entry.
            If SelectedConfiguration.IsNull OrElse SelectedConfiguration.Name = "[Default]" Then
                Return
            End If

            If Helper.MessageBoxYesNo($"Möchten Sie die den Konfigurationseintrag {SelectedConfiguration.Name.Highlight()} wirklich löschen?{Environment.NewLine}") = MessageBoxResult.Yes Then
                ' The stored configuration is located by the selected item's Name, so this lookup
                ' depends on names staying distinct.
                Dim mconfig = AppInfo.Config.ManagementConfigurations.FirstOrDefault(Function(mc As ManagementConfiguration) mc.Name = SelectedConfiguration.Name)
                AppInfo.Config.ManagementConfigurations.Remove(mconfig)
                SaveSettings()
                RefreshConfigurationData()
            End If
        End Sub

        Private Sub ExecuteDeleteDatabaseCommand()
            If SelectedConfiguration.IsNull OrElse SelectedConfiguration.Name = "[Default]" Then
                Return
            End If

            ' Refuses an entry that points to the same server and database as the configured SQL
            ' server entry, whatever name it carries.
            If AppInfo.Config.SqlServer.IsNotNull AndAlso AppInfo.Config.SqlServer.Server = SelectedConfiguration.ServerName AndAlso AppInfo.Config.SqlServer.Database = SelectedConfiguration.DatabaseName Then
                Fehler.Message.Show(New CynoDor.Shared.Error.WarningException("Die Default-Datenbank kann nicht gelöscht werden!"))
            Else
                If Helper.MessageBoxYesNo($"Möchten Sie die Datenbank {SelectedConfiguration.DatabaseName.Highlight()} {Environment.NewLine}und den Konfigurationseintrag {SelectedConfiguration.Name.Highlight()} {Environment.NewLine}wirklich löschen?{Environment.NewLine}Die Datenbank wird endgültig gelöscht!") = MessageBoxResult.Yes Then
                    ' The configuration entry is removed and saved only when
                    ' DeleteManagementDatabase reports success. On failure the list is left as it
                    ' was.
                    If SelectedConfiguration.DeleteManagementDatabase() Then
                        Dim mconfig = AppInfo.Config.ManagementConfigurations.FirstOrDefault(Function(mc As ManagementConfiguration) mc.Name = SelectedConfiguration.Name)
                        AppInfo.Config.ManagementConfigurations.Remove(mconfig)
                        SaveSettings()
                        RefreshConfigurationData()
                    End If
                End If
            End If

        End Sub

        Private Sub ExecuteRefreshCommand()
            ' Reloads the shared configuration before rebuilding, so entries changed outside this
            ' dialog show up.
            ApplicationInfo.GetInfo().RefreshConfig()
            RefreshConfigurationData()
        End Sub

        ''' <summary>
        ''' Returns True when nothing is selected. It returns False only when the connection check
        ''' fails and either asking is off or the user answers No. Example: with
        ''' IsInitialInstallation False and a failing connection, answering Yes returns True, so Ok
        ''' saves the entry and closes the dialog.
        ''' </summary>
        Private Function CheckSelectedConfiguration(ByVal doAskIfInvalidConfig As Boolean) As Boolean
            If SelectedConfiguration.IsNull Then
                Return True
            End If
            Dim doUseConfig As Boolean = True
            Dim connectionWarning As String = String.Empty
            ' CheckName runs before the connection test on every check, and its result is not used
            ' here.
            SelectedConfiguration.CheckName()
            If Not SelectedConfiguration.CheckConnection(connectionWarning) Then
                If doAskIfInvalidConfig Then
                    doUseConfig = Helper.MessageBoxYesNo($"Die aktuelle Datenbankverbindung ist nicht valide.{Environment.NewLine} Wollen Sie diese trotzdem verwenden?") = MessageBoxResult.Yes
                Else
                    doUseConfig = False
                End If
            End If
            Return doUseConfig
        End Function
#End Region 'Control Methods

    End Class 'DatabaseManagementWindowVM
End Namespace
