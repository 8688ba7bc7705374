Imports System.Linq.Expressions
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Error

Namespace DatabaseManagement.ViewModel
    ''' <summary>
    ''' A database link as the connection dialogs edit it: the values pass through to the
    ''' IDbLinkSource, each kind of database checks its own connection.
    ''' </summary>
    Public MustInherit Class DbLinkModelBase
        Implements System.ComponentModel.INotifyPropertyChanged

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Public Sub New(dbLink As IDbLinkSource, withDescription As Boolean)
            DbLinkSource = dbLink
            Me.WithDescription = withDescription
        End Sub

#Region "Properties"

        Public Property DbLinkSource As IDbLinkSource

        Public ReadOnly Property WithDescription As Boolean

        Protected ReadOnly Property AppInfo As [Shared].ApplicationInfo
            Get
                Return ApplicationInfo.GetInfo()
            End Get
        End Property

        Public MustOverride ReadOnly Property DbType As IGis.TableType

        Protected Overridable ReadOnly Property ServerNameDescription As String
            Get
                Return "Der Servername"
            End Get
        End Property

        Public Property HasChanged As Boolean
        Public Property NameChanged As Boolean
        Public Property SavedName As String = ""

        ''' <summary>
        ''' The name the stored entry still carries: the one from before an unsaved rename.
        ''' </summary>
        Public ReadOnly Property ReferenceName As String
            Get
                Return If(NameChanged, SavedName, Name)
            End Get
        End Property

        Public Overridable Property Name As String
            Get
                Return If(DbLinkSource.IsNull, String.Empty, DbLinkSource.Name)
            End Get
            Set(value As String)
                DbLinkSource.Name = value
                RaisePropertyChanged("Name")
            End Set
        End Property

        Public Property ServerName As String
            Get
                Return If(DbLinkSource.IsNull, String.Empty, DbLinkSource.ServerName)
            End Get
            Set(value As String)
                If DbLinkSource.ServerName <> value Then HasChanged = True
                DbLinkSource.ServerName = value
                RaisePropertyChanged("ServerName")
            End Set
        End Property

        Public Property DatabaseName As String
            Get
                Return If(DbLinkSource.IsNull, String.Empty, DbLinkSource.DatabaseName)
            End Get
            Set(value As String)
                If DbLinkSource.DatabaseName <> value Then HasChanged = True
                DbLinkSource.DatabaseName = value
                RaisePropertyChanged("DatabaseName")
            End Set
        End Property

        Public Overridable Property IntegratedSecurity As Boolean
            Get
                Return DbLinkSource.IsNotNull AndAlso DbLinkSource.IntegratedSecurity
            End Get
            Set(value As Boolean)
                If DbLinkSource.IntegratedSecurity <> value Then HasChanged = True
                DbLinkSource.IntegratedSecurity = value
                RaisePropertyChanged("IntegratedSecurity")
            End Set
        End Property

        Public Property UserName As String
            Get
                Return If(DbLinkSource.IsNull, String.Empty, DbLinkSource.UserName)
            End Get
            Set(value As String)
                If DbLinkSource.UserName <> value Then HasChanged = True
                DbLinkSource.UserName = value
                RaisePropertyChanged("UserName")
            End Set
        End Property

        Public Property UserPassword As String
            Get
                Return If(DbLinkSource.IsNull, String.Empty, DbLinkSource.UserPassword)
            End Get
            Set(value As String)
                If DbLinkSource.UserPassword <> value Then HasChanged = True
                DbLinkSource.UserPassword = value
                RaisePropertyChanged("UserPassword")
            End Set
        End Property

        Public Property Description As String
            Get
                Return If(DbLinkSource.IsNull, String.Empty, DbLinkSource.Description)
            End Get
            Set(value As String)
                DbLinkSource.Description = value
                RaisePropertyChanged("Description")
            End Set
        End Property

#End Region

#Region "Checks"

        Public MustOverride Function CheckConnection(ByRef message As String) As Boolean

        Public MustOverride Function CheckServerConnection() As Boolean

        Public Overridable Sub CheckProperties()
            CheckName()
            CheckServerName()
        End Sub

        Public Sub CheckName()
            If Name.IsEmpty Then Throw New WarningException("Der Name darf nicht leer sein!")
        End Sub

        Public Sub CheckServerName()
            If ServerName.IsEmpty Then Throw New WarningException($"{ServerNameDescription} darf nicht leer sein!")
        End Sub

        Public Sub CheckDatabaseName()
            If DatabaseName.IsEmpty Then Throw New WarningException("Der Datenbankname darf nicht leer sein!")
        End Sub

        Public Sub CheckUserPassword()
            If UserName.IsEmpty Then Throw New WarningException("Der Benutzername darf nicht leer sein!")
            If UserPassword.IsEmpty Then Throw New WarningException("Das Passwort darf nicht leer sein!")
        End Sub

#End Region

        ''' <summary>
        ''' Tells the bindings to read every value again, e.g. after another entry was selected.
        ''' </summary>
        Public Sub Refresh()
            RaisePropertyChanged(String.Empty)
        End Sub

        Public Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

        Public Sub RaisePropertyChanged(Of T)(propertyExpression As Expression(Of Func(Of T)))
            RaisePropertyChanged(DirectCast(propertyExpression.Body, MemberExpression).Member.Name)
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
