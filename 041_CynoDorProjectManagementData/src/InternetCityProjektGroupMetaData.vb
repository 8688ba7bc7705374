' Stores one required key/value text pair that belongs to both a group and a project, as an entity
' with a Guid key. The Key and Value setters reject Nothing, so the factory must be given both
' strings. Both links go through RelationshipManager references. The project link uses the same
' relationship name as the group metadata collection on InternetCityProjekt, so EF keeps the two
' sides in step.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="InternetCityProjektGroupMetaData")>
<DataContract(IsReference:=True)>
Public Class InternetCityProjektGroupMetaData
    Inherits EntityObject

    #Region "Factorymethode"
    ''' <summary>
    ''' Erstellen eines neuen InternetCityProjektGroupMetaData-Objekts.
    ''' </summary>
    ''' <param name="internetCityProjektGroupMetaDataID">Anfänglicher Wert der Eigenschaft "InternetCityProjektGroupMetaDataID".</param>
    ''' <param name="key">Anfänglicher Wert der Eigenschaft "Key".</param>
    ''' <param name="value">Anfänglicher Wert der Eigenschaft "Value".</param>
    Public Shared Function CreateInternetCityProjektGroupMetaData(internetCityProjektGroupMetaDataID As Global.System.Guid, key As String, value As String) As InternetCityProjektGroupMetaData
        ' The order of assignment only matters when a call fails. With key "Color" and value
        ' Nothing, the ID and Key setters succeed and then the Value setter throws, so the partly
        ' filled object is never returned.
        Dim newGroupMetaData As InternetCityProjektGroupMetaData = New InternetCityProjektGroupMetaData()
        newGroupMetaData.InternetCityProjektGroupMetaDataID = internetCityProjektGroupMetaDataID
        newGroupMetaData.Key = key
        newGroupMetaData.Value = value
        Return newGroupMetaData
    End Function
    #End Region
    #Region "Einfache Eigenschaften"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektGroupMetaDataID() As Guid
        Get
            Return Me._InternetCityProjektGroupMetaDataID
        End Get
        Set(ByVal value As Guid)
            ' The key is reported only when it actually changes. Reassigning the same Guid to an
            ' attached entity therefore never reaches EF's refusal of key edits.
            If Me._InternetCityProjektGroupMetaDataID <> value Then
                Me.ReportPropertyChanging("InternetCityProjektGroupMetaDataID")
                Me._InternetCityProjektGroupMetaDataID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("InternetCityProjektGroupMetaDataID")
            End If
        End Set
    End Property
    Private _InternetCityProjektGroupMetaDataID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key() As String
        Get
            Return Me._Key
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Key")
            ' The False argument makes SetValidValue throw a constraint exception for Nothing.
            ' ReportPropertyChanging has already run by then, ReportPropertyChanged does not run,
            ' and the field keeps its old value.
            Me._Key = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Key")
        End Set
    End Property
    Private _Key As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Value() As String
        Get
            Return Me._Value
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Value")
            ' Value follows the same required rule as Key. Nothing is rejected, but any other
            ' string is stored without further checks.
            Me._Value = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Value")
        End Set
    End Property
    Private _Value As String

    #End Region
    #Region "Zuordnungseigenschaften"

    ''' <summary>
    ''' The getter returns the EntityReference's Value, which is Nothing while the reference holds
    ''' no Group. Assigning a Group replaces the link, and assigning Nothing removes it; neither
    ''' assignment touches a field of this class.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektGroupMetaData_Group", "Group")>
    Public Property Group() As Group
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_Group", "Group").Value
        End Get
        Set(ByVal value As Group)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_Group", "Group").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This property exposes the EntityReference itself, which gives access to loading and to the
    ''' related key that the plain Group property cannot provide. It is hidden from property grids,
    ''' but it is still serialized as a DataMember.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupReference() As EntityReference(Of Group)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_Group", "Group")
        End Get
        Set(ByVal value As EntityReference(Of Group))
            ' A non-null reference is adopted through InitializeRelatedReference, as when a
            ' serializer restores it. Nothing is ignored, so the existing reference stays.
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_Group", "Group", value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjekt")>
    Public Property InternetCityProjekt() As InternetCityProjekt
        Get
            ' This uses the same relationship name as
            ' InternetCityProjekt.InternetCityProjektGroupMetaData. Setting a project here
            ' therefore adds this item to that project's collection, and setting Nothing removes
            ' it.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjekt").Value
        End Get
        Set(ByVal value As InternetCityProjekt)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjekt").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This exposes the raw reference to the project, with the same hidden, serialized and
    ''' null-ignoring behaviour as GroupReference.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektReference() As EntityReference(Of InternetCityProjekt)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjekt")
        End Get
        Set(ByVal value As EntityReference(Of InternetCityProjekt))
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjekt", value)
            End If
        End Set
    End Property

    #End Region

End Class
