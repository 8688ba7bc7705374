Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports System.Linq.Expressions
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Contracts.Management
Imports CynoDor.Contracts.Gis

Namespace PathManagement.ViewModel

    Partial Public Class DbPathConfigWindowVM
        Inherits ViewModelBase

        ''' <summary>
        ''' Raised with True only after SaveChanges succeeds; if anything in OkExecute throws, the
        ''' event is not raised and the dialog stays open.
        ''' </summary>
        Public Event CloseDialog(ByVal dlgOk As Boolean)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Backing field for DisplayedDbLink; the setter names the property through a lambda
        ''' expression, so bindings are notified of the change.
        ''' </summary>
        Dim _displayedDbLink As DbLinkSourceFromDbPath
        Public Property DisplayedDbLink As DbLinkSourceFromDbPath
            Get
                Return _displayedDbLink
            End Get
            Set(ByVal value As DbLinkSourceFromDbPath)
                _displayedDbLink = value
                RaisePropertyChanged(Function() DisplayedDbLink)
            End Set
        End Property

        ''' <summary>
        ''' Its DbType decides which cached model DbLinkModel returns; setting it raises no change
        ''' notification, so bindings on DbLinkModel do not refresh by themselves.
        ''' </summary>
        Public Property OriginalDbPath As IDbLinkSource

        ''' <summary>
        ''' Returns Nothing while OriginalDbPath is unset. Otherwise it returns the model matching
        ''' its database type.
        ''' </summary>
        Public ReadOnly Property DbLinkModel As DbLinkModelBase
            Get
                Return If(OriginalDbPath.IsNull(), Nothing, GetDbLinkModel(OriginalDbPath.DbType))
            End Get
        End Property

        Dim _dbLinkModelSqlServer As DbLinkModelBase
        Public ReadOnly Property DbLinkModelSqlServer As DbLinkModelBase
            Get
                ' Each model is built once from the DisplayedDbLink current at first access.
                ' Setting DisplayedDbLink later does not rebuild models already created.
                If _dbLinkModelSqlServer.IsNull Then
                    ' Unlike the Oracle and Postgres models, this constructor receives a second
                    ' argument, False.
                    _dbLinkModelSqlServer = New DbLinkModelSqlServer(DisplayedDbLink, False)
                End If
                Return _dbLinkModelSqlServer
            End Get
        End Property

        Dim _dbLinkModelOracle As DbLinkModelBase
        Public ReadOnly Property DbLinkModelOracle As DbLinkModelBase
            Get
                If _dbLinkModelOracle.IsNull Then
                    _dbLinkModelOracle = New DbLinkModelOracle(DisplayedDbLink)
                End If
                Return _dbLinkModelOracle
            End Get
        End Property

        Dim _dbLinkModelPostgres As DbLinkModelBase
        Public ReadOnly Property DbLinkModelPostgres As DbLinkModelBase
            Get
                If _dbLinkModelPostgres.IsNull Then
                    _dbLinkModelPostgres = New DbLinkModelPostgres(DisplayedDbLink)
                End If
                Return _dbLinkModelPostgres
            End Get
        End Property

        ''' <summary>
        ''' Created on first access of OkCommand and then reused, so every binding shares one
        ''' command instance.
        ''' </summary>
        Private _okCommand As ViewModelCommand(Of DbPathConfigWindowVM)
        Public ReadOnly Property OkCommand As ICommand
            Get
                If _okCommand Is Nothing Then
                    _okCommand = New ViewModelCommand(Of DbPathConfigWindowVM)(Me, AddressOf CanOkExecute, AddressOf OkExecute)
                End If
                Return _okCommand
            End Get
        End Property

        ''' <summary>
        ''' Stores the displayed database path (a new row, or the row with its id) and closes the dialog.
        ''' </summary>
        Private Sub OkExecute(ByVal obj As Object)
            Try
                ' If DisplayedDbLink is Nothing this line throws, and the Catch below handles it
                ' like any other failure.
                Dim source = DisplayedDbLink.LinkSource
                ' The Using block disposes the store when the block ends, including when an
                ' exception leaves it.
                Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
                    ' Rows are matched by DatabasePathID only; with no match a new row is created
                    ' from the id, name, server name and database name, then added to the store.
                    Dim row = store.DatabasePath.FirstOrDefault(Function(d) d.DatabasePathID = source.DatabasePathID)
                    If row Is Nothing Then
                        row = ManagementData.DatabasePath.CreateDatabasePath(source.DatabasePathID, source.Name, source.ServerName, source.DatabaseName)
                        store.AddToDatabasePath(row)
                    End If
                    ' All fields are copied whether the row is new or existing, so a new row gets
                    ' its four constructor values again and an existing row has every listed field
                    ' overwritten, even with empty values.
                    row.Name = source.Name
                    row.ServerName = source.ServerName
                    row.DatabaseName = source.DatabaseName
                    row.DatabaseType = source.DatabaseType
                    row.UserName = source.UserName
                    row.Password = source.Password
                    row.DSN = source.DSN
                    row.Schema = source.Schema
                    row.Port = source.Port
                    row.Description = source.Description
                    ' One SaveChanges call writes either the insert or the update.
                    store.SaveChanges()
                End Using
                RaiseEvent CloseDialog(True)
            Catch ex As Exception
                ' The exception is passed to Fehler.Message.Show and not rethrown.
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Function CanOkExecute(ByVal obj As Object) As Boolean
            ' The command never disables itself, so OK can always be pressed.
            Return True
        End Function

        ''' <summary>
        ''' Expected to be assigned from outside; DbLinkContol reads it without a null check.
        ''' </summary>
        Public Property DbLinkContolVM As DbLinkControlVM

        Private ReadOnly Property DbLinkContol As DbLinkModelBase
            Get
                ' Requires DbLinkContolVM to be set. CType throws if the details control's
                ' DataContext is not a DbLinkControlVM.
                Dim details = DbLinkContolVM.DetailsControl

                ' The model comes from the DataContext of the details control, which can be a
                ' different view model from DbLinkContolVM itself.
                Dim dlc = CType(details.DataContext, DbLinkControlVM)

                Return dlc.DbLinkModelDb
            End Get
        End Property

        ''' <summary>
        ''' Any table type other than Oracle or Postgres, including unknown ones, returns the SQL
        ''' Server model.
        ''' </summary>
        Public Function GetDbLinkModel(ByVal tableType As IGis.TableType) As DbLinkModelBase
            ' For example, POSTGRES returns DbLinkModelPostgres, which is built from
            ' DisplayedDbLink on the first call and reused on later calls.
            Select Case tableType
                Case IGis.TableType.ORACLE
                    Return DbLinkModelOracle
                Case IGis.TableType.SQLServer
                    Return DbLinkModelSqlServer
                Case IGis.TableType.POSTGRES
                    Return DbLinkModelPostgres
                Case Else
                    Return DbLinkModelSqlServer
            End Select
        End Function

    End Class
End Namespace
