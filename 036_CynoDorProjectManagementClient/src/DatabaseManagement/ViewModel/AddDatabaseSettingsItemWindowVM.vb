' Backs the dialog that adds a database settings entry and, optionally, creates its database. The
' window passed in is kept so that both commands can set its DialogResult and close it. The create
' command runs the selected configuration's checks. If CreateNewDatabase is false, it then closes
' the window with a true result. If it is true, the server connection check and the database
' creation must both succeed before the window closes. Creation is enabled only for an admin user
' who has a configuration selected.
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Windows.TaskDialog

Namespace DatabaseManagement.ViewModel

    Public Class AddDatabaseSettingsItemWindowVM
        Inherits ViewModelBase

#Region "Constructors"

        ''' <summary>
        ''' The opener is the window these commands close and whose DialogResult they set, so it
        ''' must be non-null before either command runs.
        ''' </summary>
        Public Sub New(opener As Window)
            Me.Opener = opener
        End Sub

#End Region

#Region "Properties"

        Private Property Opener As Window


        Private _selectedConfiguration As DatabaseSettingsViewItem

        ''' <summary>
        ''' This is the entry the create command validates. While it is Nothing,
        ''' ExecuteCreateDatabaseCommand does nothing and CanCreateDatabase returns false.
        ''' </summary>
        Public Property SelectedConfiguration As DatabaseSettingsViewItem
            Get
                Return _selectedConfiguration
            End Get
            Set(value As DatabaseSettingsViewItem)
                _selectedConfiguration = value
                RaisePropertyChanged(Function() SelectedConfiguration)
            End Set
        End Property


        Private _createNewDatabase As Boolean

        ''' <summary>
        ''' When true, the create command also needs a working server connection and a successful
        ''' database creation before it closes. WindowTitle reads this flag to choose its text.
        ''' </summary>
        Public Property CreateNewDatabase As Boolean
            Get
                Return _createNewDatabase
            End Get
            Set(value As Boolean)
                _createNewDatabase = value
            End Set
        End Property

        ''' <summary>
        ''' The title is derived from CreateNewDatabase on every read. The setter ignores its value
        ''' and only raises a change notification so that bindings read the title again.
        ''' </summary>
        Public Property WindowTitle As String
            Get
                If CreateNewDatabase Then
                    Return $"Konfigurationseintrag mit Datenbank anlegen"
                Else
                    Return $"Konfigurationseintrag anlegen"
                End If
            End Get
            Set(value As String)
                RaisePropertyChanged(Function() WindowTitle)
            End Set
        End Property

#End Region

#Region "Commands"

        Private _createDatabaseCommand As ICommand

        Public ReadOnly Property CreateDatabaseCommand As ICommand
            Get
                ' The command is built on first access and then cached, so every binding receives
                ' the same instance.
                If _createDatabaseCommand.IsNull Then
                    _createDatabaseCommand = New ViewModelCommand(Of AddDatabaseSettingsItemWindowVM)(Me, AddressOf CanCreateDatabase, AddressOf ExecuteCreateDatabaseCommand)
                End If
                Return _createDatabaseCommand
            End Get
        End Property

        Private _closeCommand As ICommand

        Public ReadOnly Property CloseCommand As ICommand
            Get
                If _closeCommand.IsNull Then
                    ' Closing is always allowed, because its can-execute delegate returns True.
                    _closeCommand = New ViewModelCommand(Of AddDatabaseSettingsItemWindowVM)(Me, Function() True, AddressOf ExecuteCloseCommand)
                End If
                Return _closeCommand
            End Get
        End Property

#End Region

#Region "Methods"

        Private Sub ExecuteCreateDatabaseCommand()
            If Not SelectedConfiguration.IsNull Then
                Try

                    ' The checks run in order. An exception from any of them skips every later
                    ' step and lands in the Catch, which leaves the window open for corrections.
                    SelectedConfiguration.CheckName()
                    SelectedConfiguration.CheckServerName()
                    SelectedConfiguration.CheckDatabaseName()
                    ' The user and password check runs only when integrated security is off.
                    If Not SelectedConfiguration.IntegratedSecurity Then
                        SelectedConfiguration.CheckUserPassword()
                    End If

                    ' With CreateNewDatabase, the window closes only if both CheckServerConnection
                    ' and AddManagementDatabase(True) return true; if either returns false, the
                    ' window stays open.
                    If CreateNewDatabase Then
                        If SelectedConfiguration.CheckServerConnection Then
                            If SelectedConfiguration.AddManagementDatabase(True) Then
                                ' DialogResult is set before closing so that the caller of
                                ' ShowDialog receives True.
                                Opener.DialogResult = True
                                ExecuteCloseCommand()
                            End If
                        End If
                    Else
                        Opener.DialogResult = True
                        ExecuteCloseCommand()
                    End If
                Catch e As Exception
                    Fehler.Message.Show(e)
                End Try
            End If
        End Sub

        Private Sub ExecuteCloseCommand()
            Opener.Close()
        End Sub

        Private Function CanCreateDatabase() As Boolean
            ' AndAlso short-circuits, so Admin is read only when a user is present. Creation needs
            ' a logged-in admin user and a selected configuration.
            Return Not ApplicationInfo.GetInfo().User.IsNull AndAlso ApplicationInfo.GetInfo().User.Admin AndAlso Not SelectedConfiguration.IsNull
        End Function

#End Region

    End Class

End Namespace
