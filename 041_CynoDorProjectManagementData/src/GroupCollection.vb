' Entity Framework entity derived from EntityObject that holds one row of the model's
' GroupCollection type: a GUID key, four required text settings, optional audit and metadata
' fields, and links to a User, a UserGroup and a set of GroupCollectionGroup rows. Every scalar
' setter runs the same sequence: report the change as pending, check the value with
' StructuralObject.SetValidValue, store it in its private field, then report the change as done.
' This sequence lets the change tracker and PropertyChanging/PropertyChanged listeners follow each
' edit. The navigation properties keep no fields of their own; each asks the relationship manager
' inherited from EntityObject for the related end, so both sides of an association stay in step.
' CreateGroupCollection fills every non-nullable scalar in one call, and the optional ones stay
' Nothing.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' These attributes tie the class to the GroupCollection entity type of the
''' CynoDor_ProjektManagement model. IsReference:=True makes the data contract serializer write each
''' object once and refer back to it, so back links such as GroupCollectionGroup.GroupCollection
''' serialize without endless recursion.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GroupCollection")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class GroupCollection
    Inherits EntityObject

#Region "Konstruktoren"

    ''' <summary>
    ''' Create a new GroupCollection object.
    ''' </summary>
    ''' <param name="groupCollectionID">Initial value of GroupCollectionID.</param>
    ''' <param name="name">Initial value of Name.</param>
    ''' <param name="mapSize">Initial value of MapSize.</param>
    ''' <param name="mapCommand">Initial value of MapCommand.</param>
    ''' <param name="mapSettings">Initial value of MapSettings.</param>
    Public Shared Function CreateGroupCollection(groupCollectionID As Guid, name As String, mapSize As String, mapCommand As String, mapSettings As String) As GroupCollection
        ' The factory assigns through the public setters rather than the fields, so each value
        ' gets the same SetValidValue check: a Nothing name, mapSize, mapCommand or mapSettings
        ' raises a ConstraintException here because those properties are non-nullable.
        Dim newGroupCollection As New GroupCollection
        newGroupCollection.GroupCollectionID = groupCollectionID
        newGroupCollection.Name = name
        newGroupCollection.MapSize = mapSize
        newGroupCollection.MapCommand = mapCommand
        newGroupCollection.MapSettings = mapSettings
        Return newGroupCollection
    End Function
#End Region

#Region "Primitive Eigenschaften"

    ''' <summary>
    ''' GroupCollectionID is the entity key: EntityKeyProperty:=True makes the model identify the
    ''' row by it, and IsNullable:=False matches the non-nullable Guid type.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupCollectionID As Guid
        Get
            Return _GroupCollectionID
        End Get
        Set

            ' Only a value that differs from the stored key is reported and written, so
            ' reassigning the current key raises no notifications and the change tracker never
            ' sees it.
            If (_GroupCollectionID <> value) Then
                ' ReportPropertyChanging has to run before the field is overwritten so the tracker
                ' can capture the old value as the original; ReportPropertyChanged afterwards
                ' records the change and raises PropertyChanged.
                ReportPropertyChanging("GroupCollectionID")
                _GroupCollectionID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupCollectionID")
            End If
        End Set
    End Property
    Private _GroupCollectionID As Guid

    ''' <summary>
    ''' This is a required string: SetValidValue with False rejects Nothing with a
    ''' ConstraintException, matching IsNullable:=False.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set

            ' Unlike the key setter there is no equality check, so assigning the value already
            ' held still raises both notifications.
            ReportPropertyChanging("Name")
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property MapSize As String
        Get
            Return _MapSize
        End Get
        Set

            ' MapSize, MapCommand and MapSettings follow the same required-string pattern as Name;
            ' a Nothing assignment throws inside SetValidValue before the field is overwritten, so
            ' the old value stays in the field.
            ReportPropertyChanging("MapSize")
            _MapSize = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("MapSize")
        End Set
    End Property
    Private _MapSize As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property MapCommand As String
        Get
            Return _MapCommand
        End Get
        Set

            ReportPropertyChanging("MapCommand")
            _MapCommand = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("MapCommand")
        End Set
    End Property
    Private _MapCommand As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property MapSettings As String
        Get
            Return _MapSettings
        End Get
        Set

            ReportPropertyChanging("MapSettings")
            _MapSettings = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("MapSettings")
        End Set
    End Property
    Private _MapSettings As String

    ''' <summary>
    ''' The Nullable(Of Date) overload of SetValidValue accepts Nothing, so LastOpened can be
    ''' cleared by assigning Nothing.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property LastOpened As Nullable(Of Date)
        Get
            Return _LastOpened
        End Get
        Set

            ReportPropertyChanging("LastOpened")
            _LastOpened = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("LastOpened")
        End Set
    End Property
    Private _LastOpened As Nullable(Of Date)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property MetaData As String
        Get
            Return _MetaData
        End Get
        Set

            ReportPropertyChanging("MetaData")
            ' Passing True as the second argument is what makes MetaData optional: Nothing is
            ' stored as is instead of throwing, matching IsNullable:=True on the attribute.
            _MetaData = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("MetaData")
        End Set
    End Property
    Private _MetaData As String

    ''' <summary>
    ''' CreatedBy, CreatedDate, ChangedBy and ChangedDate are plain optional columns; nothing in
    ''' this class fills them in, so they stay Nothing until assigned.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedBy As String
        Get
            Return _CreatedBy
        End Get
        Set

            ReportPropertyChanging("CreatedBy")
            _CreatedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedDate As Nullable(Of Date)
        Get
            Return _CreatedDate
        End Get
        Set

            ReportPropertyChanging("CreatedDate")
            _CreatedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CreatedDate")
        End Set
    End Property
    Private _CreatedDate As Nullable(Of Date)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedBy As String
        Get
            Return _ChangedBy
        End Get
        Set

            ReportPropertyChanging("ChangedBy")
            _ChangedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedDate As Nullable(Of Date)
        Get
            Return _ChangedDate
        End Get
        Set

            ReportPropertyChanging("ChangedDate")
            _ChangedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ChangedDate")
        End Set
    End Property
    Private _ChangedDate As Nullable(Of Date)

#End Region

#Region "Navigationseigenschaften"
    ''' <summary>
    ''' XmlIgnore and SoapIgnore keep the XML and SOAP serializers off this link, while DataMember
    ''' keeps it in data contract serialization. The navigation attribute names the association
    ''' FK_GroupCollection_User and the User role at its far end.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollection_User", "User")>
    Public Property User As User
        Get

            ' The relationship name and role strings must match the association named in the
            ' attribute above; the relationship manager resolves them at run time, not at compile
            ' time. The getter returns the related User, or Nothing when the reference holds none.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupCollection_User", "User").Value
        End Get
        Set

            ' Assigning a User sets the shared EntityReference, so the link is recorded on both
            ' ends; assigning Nothing removes the current link.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupCollection_User", "User").Value = value
        End Set
    End Property

    ''' <summary>
    ''' BrowsableAttribute(False) hides the raw EntityReference from property grids. This reference
    ''' is the handle for Load, EntityKey and similar members that the User property does not
    ''' expose.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property UserReference As EntityReference(Of User)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupCollection_User", "User")
        End Get
        Set
            ' A Nothing assignment is ignored and the current reference is kept. A non-Nothing one
            ' is handed to InitializeRelatedReference, which is the path a data contract
            ' deserializer takes when it rebuilds this member.
            If (value Is Nothing) = False Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupCollection_User", "User", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' One GroupCollection can own many GroupCollectionGroup rows; each row's GroupCollection
    ''' property is the opposite end of the same FK_GroupCollectionGroup_GroupCollection
    ''' association.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollectionGroup_GroupCollection", "GroupCollectionGroup")>
    Public Property GroupCollectionGroup As EntityCollection(Of GroupCollectionGroup)
        Get
            ' The getter returns the manager's collection for this association rather than a
            ' field. Adding row r here therefore makes r.GroupCollection return this object, and
            ' setting r.GroupCollection to this object puts r into this collection.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupCollectionGroup)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_GroupCollection", "GroupCollectionGroup")
        End Get
        Set
            ' This follows the same rule as UserReference: Nothing is skipped, and a supplied
            ' collection is installed through InitializeRelatedCollection instead of being stored
            ' in a field.
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupCollectionGroup)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_GroupCollection", "GroupCollectionGroup", value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollection_UserGroup", "UserGroup")>
    Public Property UserGroup As UserGroup
        Get
            ' UserGroup works like User but over FK_GroupCollection_UserGroup: reading returns the
            ' related UserGroup or Nothing, and writing Nothing drops the link.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupCollection_UserGroup", "UserGroup").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupCollection_UserGroup", "UserGroup").Value = value
        End Set
    End Property

    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property UserGroupReference As EntityReference(Of UserGroup)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupCollection_UserGroup", "UserGroup")
        End Get
        Set
            ' Only a non-Nothing reference is passed on; assigning Nothing keeps the existing
            ' UserGroup reference.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupCollection_UserGroup", "UserGroup", value)
            End If
        End Set
    End Property

#End Region

End Class
