Imports System.Data.Entity
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management
Imports CynoDor.Project.ManagementData

Namespace DatabaseManagement.ViewModel
    ''' <summary>
    ''' A database path of the management database as link source; every member passes through
    ''' to the DatabasePath (the password in its decrypted form).
    ''' </summary>
    Public Class DbLinkSourceFromDbPath
        Implements IDbLinkSource

        Private ReadOnly _source As DatabasePath

        Public Sub New(source As DatabasePath)
            _source = source
        End Sub

        Public ReadOnly Property LinkSource As DatabasePath
            Get
                Return _source
            End Get
        End Property

        Public ReadOnly Property DatabasePathId As Guid
            Get
                Return _source.DatabasePathID
            End Get
        End Property

        Public ReadOnly Property SourceObject As Object Implements IDbLinkSource.SourceObject
            Get
                Return _source
            End Get
        End Property

        Public Property Name As String Implements IDbLinkSource.Name
            Get
                Return _source.Name
            End Get
            Set(value As String)
                _source.Name = value
            End Set
        End Property

        Public Property ServerName As String Implements IDbLinkSource.ServerName
            Get
                Return _source.ServerName
            End Get
            Set(value As String)
                _source.ServerName = value
            End Set
        End Property

        Public Property DatabaseName As String Implements IDbLinkSource.DatabaseName
            Get
                Return _source.DatabaseName
            End Get
            Set(value As String)
                _source.DatabaseName = value
            End Set
        End Property

        Public Property IntegratedSecurity As Boolean Implements IDbLinkSource.IntegratedSecurity
            Get
                Return _source.IntegratedSecurity
            End Get
            Set(value As Boolean)
                _source.IntegratedSecurity = value
            End Set
        End Property

        Public Property UserName As String Implements IDbLinkSource.UserName
            Get
                Return _source.UserName
            End Get
            Set(value As String)
                _source.UserName = value
            End Set
        End Property

        Public Property UserPassword As String Implements IDbLinkSource.UserPassword
            Get
                Return _source.PasswordDecrypt
            End Get
            Set(value As String)
                _source.PasswordDecrypt = value
            End Set
        End Property

        Public Property Description As String Implements IDbLinkSource.Description
            Get
                Return _source.Description
            End Get
            Set(value As String)
                _source.Description = value
            End Set
        End Property

        Public Property Schema As String Implements IDbLinkSource.Schema
            Get
                Return _source.Schema
            End Get
            Set(value As String)
                _source.Schema = value
            End Set
        End Property

        Public Property Port As String Implements IDbLinkSource.Port
            Get
                Return _source.Port.ToString
            End Get
            Set(value As String)
                _source.Port = value.ConvertToInt(-1)
            End Set
        End Property

        Public Property Direct As Boolean Implements IDbLinkSource.Direct
            Get
                Return _source.Direct
            End Get
            Set(value As Boolean)
                _source.Direct = value
            End Set
        End Property

        Public ReadOnly Property MetaData As String Implements IDbLinkSource.MetaData
            Get
                Return _source.MetaData
            End Get
        End Property

        Public Property OdbcClientVersion As String Implements IDbLinkSource.OdbcClientVersion
            Get
                Return _source.OdbcClientVersion.ToString
            End Get
            Set(value As String)
                _source.OdbcClientVersion = value.ConvertToInt(-1)
            End Set
        End Property

        Public Property DbType As IGis.TableType Implements IDbLinkSource.DbType
            Get
                Return _source.DatabaseType
            End Get
            Set(value As IGis.TableType)
                _source.DatabaseType = value
            End Set
        End Property

        Public Property DSN As String Implements IDbLinkSource.DSN
            Get
                Return _source.DSN
            End Get
            Set(value As String)
                _source.DSN = value
            End Set
        End Property

        ''' <summary>
        ''' A path not yet saved in the management database.
        ''' </summary>
        Public ReadOnly Property IsNew As Boolean Implements IDbLinkSource.IsNew
            Get
                Return _source.EntityState = EntityState.Detached OrElse _source.EntityState = EntityState.Added
            End Get
        End Property

        Public Sub InitMetaData(source As IDbLinkSource) Implements IDbLinkSource.InitMetaData
            _source.MetaData = source.MetaData
        End Sub

        Public Function ToDbSettings() As IDbSettings Implements IDbLinkSource.ToDbSettings
            Return _source.ToDbSettings()
        End Function

        Public ReadOnly Property TypeString As String Implements IDbLinkSource.TypeString
            Get
                Return DbType.ToString()
            End Get
        End Property
    End Class
End Namespace
