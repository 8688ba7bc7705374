' Holds one stored database connection entry as an Entity Framework entity and turns it into
' provider-specific connection settings for SQL Server, Oracle or PostgreSQL. The string column
' Type selects the provider through DatabaseType, and ToDbSettings dispatches on it to one of
' three private builders. Those builders read the credential properties and several extra options.
' The extra options (Schema, Port, Direct, OdbcClientVersion) are not columns of their own: they
' live as "key=value" pairs joined by ";" in the MetaData column. They are read through the
' AdditionalSettings dictionary, which is parsed lazily from MetaData, and written back by
' SetAdditionalSetting, which re-serializes the whole dictionary into MetaData.
Imports CynoDor.Contracts.Data
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' Mapped to the DatabasePath entity type in the CynoDor_ProjektManagement model and serialized as
''' a data contract that preserves object references.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="DatabasePath")>
<DataContract(IsReference:=True)>
Public Class DatabasePath
    Inherits EntityObject

#Region "Fields"
    ''' <summary>
    ''' Parsed cache of MetaData; Nothing means it must be rebuilt on the next AdditionalSettings
    ''' access.
    ''' </summary>
    Private _AdditionalSettings As Dictionary(Of String, String)
    Private _DatabasePathID As Guid
    Private _Name As String
    Private _ServerName As String
    Private _DatabaseName As String
    Private _DSN As String
    Private _Description As String
    Private _UserName As String
    Private _Password As String
    ''' <summary>
    ''' Provider code as text: "1" SQL Server, "2" Oracle, "3" PostgreSQL, read and written through
    ''' DatabaseType.
    ''' </summary>
    Private _Type As String
    Private _CreatedBy As String
    Private _CreatedDate As Nullable(Of DateTime)
    Private _ChangedBy As String
    Private _ChangedDate As Nullable(Of DateTime)
    ''' <summary>
    ''' Semicolon-separated key=value pairs backing Schema, Port, Direct and OdbcClientVersion.
    ''' </summary>
    Private _MetaData As String
#End Region

#Region "Methods"
    ''' <summary>
    ''' Shared by every instance, so building or clearing the cache on one entry briefly blocks the
    ''' same work on all others.
    ''' </summary>
    Private Shared ReadOnly _messagesLock As New Object()

    ''' <summary>
    ''' With integrated security the user name and password are passed as empty strings, so no
    ''' stored credential reaches the SQL Server settings.
    ''' </summary>
    Private Function ToSQLSettings() As CynoDor.Data.SqlServer.SqlSettings
        Return New CynoDor.Data.SqlServer.SqlSettings(ServerName, DatabaseName, If(IntegratedSecurity, "", UserName), If(IntegratedSecurity, "", PasswordDecrypt), DSN, OdbcClientVersion)
    End Function

    ''' <summary>
    ''' Oracle signals integrated login with the user "/" and an empty password; Direct and Schema
    ''' come from MetaData.
    ''' </summary>
    Private Function ToOracleSettings() As CynoDor.Data.Oracle.OraSettings
        Return New CynoDor.Data.Oracle.OraSettings(ServerName, If(IntegratedSecurity, "/", UserName), If(IntegratedSecurity, "", PasswordDecrypt), Direct, Schema)
    End Function

    ''' <summary>
    ''' PostgreSQL always receives the stored user name and decrypted password, whatever
    ''' IntegratedSecurity reports.
    ''' </summary>
    Private Function ToPostgresSettings() As CynoDor.Data.PostgreSQL.PgSettings
        Return New CynoDor.Data.PostgreSQL.PgSettings(ServerName, Port, UserName, PasswordDecrypt, DatabaseName, Schema)
    End Function

    ''' <summary>
    ''' DatabaseType maps unknown or missing Type codes to Sql, so for example a Type of Nothing
    ''' yields SQL Server settings. The Else branch returns Nothing.
    ''' </summary>
    Public Function ToDbSettings() As IDbSettings
        Select Case DatabaseType
            Case Contracts.Gis.IGis.TableType.Oracle
                Return ToOracleSettings()

            Case Contracts.Gis.IGis.TableType.Sql
                Return ToSQLSettings()

            Case Contracts.Gis.IGis.TableType.Postgres
                Return ToPostgresSettings()

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Sets only the key and the three non-nullable string columns; passing Nothing for name,
    ''' serverName or databaseName is rejected by StructuralObject.SetValidValue.
    ''' </summary>
    Public Shared Function CreateDatabasePath(ByVal databasePathID As Guid, ByVal name As String, ByVal serverName As String, ByVal databaseName As String) As DatabasePath
        Dim entity As DatabasePath = New DatabasePath()
        entity.DatabasePathID = databasePathID
        entity.Name = name
        entity.ServerName = serverName
        entity.DatabaseName = databaseName
        Return entity
    End Function

    ''' <summary>
    ''' Stores the setting and rebuilds MetaData from all settings, so the change is saved.
    ''' </summary>
    Private Sub SetAdditionalSetting(key As DatabasePathMetaDataKey, value As String)
        AdditionalSettings.SetValue(key.ToString, value)
        ' Assigning MetaData clears the cache, so the next read reparses this string. For example,
        ' Port 5432 and Schema "gis" become "Port=5432;Schema=gis" in dictionary order. The parser
        ' keeps only pieces with exactly one "=", so keys and values must not contain ";" or "="
        ' if they are to survive the round trip.
        MetaData = String.Join(";", AdditionalSettings.Select(Function(s) s.Key & "=" & s.Value))
    End Sub
#End Region

#Region "Properties"
    Public Property DatabaseType() As Contracts.Gis.IGis.TableType
        Get
            ' Codes other than "1", "2" or "3", including Nothing, fall back to Sql.
            Select Case [Type]
                Case "1"
                    Return Contracts.Gis.IGis.TableType.Sql
                Case "2"
                    Return Contracts.Gis.IGis.TableType.Oracle
                Case "3"
                    Return Contracts.Gis.IGis.TableType.Postgres
                Case Else
                    Return Contracts.Gis.IGis.TableType.Sql
            End Select
        End Get
        Set(ByVal value As Contracts.Gis.IGis.TableType)
            ' A value outside the three known providers leaves Type unchanged, but the change
            ' notification is still raised.
            Select Case value
                Case Contracts.Gis.IGis.TableType.Sql
                    [Type] = "1"
                Case Contracts.Gis.IGis.TableType.Oracle
                    [Type] = "2"
                Case Contracts.Gis.IGis.TableType.Postgres
                    [Type] = "3"
            End Select
            OnPropertyChanged("DatabaseType")
        End Set
    End Property

    ''' <summary>
    ''' Any exception while resolving or querying the database is turned into False, so reading this
    ''' property does not throw. A null database object also gives False.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Try
                Dim db As IDatabase = DatabaseInfo.GetDb(Me, Nothing)
                Return db.IsNotNull AndAlso db.DataBaseExists(DatabaseName)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property ToolTip As String
        Get
            Select Case DatabaseType
                Case Contracts.Gis.IGis.TableType.Sql
                    Return $"Server: {ServerName} Datenbank: {DatabaseName} Name: {Name}"
                Case Contracts.Gis.IGis.TableType.Oracle
                    ' Without a schema, the Oracle user name is displayed under the "Schema"
                    ' label.
                    If Schema.IsNotEmpty Then Return $"DataSource: {ServerName} User: {UserName} Schema: {Schema} Name: {Name}"
                    Return $"DataSource: {ServerName} Schema: {UserName} Name: {Name}"
                Case Contracts.Gis.IGis.TableType.Postgres
                    If Schema.IsNotEmpty Then Return $"Datenbank: {DatabaseName} User: {UserName} Schema: {Schema} Name: {Name}"
                    Return $"Datenbank: {DatabaseName} User: {UserName} Name: {Name}"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Property IntegratedSecurity() As Boolean
        Get
            ' Derived only from UserName: an empty name or the Oracle marker "/" both count as
            ' integrated login.
            Return UserName.IsEmpty OrElse UserName = "/"
        End Get
        Set(ByVal value As Boolean)
            ' Only True for Oracle or SQL Server changes anything; False, or a PostgreSQL entry,
            ' leaves the credentials as they are.
            If value = True Then
                Select Case DatabaseType
                    Case Contracts.Gis.IGis.TableType.Oracle
                        UserName = "/"
                        PasswordDecrypt = ""
                    Case Contracts.Gis.IGis.TableType.Sql
                        UserName = ""
                        PasswordDecrypt = ""
                End Select
            End If

        End Set
    End Property

    ''' <summary>
    ''' Password holds the encrypted form; this property converts on every read and write. Null or
    ''' empty values pass through unchanged in both directions, so an empty password is never
    ''' encrypted.
    ''' </summary>
    Public Property PasswordDecrypt As String
        Get
            If String.IsNullOrEmpty(Password) Then Return Password
            Return [Shared].Tools.Security.DecryptDbms(Password)
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                Password = value
            Else
                Password = [Shared].Tools.Security.EncryptDbms(value)
            End If
        End Set
    End Property

    Public Property OdbcClientVersion As Integer
        Get
            Const baseDefault = DatabasePathMetaDataKey.OdbcClientVersion
            ' The fallback comes from the MetaDataAttribute on the enum member and is used when
            ' MetaData has no entry for this key. ConvertToInt is given -1 as its fallback for
            ' text that is not a number.
            Dim defaultValue = EnumExtensions.GetEnumAttribute(Of MetaDataAttribute)(baseDefault).DefaultValue
            Return AdditionalSettings.GetValue(baseDefault.ToString, defaultValue).ConvertToInt(-1)
        End Get
        Set(ByVal value As Integer)
            SetAdditionalSetting(DatabasePathMetaDataKey.OdbcClientVersion, value.ToString())
        End Set
    End Property

    Public Property Schema As String
        Get
            ' Returns the attribute's default when MetaData has no Schema key; lookups are
            ' case-insensitive.
            Dim defaultValue = EnumExtensions.GetEnumAttribute(Of MetaDataAttribute)(DatabasePathMetaDataKey.Schema).DefaultValue
            Return AdditionalSettings.GetValue(DatabasePathMetaDataKey.Schema.ToString, defaultValue)
        End Get
        Set(ByVal value As String)
            SetAdditionalSetting(DatabasePathMetaDataKey.Schema, value)
        End Set
    End Property

    Public Property Direct As Boolean
        Get
            Dim defaultValue = EnumExtensions.GetEnumAttribute(Of MetaDataAttribute)(DatabasePathMetaDataKey.Direct).DefaultValue
            ' Stored as Boolean.ToString ("True"/"False"). A missing entry falls back to the
            ' attribute default, and that result is converted with False as the final fallback.
            Return AdditionalSettings.GetValue(DatabasePathMetaDataKey.Direct.ToString).ConvertTO(Of String)(defaultValue).ConvertToBoolean(False)
        End Get
        Set(ByVal value As Boolean)
            SetAdditionalSetting(DatabasePathMetaDataKey.Direct, value.ToString())
        End Set
    End Property

    Public Property Port As Integer
        Get
            Const baseDefault = DatabasePathMetaDataKey.Port
            Dim defaultValue = EnumExtensions.GetEnumAttribute(Of MetaDataAttribute)(baseDefault).DefaultValue
            ' Same lookup as OdbcClientVersion: missing key gives the attribute default,
            ' non-numeric text gives -1.
            Return AdditionalSettings.GetValue(baseDefault.ToString, defaultValue).ConvertToInt(-1)

        End Get
        Set(ByVal value As Integer)
            SetAdditionalSetting(DatabasePathMetaDataKey.Port, value.ToString())
        End Set
    End Property

    Public ReadOnly Property AdditionalSettings As Dictionary(Of String, String)
        Get
            Dim addSettings As Dictionary(Of String, String)
            SyncLock _messagesLock
                ' The dictionary is built from MetaData on first access. Assigning MetaData
                ' clears _AdditionalSettings, so the next access rebuilds it.
                If _AdditionalSettings.IsNull Then
                    ' Case-insensitive keys, so "port=1" in MetaData is found by the "Port" key.
                    _AdditionalSettings = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    If MetaData.IsNotEmpty Then
                        Dim values = MetaData.Split(";"c)
                        ' Each ";" piece is split on "=", and only pieces with exactly two parts
                        ' are kept. For example, "Port=5432;x;a=b=c" keeps only Port=5432.
                        For Each value In values.Select(Function(str1) New With {.str1 = str1, .str2 = str1.Split("="c)}).Where(Function(l) l.str2.Count = 2).Select(Function(l) l.str2)
                            _AdditionalSettings.AddUnique(New KeyValuePair(Of String, String)(value(0), value(1)), False)
                        Next
                    End If
                End If
            End SyncLock
            ' The dictionary is returned after the lock is released, and callers get the cached
            ' instance itself.
            addSettings = _AdditionalSettings
            Return addSettings
        End Get
    End Property

#End Region

#Region "Primitive Properties"
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property DatabasePathID() As Guid
        Get
            Return _DatabasePathID
        End Get
        Set(ByVal value As Guid)
            ' Only this key property skips the notifications when the value is unchanged; every
            ' other setter reports a change on each assignment.
            If _DatabasePathID <> value Then
                ReportPropertyChanging("DatabasePathID")
                _DatabasePathID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("DatabasePathID")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Name")
            ' False marks the column non-nullable, so assigning Nothing raises a constraint error.
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("ServerName")
            _ServerName = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("ServerName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("DatabaseName")
            _DatabaseName = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("DatabaseName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property DSN() As String
        Get
            Return _DSN
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("DSN")
            _DSN = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("DSN")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Description")
            _Description = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Description")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("UserName")
            _UserName = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("UserName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Password")
            _Password = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Password")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property [Type]() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Type")
            _Type = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Type")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedBy() As String
        Get
            Return _CreatedBy
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("CreatedBy")
            _CreatedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("CreatedBy")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedDate() As Nullable(Of DateTime)
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ReportPropertyChanging("CreatedDate")
            _CreatedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CreatedDate")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedBy() As String
        Get
            Return _ChangedBy
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("ChangedBy")
            _ChangedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ChangedBy")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedDate() As Nullable(Of DateTime)
        Get
            Return _ChangedDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ReportPropertyChanging("ChangedDate")
            _ChangedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ChangedDate")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property MetaData() As String
        Get
            Return _MetaData
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("MetaData")
            _MetaData = StructuralObject.SetValidValue(value, True)
            ' The cache is cleared under the same lock the getter uses, so a concurrent read
            ' cannot put back a dictionary parsed from the old text.
            SyncLock _messagesLock
                _AdditionalSettings = Nothing
            End SyncLock
            ReportPropertyChanged("MetaData")
        End Set
    End Property
#End Region

#Region "Navigation Properties"
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Table_DatabasePath", "Table")>
    Public Property Table() As EntityCollection(Of Table)
        Get
            ' The related Table entities come from the FK_Table_DatabasePath relationship, not
            ' from a field of this class.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Table)("CynoDor_ProjektManagement.FK_Table_DatabasePath", "Table")
        End Get
        Set(ByVal value As EntityCollection(Of Table))
            ' Assigning Nothing is ignored, and the existing relationship collection stays in
            ' place.
            If value IsNot Nothing Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Table)("CynoDor_ProjektManagement.FK_Table_DatabasePath", "Table", value)
            End If
        End Set
    End Property
#End Region

End Class
