' View model item for one database connection setting, built either from a management
' configuration entry or from the SQL Server section of the application configuration, each
' wrapped as a DbLinkSource for the inherited link model. Edits to Name are checked for uniqueness
' and tracked so that SaveSettings can write the changes back to the application configuration and
' reset the change flags. The item can also create a management database on the configured server
' and bring its schema up to date, or drop it. Failures are reported through message boxes instead
' of being thrown.
Imports System.ServiceModel
Imports System.Windows
Imports CynoDor.Data.PostgreSQL
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.SharedUI.Windows.TaskDialog

Namespace DatabaseManagement.ViewModel
Public Class DatabaseSettingsViewItem
    Inherits DbLinkModelSqlServer

    Public Shared Function FromManagementConfiguration(mc As ManagementConfiguration) As DatabaseSettingsViewItem
        ' A null configuration yields Nothing rather than an empty item.
        If (mc.IsNull) Then Return Nothing
        Return New DatabaseSettingsViewItem() With {.ManagementConfiguration = mc}
    End Function

    Public Shared Function FromSqlServerConfiguration(mc As SqlServer) As DatabaseSettingsViewItem
        If (mc.IsNull) Then Return Nothing
        Return New DatabaseSettingsViewItem() With {.SqlServerSource = mc}
    End Function

    Public Sub New()
        MyBase.New(Nothing, False)
    End Sub

    Public WriteOnly Property ManagementConfiguration As ManagementConfiguration
        Set(value As ManagementConfiguration)
            DbLinkSource = New DbLinkSourceFromManagement(value)
        End Set
    End Property

    Public WriteOnly Property SqlServerSource As SqlServer
        Set(value As SqlServer)
            DbLinkSource = New DbLinkSourceFromSqlServer(value)
        End Set
    End Property

    Protected Property NameWithoutValidation As String
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    Public Overrides Property Name As String
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            ' Uniqueness is only checked for non-empty names, and another configuration clashes
            ' only if its ConfigId differs. For example, renaming to "A" while a different entry
            ' is already called "A" throws, but re-entering this item's own name does not.
            If (value.IsNotEmpty()) Then
                Dim info = ApplicationInfo.GetInfo()
                Dim count = (From u In info.Config.ManagementConfigurations
                             Where u.Name = value AndAlso u.ConfigId <> ConfigId).Count()
                If (count > 0) Then Throw New ArgumentException("Dieser Konfigurationsname existiert schon!")
            End If

            If (MyBase.Name <> value) Then
                HasChanged = True
                ' SavedName keeps the name from before the first rename: renaming X to Y stores X,
                ' and a later rename from Y to Z leaves X in place.
                If (Not NameChanged) Then SavedName = MyBase.Name
                NameChanged = True
            End If

            MyBase.Name = value
            RaisePropertyChanged(Function() Name)
        End Set
    End Property

    Public Sub SaveSettings()
        If (Not HasChanged) Then Return

        ' The reserved name "[Default]" stands for the SQL Server section. Any other name is
        ' matched against management entries by ReferenceName; if no entry matches, nothing is
        ' copied, but the configuration is still saved.
        If (Name = "[Default]") Then
            AppInfo.Config.SqlServer = ToSqlServerConfiguration()
        Else
            Dim mclist = AppInfo.Config.ManagementConfigurations
            Dim mc = (From u In mclist
                      Where u.Name = ReferenceName).FirstOrDefault()

            If (mc.IsNotNull) Then
                mc.Name = Name
                mc.Server = ServerName
                mc.Database = DatabaseName
                mc.IntegratedSecurity = IntegratedSecurity
                mc.ConnectTimeout = ConnectTimeout
                mc.SqlUserName = UserName
                mc.SqlUserPassword = UserPassword
            End If
        End If
        AppInfo.Config.Save()

        HasChanged = False
        NameChanged = False
        SavedName = ""
    End Sub

    Public Function AddManagementDatabase(Optional askForAdd As Boolean = False) As Boolean
        Try
            Dim sql As New Data.SqlServer.SqlDatabase(ToServerManagementConfiguration().ToSqlServerSettings())

            If (sql.DataBaseExists(DatabaseName)) Then
                ' When the database exists and the caller asked for confirmation, answering Yes
                ' returns True without creating the database or running the schema update.
                If (askForAdd) Then
                    Return MessageBoxYesNo($"Die Datenbank {DatabaseName.Highlight()} existiert schon.{Environment.NewLine}Wollen Sie den Eintrag trotzdem hinzufügen?", title:=Nothing, icon:=TaskDialogIcon.Question) = MessageBoxResult.Yes
                Else
                    MessageBoxWarning($"Die Datenbank {DatabaseName.Highlight()} existiert schon.")
                    Return False
                End If
            End If

            sql.CreateDataBase(DatabaseName)

            ' After creation, UpdateDatabase checks the new database against the updater's version
            ' type.
            Dim ud As New ManagementData.UpdateDatabase(ToDbManagementConfiguration().ToEntityConnectionInfo(), DatabaseUpdater.VersionInfo.Type)
            ud.Check()
            Return True
        Catch ex As Exception
            MessageBoxError(ex.Message)
            Return False
        End Try
    End Function

    Public Function DeleteManagementDatabase() As Boolean
        Try
            Dim sql As New Data.SqlServer.SqlDatabase(ToServerManagementConfiguration().ToSqlServerSettings())

            ' A missing database returns True after the warning, so it is treated as already gone.
            If (Not sql.DataBaseExists(DatabaseName)) Then
                MessageBoxWarning($"Die Datenbank {DatabaseName.Highlight()} existiert nicht.")
                Return True
            End If

            sql.DropDatabase(DatabaseName)

            Return True
        Catch ex As Exception
            MessageBoxError(ex.Message)
            Return False
        End Try
    End Function

    Private Function ToSqlServerConfiguration() As SqlServer
        Dim s As New SqlServer()

        s.Server = ServerName
        s.Database = DatabaseName
        s.IntegratedSecurity = IntegratedSecurity
        s.ConnectTimeout = ConnectTimeout
        s.SqlUserName = UserName
        s.SqlUserPassword = UserPassword

        Return s
    End Function
End Class
End Namespace
