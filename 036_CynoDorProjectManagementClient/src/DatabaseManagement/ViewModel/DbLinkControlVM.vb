Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management

Namespace DatabaseManagement.ViewModel
    ''' <summary>
    ''' The generic link control: the kind of database is chosen by index (SQL Server, Oracle,
    ''' PostgreSQL) and the matching link control shows the DbLink's values.
    ''' </summary>
    Public Class DbLinkControlVM
        Inherits DbLinkControlVMBase

        Private Shared ReadOnly DbTypes As IGis.TableType() = {IGis.TableType.MsSql, IGis.TableType.Oracle, IGis.TableType.Postgres}

        Public ReadOnly Property DbTypeNames As String() = {"SQL-Server", "Oracle", "PostgreSQL"}

        Private _dbLink As IDbLinkSource
        Public Property DbLink As IDbLinkSource
            Get
                Return _dbLink
            End Get
            Set(value As IDbLinkSource)
                _dbLink = value
                If _dbLink.IsNotNull Then SetSelectedIndexByTableType(_dbLink.DbType) Else RefreshDetails()
            End Set
        End Property

        Private _selectedIndex As Integer = -1
        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                _selectedIndex = value
                If DbLink.IsNotNull AndAlso value >= 0 Then DbLink.DbType = DbTypes(value)
                RefreshDetails()
                RaisePropertyChanged(Function() SelectedIndex)
            End Set
        End Property

        Public Sub SetSelectedIndexByTableType(tableType As IGis.TableType)
            Select Case tableType
                Case IGis.TableType.Oracle
                    SelectedIndex = 1
                Case IGis.TableType.Postgres
                    SelectedIndex = 2
                Case Else
                    SelectedIndex = 0
            End Select
        End Sub

        Private _detailsControl As ContentControl
        ''' <summary>
        ''' The link control of the chosen kind; its view model shows DbLinkModelDb.
        ''' </summary>
        Public ReadOnly Property DetailsControl As ContentControl
            Get
                Return _detailsControl
            End Get
        End Property

        Private _dbLinkModelDb As DbLinkModelBase
        Public ReadOnly Property DbLinkModelDb As DbLinkModelBase
            Get
                Return _dbLinkModelDb
            End Get
        End Property

        Private Sub RefreshDetails()
            Dim control As DbLinkControlBase = Nothing
            _dbLinkModelDb = Nothing
            If DbLink.IsNotNull AndAlso SelectedIndex >= 0 Then
                Select Case SelectedIndex
                    Case 1
                        _dbLinkModelDb = New DbLinkModelOracle(DbLink)
                        control = New DbLinkControlOracle
                    Case 2
                        _dbLinkModelDb = New DbLinkModelPostgres(DbLink)
                        control = New DbLinkControlPostgres
                    Case Else
                        _dbLinkModelDb = New DbLinkModelSqlServer(DbLink, True)
                        control = New DbLinkControlSqlServer
                End Select
                control.ViewModel.DbLinkModel = _dbLinkModelDb
                control.ViewModel.CheckType = CheckType
            End If
            DbLinkModel = _dbLinkModelDb
            _detailsControl = control
            RaisePropertyChanged(Function() DetailsControl)
            RaisePropertyChanged(Function() DbLinkModelDb)
        End Sub

        Protected Overrides Sub ExecuteCreateCommand()
        End Sub
    End Class
End Namespace
