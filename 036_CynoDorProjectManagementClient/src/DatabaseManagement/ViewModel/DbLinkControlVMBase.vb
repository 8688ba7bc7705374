Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel

Namespace DatabaseManagement.ViewModel
    ''' <summary>
    ''' View model of the database link controls: shows a DbLinkModel and tests its connection
    ''' (database or server, after CheckType); the kind-specific models add their own fields.
    ''' </summary>
    Public MustInherit Class DbLinkControlVMBase
        Inherits ViewModelBase

        Public Event DatabaseCreated As Action

#Region "Properties"

        Private _dbLinkModel As DbLinkModelBase
        Public Property DbLinkModel As DbLinkModelBase
            Get
                Return _dbLinkModel
            End Get
            Set(value As DbLinkModelBase)
                _dbLinkModel = value
                RaisePropertyChanges()
            End Set
        End Property

        Private _checkType As CheckButtonMode
        Public Property CheckType As CheckButtonMode
            Get
                Return _checkType
            End Get
            Set(value As CheckButtonMode)
                _checkType = value
                RaisePropertyChanged(Function() CheckType)
            End Set
        End Property

        Private _isVisibleDescription As Boolean = True
        Public Property IsVisibleDescription As Boolean
            Get
                Return _isVisibleDescription
            End Get
            Set(value As Boolean)
                _isVisibleDescription = value
                RaisePropertyChanged(Function() IsVisibleDescription)
            End Set
        End Property

        Private _createDb As Boolean
        Public Property CreateDb As Boolean
            Get
                Return _createDb
            End Get
            Set(value As Boolean)
                _createDb = value
                RaisePropertyChanged(Function() CreateDb)
            End Set
        End Property

        Public Property AllowDbCreation As Boolean
            Get
                Return CreateDb
            End Get
            Set(value As Boolean)
                CreateDb = value
            End Set
        End Property

        Public Property ServerName As String
            Get
                If DbLinkModel.IsNull Then Return String.Empty
                Return DbLinkModel.ServerName
            End Get
            Set(value As String)
                DbLinkModel.ServerName = value
                RaisePropertyChanged(Function() ServerName)
            End Set
        End Property

        Public Property DatabaseName As String
            Get
                If DbLinkModel.IsNull Then Return String.Empty
                Return DbLinkModel.DatabaseName
            End Get
            Set(value As String)
                DbLinkModel.DatabaseName = value
                RaisePropertyChanged(Function() DatabaseName)
            End Set
        End Property

        Public Overridable Property IntegratedSecurity As Boolean
            Get
                Return DbLinkModel.IsNotNull AndAlso DbLinkModel.IntegratedSecurity
            End Get
            Set(value As Boolean)
                DbLinkModel.IntegratedSecurity = value
                RaisePropertyChanged(Function() IntegratedSecurity)
            End Set
        End Property

        Public Property UserName As String
            Get
                If DbLinkModel.IsNull Then Return String.Empty
                Return DbLinkModel.UserName
            End Get
            Set(value As String)
                DbLinkModel.UserName = value
                RaisePropertyChanged(Function() UserName)
            End Set
        End Property

        Public Property UserPassword As String
            Get
                If DbLinkModel.IsNull Then Return String.Empty
                Return DbLinkModel.UserPassword
            End Get
            Set(value As String)
                DbLinkModel.UserPassword = value
                RaisePropertyChanged(Function() UserPassword)
            End Set
        End Property

        ''' <summary>
        ''' The kind-specific settings (port, schema, direct) as the link stores them.
        ''' </summary>
        Public ReadOnly Property AdditionalSettings As String
            Get
                If DbLinkModel.IsNull OrElse DbLinkModel.DbLinkSource.IsNull Then Return String.Empty
                Return DbLinkModel.DbLinkSource.MetaData
            End Get
        End Property

#End Region

#Region "Commands"

        Public Property OkCommand As ICommand

        Private _createCommand As ICommand
        ''' <summary>
        ''' Set from outside (DbLinkControlBase.CreateDbCommand); else runs ExecuteCreateCommand.
        ''' </summary>
        Public Property CreateCommand As ICommand
            Get
                If _createCommand.IsNull Then
                    _createCommand = New ViewModelCommand(Of DbLinkControlVMBase)(Me, Function() CreateDb, AddressOf ExecuteCreateCommand)
                End If
                Return _createCommand
            End Get
            Set(value As ICommand)
                _createCommand = value
                RaisePropertyChanged(Function() CreateCommand)
            End Set
        End Property

        Private _checkCommand As ICommand
        Public ReadOnly Property CheckCommand As ICommand
            Get
                If _checkCommand.IsNull Then
                    _checkCommand = New ViewModelCommand(Of DbLinkControlVMBase)(Me, Function() DbLinkModel.IsNotNull, AddressOf ExecuteCheckCommand)
                End If
                Return _checkCommand
            End Get
        End Property

#End Region

#Region "Methods"

        Protected MustOverride Sub ExecuteCreateCommand()

        ''' <summary>
        ''' Tests the database (or, for CheckServerConnection, the server) and shows the result.
        ''' </summary>
        Private Sub ExecuteCheckCommand()
            Try
                Dim message As String = String.Empty
                If CheckType = CheckButtonMode.CheckServerConnection Then
                    If DbLinkModel.CheckServerConnection() Then SetStatusText("Verbindung zum Server erfolgreich.", StatusTextTypeEnum.Success)
                ElseIf DbLinkModel.CheckConnection(message) Then
                    SetStatusText(message, StatusTextTypeEnum.Success)
                Else
                    SetStatusText("Verbindung nicht möglich.", StatusTextTypeEnum.Error)
                End If
            Catch ex As Exception
                SetStatusText(ex.Message, StatusTextTypeEnum.Error)
            End Try
        End Sub

        Protected Sub RaiseDatabaseCreated()
            RaiseEvent DatabaseCreated()
        End Sub

        Protected Overridable Sub RaisePropertyChanges()
            RaisePropertyChanged(Function() DbLinkModel)
            RaisePropertyChanged(Function() ServerName)
            RaisePropertyChanged(Function() IntegratedSecurity)
            RaisePropertyChanged(Function() UserName)
            RaisePropertyChanged(Function() UserPassword)
            RaisePropertyChanged(Function() AdditionalSettings)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' SQL Server: the server and database names to choose from.
    ''' </summary>
    Public Class DbLinkControlVMSqlServer
        Inherits DbLinkControlVMBase

        Public Property ServerNames As New List(Of String)
        Public Property DatabaseNames As New List(Of String)

        ''' <summary>
        ''' The SQL Server instances the network announces (SqlDataSourceEnumerator).
        ''' </summary>
        Public Sub RefreshServerNames()
            Try
                Dim table = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()
                ServerNames = (From row As DataRow In table.Rows
                               Select If(row.IsNull("InstanceName"), row("ServerName").ToString, $"{row("ServerName")}\{row("InstanceName")}")).ToList
            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try
            RaisePropertyChanged(Function() ServerNames)
        End Sub

        ''' <summary>
        ''' The databases of the chosen server.
        ''' </summary>
        Public Sub RefreshDatabaseNames()
            Try
                Dim model = TryCast(DbLinkModel, DbLinkModelSqlServer)
                If model.IsNotNull Then
                    Dim db As New Data.SqlServer.SqlDatabase(model.ToServerManagementConfiguration().ToSqlServerSettings())
                    DatabaseNames = db.GetList("SELECT name FROM sys.databases ORDER BY name")
                End If
            Catch ex As Exception
                SetStatusText(ex.Message, StatusTextTypeEnum.Error)
            End Try
            RaisePropertyChanged(Function() DatabaseNames)
        End Sub

        Protected Overrides Sub ExecuteCreateCommand()
        End Sub

        Protected Overrides Sub RaisePropertyChanges()
            MyBase.RaisePropertyChanges()
            RaisePropertyChanged(Function() DatabaseName)
        End Sub
    End Class
End Namespace
