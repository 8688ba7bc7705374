' Defines the entity classes of the CynoDor_ProjektManagement conceptual model. Each one derives
' from EntityObject so that an Entity Framework object context can track, save and serialize it.
' Every scalar property keeps its value in a private backing field. Its setter calls
' ReportPropertyChanging, validates through StructuralObject.SetValidValue, stores the value and
' then calls ReportPropertyChanged, so the change tracker sees the original value before it is
' overwritten. The shared Create functions build a detached instance with only the non-nullable
' columns filled in. Associations are held in no field: navigation properties get them from the
' RelationshipManager by relationship name and role, so those strings must match the model
' exactly.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' The NamespaceName and Name values bind this class to the AccessLogging entity type in the model,
''' so renaming either breaks the mapping. IsReference:=True makes the DataContractSerializer write
''' shared object references once instead of duplicating them.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="AccessLogging")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class AccessLogging
    Inherits EntityObject
    ''' <summary>
    ''' The factory fills exactly the four columns marked IsNullable:=False, and Item and Date stay
    ''' Nothing. Passing Nothing for category, class or username throws a ConstraintException from
    ''' that property's setter, so no half-built instance is returned.
    ''' </summary>
    Public Shared Function CreateAccessLogging(ByVal accessLoggingID As System.Guid, ByVal category As String, ByVal [class] As String, ByVal username As String) As AccessLogging
        Dim newAccessLogging As AccessLogging = New AccessLogging()
        newAccessLogging.AccessLoggingID = accessLoggingID
        newAccessLogging.Category = category
        newAccessLogging.Class = [class]
        newAccessLogging.Username = username
        Return newAccessLogging
    End Function
    Private _AccessLoggingID As System.Guid
    ''' <summary>
    ''' EntityKeyProperty:=True makes this Guid the identity the object context uses to tell
    ''' entities apart, so two instances with the same AccessLoggingID clash when both are attached.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property AccessLoggingID() As System.Guid
        Get
            Return Me._AccessLoggingID
        End Get
        Set
            ' Only key setters compare before reporting. Reassigning the same Guid (for example
            ' during deserialization or reattachment) then raises no change notifications for the
            ' key, which the change tracker handles differently from ordinary columns.
            If (Me._AccessLoggingID <> value) Then
                ' The string passed to ReportPropertyChanging and ReportPropertyChanged must be
                ' the exact property name, or the tracker cannot find the member being changed.
                Me.ReportPropertyChanging("AccessLoggingID")
                Me._AccessLoggingID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("AccessLoggingID")
            End If
        End Set
    End Property

    Private _Category As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Category() As String
        Get
            Return Me._Category
        End Get
        Set
            Me.ReportPropertyChanging("Category")
            ' With isNullable False, SetValidValue throws a ConstraintException when value is
            ' Nothing. Because ReportPropertyChanging has already run, a failed assignment leaves
            ' the field unchanged, but the changing notification has still been sent.
            Me._Category = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Category")
        End Set
    End Property

    Private _Class As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property [Class]() As String
        Get
            Return Me._Class
        End Get
        Set
            ' Non-key setters do not compare old and new values, so assigning an identical string
            ' still reports a change and may mark the entity as modified.
            Me.ReportPropertyChanging("Class")
            Me._Class = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Class")
        End Set
    End Property

    Private _Item As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Item() As String
        Get
            Return Me._Item
        End Get
        Set
            Me.ReportPropertyChanging("Item")
            ' Passing True lets Nothing through, which matches IsNullable:=True on Item; the
            ' factory never sets this column.
            Me._Item = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Item")
        End Set
    End Property

    Private _Username As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Username() As String
        Get
            Return Me._Username
        End Get
        Set
            Me.ReportPropertyChanging("Username")
            Me._Username = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Username")
        End Set
    End Property

    Private _Date As Nullable(Of DateTime)
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property [Date]() As Nullable(Of DateTime)
        Get
            Return Me._Date
        End Get
        Set
            Me.ReportPropertyChanging("Date")
            ' The Nullable(Of DateTime) overload of SetValidValue returns the value as given, so
            ' HasValue False is stored as a database null.
            Me._Date = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Date")
        End Set
    End Property
End Class

''' <summary>
''' CloudPath maps the model type of the same name; apart from its key, every column is optional.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="CloudPath")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class CloudPath
    Inherits EntityObject
    ''' <summary>
    ''' Only the key is required, so a freshly created CloudPath has Name, Url, UserName, Password,
    ''' Type and all other fields set to Nothing until the caller assigns them.
    ''' </summary>
    Public Shared Function CreateCloudPath(ByVal cloudPathID As System.Guid) As CloudPath
        Dim newCloudPath As CloudPath = New CloudPath()
        newCloudPath.CloudPathID = cloudPathID
        Return newCloudPath
    End Function
    Private _CloudPathID As System.Guid
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property CloudPathID() As System.Guid
        Get
            Return Me._CloudPathID
        End Get
        Set
            ' This guard works the same way as the one on AccessLoggingID: reassigning the current
            ' Guid skips both notifications.
            If (Me._CloudPathID <> value) Then
                Me.ReportPropertyChanging("CloudPathID")
                Me._CloudPathID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("CloudPathID")
            End If
        End Set
    End Property

    Private _Name As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            Me.ReportPropertyChanging("Name")
            ' Each string column of CloudPath after the key passes True to SetValidValue, so
            ' Nothing is always accepted here.
            Me._Name = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property

    Private _Url As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Url() As String
        Get
            Return Me._Url
        End Get
        Set
            Me.ReportPropertyChanging("Url")
            Me._Url = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Url")
        End Set
    End Property

    Private _UserName As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set
            Me.ReportPropertyChanging("UserName")
            Me._UserName = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("UserName")
        End Set
    End Property

    Private _Password As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set
            Me.ReportPropertyChanging("Password")
            Me._Password = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Password")
        End Set
    End Property

    ''' <summary>
    ''' Type is an optional integer column, so a missing value reads back as a Nullable with
    ''' HasValue False, not as 0.
    ''' </summary>
    Private _Type As Nullable(Of Integer)
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Type() As Nullable(Of Integer)
        Get
            Return Me._Type
        End Get
        Set
            Me.ReportPropertyChanging("Type")
            Me._Type = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Type")
        End Set
    End Property

    Private _Description As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set
            Me.ReportPropertyChanging("Description")
            Me._Description = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Description")
        End Set
    End Property

    Private _Passive As Nullable(Of Boolean)
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Passive() As Nullable(Of Boolean)
        Get
            Return Me._Passive
        End Get
        Set
            Me.ReportPropertyChanging("Passive")
            ' Passive is a three-state value: True, False or no value, and code reading it must
            ' handle the empty case.
            Me._Passive = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Passive")
        End Set
    End Property

    Private _CreatedBy As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedBy() As String
        Get
            Return Me._CreatedBy
        End Get
        Set
            Me.ReportPropertyChanging("CreatedBy")
            Me._CreatedBy = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("CreatedBy")
        End Set
    End Property

    ''' <summary>
    ''' CreatedBy, CreatedDate, ChangedBy and ChangedDate are plain optional columns, and nothing in
    ''' this class fills them automatically.
    ''' </summary>
    Private _CreatedDate As Nullable(Of DateTime)
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedDate() As Nullable(Of DateTime)
        Get
            Return Me._CreatedDate
        End Get
        Set
            Me.ReportPropertyChanging("CreatedDate")
            Me._CreatedDate = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("CreatedDate")
        End Set
    End Property

    Private _ChangedBy As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedBy() As String
        Get
            Return Me._ChangedBy
        End Get
        Set
            Me.ReportPropertyChanging("ChangedBy")
            Me._ChangedBy = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ChangedBy")
        End Set
    End Property

    Private _ChangedDate As Nullable(Of DateTime)
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedDate() As Nullable(Of DateTime)
        Get
            Return Me._ChangedDate
        End Get
        Set
            Me.ReportPropertyChanging("ChangedDate")
            Me._ChangedDate = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ChangedDate")
        End Set
    End Property
End Class

''' <summary>
''' ColumnMetaData maps to the ColumnMetaData model type and carries an association to Table through
''' FK_ColumnMetaData_Table.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="ColumnMetaData")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class ColumnMetaData
    Inherits EntityObject
    ''' <summary>
    ''' Inside this function, value is the parameter and newColumnMetaData.Value is the property.
    ''' For example, CreateColumnMetaData(id, "Name", "Width", Nothing) throws a ConstraintException
    ''' when the Value setter receives Nothing.
    ''' </summary>
    Public Shared Function CreateColumnMetaData(ByVal columnMetaDataID As System.Guid, ByVal columnName As String, ByVal key As String, ByVal value As String) As ColumnMetaData
        Dim newColumnMetaData As ColumnMetaData = New ColumnMetaData()
        newColumnMetaData.ColumnMetaDataID = columnMetaDataID
        newColumnMetaData.ColumnName = columnName
        newColumnMetaData.Key = key
        newColumnMetaData.Value = value
        Return newColumnMetaData
    End Function
    Private _ColumnMetaDataID As System.Guid
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ColumnMetaDataID() As System.Guid
        Get
            Return Me._ColumnMetaDataID
        End Get
        Set
            If (Me._ColumnMetaDataID <> value) Then
                Me.ReportPropertyChanging("ColumnMetaDataID")
                Me._ColumnMetaDataID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("ColumnMetaDataID")
            End If
        End Set
    End Property

    Private _ColumnName As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set
            Me.ReportPropertyChanging("ColumnName")
            Me._ColumnName = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("ColumnName")
        End Set
    End Property

    Private _Key As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key() As String
        Get
            ' Key is an ordinary non-nullable column (EntityKeyProperty:=False), not the entity
            ' key, which is ColumnMetaDataID.
            Return Me._Key
        End Get
        Set
            Me.ReportPropertyChanging("Key")
            Me._Key = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Key")
        End Set
    End Property

    Private _Value As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Value() As String
        Get
            Return Me._Value
        End Get
        Set
            Me.ReportPropertyChanging("Value")
            ' Within this setter, value means the implicit setter parameter. Because Visual Basic
            ' ignores case, that parameter shadows the property named Value, so the assignment
            ' stores the incoming argument.
            Me._Value = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Value")
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore and SoapIgnore keep the related Table out of XML and SOAP serialization, while
    ''' DataMember still includes it for data-contract serialization. The relationship name and the
    ''' "Table" role tie this property to the model association.
    ''' </summary>
    <XmlIgnore, SoapIgnore, DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_ColumnMetaData_Table", "Table")>
    Public Property Table() As Table
        Get
            ' The related Table is read through the EntityReference that the RelationshipManager
            ' owns, so the result depends on whether the reference has been loaded or set. It is
            ' Nothing when no Table is attached.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnMetaData_Table", "Table").Value
        End Get
        Set
            ' Assigning Value on the reference updates the association in the RelationshipManager,
            ' so there is no backing field to keep in sync.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnMetaData_Table", "Table").Value = value
        End Set
    End Property

    ''' <summary>
    ''' TableReference exposes the EntityReference itself, for example for Load or to read the
    ''' relationship state. Browsable(False) hides it from designer property grids.
    ''' </summary>
    <BrowsableAttribute(False), DataMemberAttribute()>
    Public Property TableReference() As EntityReference(Of Table)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnMetaData_Table", "Table")
        End Get
        Set
            ' A Nothing assignment is ignored. A non-Nothing reference is handed to
            ' InitializeRelatedReference, which connects a reference object that exists on its
            ' own, as after deserialization, to this entity's RelationshipManager.
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnMetaData_Table", "Table", value)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Debug maps the Debug model type. Text is its only required column besides the key.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="Debug")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class Debug
    Inherits EntityObject
    ''' <summary>
    ''' As with the other factories, only the key and the non-nullable Text are set, and Category,
    ''' Date, InstanceID, HostName and UserName remain Nothing.
    ''' </summary>
    Public Shared Function CreateDebug(ByVal debugID As System.Guid, ByVal text As String) As Debug
        Dim newDebug As Debug = New Debug()
        newDebug.DebugID = debugID
        newDebug.Text = text
        Return newDebug
    End Function
    Private _DebugID As System.Guid
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property DebugID() As System.Guid
        Get
            Return Me._DebugID
        End Get
        Set
            ' This key guard works like the others: an unchanged DebugID raises no notifications.
            If (Me._DebugID <> value) Then
                Me.ReportPropertyChanging("DebugID")
                Me._DebugID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("DebugID")
            End If
        End Set
    End Property

    Private _Category As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Category() As String
        Get
            Return Me._Category
        End Get
        Set
            Me.ReportPropertyChanging("Category")
            Me._Category = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Category")
        End Set
    End Property

    Private _Text As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Text() As String
        Get
            Return Me._Text
        End Get
        Set
            Me.ReportPropertyChanging("Text")
            ' Text is the only string here validated with isNullable False, so an assignment of
            ' Nothing throws a ConstraintException.
            Me._Text = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Text")
        End Set
    End Property

    Private _Date As Nullable(Of DateTime)
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property [Date]() As Nullable(Of DateTime)
        Get
            Return Me._Date
        End Get
        Set
            Me.ReportPropertyChanging("Date")
            ' Date is optional on Debug, as on AccessLogging, and nothing in either class sets it
            ' automatically.
            Me._Date = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Date")
        End Set
    End Property

    Private _InstanceID As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property InstanceID() As String
        Get
            Return Me._InstanceID
        End Get
        Set
            Me.ReportPropertyChanging("InstanceID")
            Me._InstanceID = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("InstanceID")
        End Set
    End Property

    Private _HostName As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property HostName() As String
        Get
            Return Me._HostName
        End Get
        Set
            Me.ReportPropertyChanging("HostName")
            Me._HostName = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("HostName")
        End Set
    End Property

    Private _UserName As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set
            Me.ReportPropertyChanging("UserName")
            Me._UserName = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("UserName")
        End Set
    End Property
End Class

''' <summary>
''' Entity for a registered application. It owns a collection of UserAppData rows through the
''' FK_UserAppData_CynoDorApplication association.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="CynoDorApplication")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class CynoDorApplication
    Inherits EntityObject
    ''' <summary>
    ''' The factory sets the key and the required Name. The UserAppData collection needs no setup,
    ''' because the RelationshipManager creates it on first access.
    ''' </summary>
    Public Shared Function CreateCynoDorApplication(ByVal cynoDorApplicationID As System.Guid, ByVal name As String) As CynoDorApplication
        Dim newApplication As CynoDorApplication = New CynoDorApplication()
        newApplication.CynoDorApplicationID = cynoDorApplicationID
        newApplication.Name = name
        Return newApplication
    End Function
    Private _CynoDorApplicationID As System.Guid
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property CynoDorApplicationID() As System.Guid
        Get
            Return Me._CynoDorApplicationID
        End Get
        Set
            ' This key guard works like the others: an unchanged CynoDorApplicationID raises no
            ' notifications.
            If (Me._CynoDorApplicationID <> value) Then
                Me.ReportPropertyChanging("CynoDorApplicationID")
                Me._CynoDorApplicationID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("CynoDorApplicationID")
            End If
        End Set
    End Property

    Private _Name As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            Me.ReportPropertyChanging("Name")
            ' Name is required for this entity, unlike CloudPath.Name, so SetValidValue rejects
            ' Nothing here.
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property

    <XmlIgnore, SoapIgnore, DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserAppData_CynoDorApplication", "UserAppData")>
    Public Property UserAppData() As EntityCollection(Of UserAppData)
        Get
            ' GetRelatedCollection returns the EntityCollection that the RelationshipManager keeps
            ' for this relationship and role. Adding to or removing from it changes the
            ' association without touching a field of this class.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of UserAppData)("CynoDor_ProjektManagement.FK_UserAppData_CynoDorApplication", "UserAppData")
        End Get
        Set
            ' As with TableReference, Nothing is ignored, and a non-Nothing collection is attached
            ' to this entity through InitializeRelatedCollection.
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of UserAppData)("CynoDor_ProjektManagement.FK_UserAppData_CynoDorApplication", "UserAppData", value)
            End If
        End Set
    End Property
End Class

''' <summary>
''' CynoDorMetaData is a key/value entity with no associations. Both Key and Value are required, and
''' the entity key is the separate CynoDorMetaDataID.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="CynoDorMetaData")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class CynoDorMetaData
    Inherits EntityObject
    ''' <summary>
    ''' Because both key and value are non-nullable, CreateCynoDorMetaData(id, "x", Nothing) throws
    ''' a ConstraintException from the Value setter. The factory parameter named value is distinct
    ''' from the property newMetaData.Value only through qualification.
    ''' </summary>
    Public Shared Function CreateCynoDorMetaData(ByVal cynoDorMetaDataID As System.Guid, ByVal key As String, ByVal value As String) As CynoDorMetaData
        Dim newMetaData As CynoDorMetaData = New CynoDorMetaData()
        newMetaData.CynoDorMetaDataID = cynoDorMetaDataID
        newMetaData.Key = key
        newMetaData.Value = value
        Return newMetaData
    End Function
    Private _CynoDorMetaDataID As System.Guid
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property CynoDorMetaDataID() As System.Guid
        Get
            Return Me._CynoDorMetaDataID
        End Get
        Set
            ' This key guard works like the others: an unchanged CynoDorMetaDataID raises no
            ' notifications.
            If (Me._CynoDorMetaDataID <> value) Then
                Me.ReportPropertyChanging("CynoDorMetaDataID")
                Me._CynoDorMetaDataID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("CynoDorMetaDataID")
            End If
        End Set
    End Property

    Private _Key As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key() As String
        Get
            Return Me._Key
        End Get
        Set
            Me.ReportPropertyChanging("Key")
            Me._Key = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Key")
        End Set
    End Property

    Private _Value As String
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Value() As String
        Get
            Return Me._Value
        End Get
        Set
            Me.ReportPropertyChanging("Value")
            ' As in ColumnMetaData, value here is the setter parameter, not the property of the
            ' same name, and False makes Nothing raise a ConstraintException.
            Me._Value = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Value")
        End Set
    End Property

End Class
