' Wraps a SqlServer object as an IDbLinkSource so connection view models can read and edit it
' through one interface. Server, database, security mode, user name and password read from and
' write to the wrapped object. Their getters fall back to an empty string or False when no object
' is held. Every other member returns a fixed value and ignores writes. ToDbSettings turns the
' wrapped object into settings for opening a connection.
Imports CynoDor
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management
Imports CynoDor.Project.Management.Shared.Serializer

Namespace DatabaseManagement.ViewModel
    Public Class DbLinkSourceFromSqlServer
        Implements IDbLinkSource
        ''' <summary>
        ''' Protected so subclasses can reinterpret the stored object, as DbLinkSourceFromManagement
        ''' does with TryCast.
        ''' </summary>
        Protected _source As SqlServer
        ''' <summary>
        '''     Erzeugt ein neues Linkobjekt aus einem Datenquellenobjekt
        ''' </summary>
        ''' <param name="source"></param>
        Public Sub New(source As SqlServer)
            _source = source
        End Sub

        ''' <summary>
        ''' Returns the wrapped object untyped; consumers cast it to the type they expect and treat
        ''' a failed cast as having no usable source.
        ''' </summary>
        Public ReadOnly Property SourceObject As Object Implements IDbLinkSource.SourceObject
            Get
                Return _source
            End Get
        End Property


        Public ReadOnly Property LinkSource As SqlServer
            Get
                Return _source
            End Get
        End Property

        ''' <summary>
        ''' Fixed placeholder name whose setter ignores values; subclasses override it to supply a
        ''' real name.
        ''' </summary>
        Public Overridable Property Name As String Implements IDbLinkSource.Name
            Get
                Return "[Default]"
            End Get
            Set(Value As String)
            End Set
        End Property

        Public Property ServerName As String Implements IDbLinkSource.ServerName
            Get
                ' The getters guard against a missing object, but the setters write straight to
                ' LinkSource, so assigning a value requires a wrapped object.
                If IsNothing(LinkSource) Then
                    Return String.Empty
                End If
                Return LinkSource.Server
            End Get
            Set(Value As String)
                LinkSource.Server = Value
            End Set
        End Property

        Public Property DatabaseName As String Implements IDbLinkSource.DatabaseName
            Get
                If IsNothing(LinkSource) Then
                    Return String.Empty
                End If
                Return LinkSource.Database
            End Get
            Set(Value As String)
                LinkSource.Database = Value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors the wrapped object's flag, whereas the PostgreSQL model pins this value to
        ''' False.
        ''' </summary>
        Public Property IntegratedSecurity As Boolean Implements IDbLinkSource.IntegratedSecurity
            Get
                If IsNothing(LinkSource) Then
                    Return False
                End If
                Return LinkSource.IntegratedSecurity
            End Get
            Set(Value As Boolean)
                LinkSource.IntegratedSecurity = Value
            End Set
        End Property

        Public Property UserName As String Implements IDbLinkSource.UserName
            Get
                If IsNothing(LinkSource) Then
                    Return String.Empty
                End If
                Return LinkSource.SqlUserName
            End Get
            Set(Value As String)
                LinkSource.SqlUserName = Value
            End Set
        End Property

        Public Property UserPassword As String Implements IDbLinkSource.UserPassword
            Get
                If IsNothing(LinkSource) Then
                    Return String.Empty
                End If
                Return LinkSource.SqlUserPassword
            End Get
            Set(Value As String)
                LinkSource.SqlUserPassword = Value
            End Set
        End Property

        ''' <summary>
        ''' This property and the following Port, Schema, OdbcClientVersion, Direct and DSN are
        ''' fixed. They return an empty string or False and drop assigned values, so edits made
        ''' through the interface are not kept.
        ''' </summary>
        Public Overridable Property Description As String Implements IDbLinkSource.Description
            Get
                Return String.Empty
            End Get
            Set(Value As String)
                'Dieser Bereich kann nicht manipuliert werden
            End Set
        End Property

        Public Overridable Property Port As String Implements IDbLinkSource.Port
            Get
                Return String.Empty
            End Get
            Set(Value As String)
                'Dieser Bereich kann nicht manipuliert werden
            End Set
        End Property

        Public Overridable Property Schema As String Implements IDbLinkSource.Schema
            Get
                Return String.Empty
            End Get
            Set(Value As String)
                'Dieser Bereich kann nicht manipuliert werden
            End Set
        End Property

        Public Overridable Property OdbcClientVersion As String Implements IDbLinkSource.OdbcClientVersion
            Get
                Return String.Empty
            End Get
            Set(Value As String)
                'Dieser Bereich kann nicht manipuliert werden
            End Set
        End Property

        Public Overridable Property Direct As Boolean Implements IDbLinkSource.Direct
            Get
                Return False
            End Get
            Set(Value As Boolean)
                'Dieser Bereich kann nicht manipuliert werden
            End Set
        End Property

        Public ReadOnly Property MetaData As String Implements IDbLinkSource.MetaData
            Get
                Return String.Empty
            End Get
        End Property

        Public Overridable Property DSN As String Implements IDbLinkSource.DSN
            Get
                Return String.Empty
            End Get
            Set(Value As String)
                'Dieser Bereich kann nicht manipuliert werden
            End Set
        End Property

        ''' <summary>
        ''' Always MsSql, and the setter ignores the value, so TypeString always yields the enum
        ''' name of MsSql, also for subclasses.
        ''' </summary>
        Public Property DbType As IGis.TableType Implements IDbLinkSource.DbType
            Get
                Return IGis.TableType.MsSql
            End Get
            Set(value As IGis.TableType)
            End Set
        End Property

        Public ReadOnly Property TypeString As String Implements IDbLinkSource.TypeString
            Get
                Return DbType.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Throws whenever it is read, so code holding this type as an IDbLinkSource must not query
        ''' IsNew.
        ''' </summary>
        Public ReadOnly Property IsNew As Boolean Implements IDbLinkSource.IsNew
            Get
                Throw New NotImplementedException("IsNew is not implemented")
            End Get
        End Property

        ''' <summary>
        ''' Does nothing: no metadata is taken from the other source, and MetaData stays empty.
        ''' </summary>
        Public Sub InitMetaData(source As IDbLinkSource) Implements IDbLinkSource.InitMetaData
        End Sub

        Public Function ToDbSettings() As IDbSettings Implements IDbLinkSource.ToDbSettings
            ' Delegates the conversion to the wrapped SqlServer; LinkSource is not checked for
            ' Nothing here, so a wrapped object is required.
            Return LinkSource.ToSqlServerSettings()
        End Function
    End Class
End Namespace
