' Stores one required key/value text pair for a single InternetCityProjekt, as an entity with a
' Guid key. Key and Value reject Nothing through their setters, so the factory must be given both.
' The project link is reached through the RelationshipManager under the same relationship name as
' the metadata collection on InternetCityProjekt.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="InternetCityProjektMetaData")>
<DataContract(IsReference:=True)>
Public Class InternetCityProjektMetaData
    Inherits EntityObject

    #Region "Factorymethode"
    ''' <summary>
    ''' Erstellen eines neuen InternetCityProjektMetaData-Objekts.
    ''' </summary>
    ''' <param name="internetCityProjektMetaDataID">Anfänglicher Wert der Eigenschaft "InternetCityProjektMetaDataID".</param>
    ''' <param name="key">Anfänglicher Wert der Eigenschaft "Key".</param>
    ''' <param name="value">Anfänglicher Wert der Eigenschaft "Value".</param>
    Public Shared Function CreateInternetCityProjektMetaData(internetCityProjektMetaDataID As Global.System.Guid, key As String, value As String) As InternetCityProjektMetaData
        ' The key is assigned first, then Key and Value. With key "Mode" and value Nothing, the
        ' call throws at the Value setter and no object is returned.
        Dim newMetaData As InternetCityProjektMetaData = New InternetCityProjektMetaData()
        newMetaData.InternetCityProjektMetaDataID = internetCityProjektMetaDataID
        newMetaData.Key = key
        newMetaData.Value = value
        Return newMetaData
    End Function
    #End Region
    #Region "Einfache Eigenschaften"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektMetaDataID() As Guid
        Get
            Return Me._InternetCityProjektMetaDataID
        End Get
        Set(ByVal value As Guid)
            ' Reassigning the same Guid returns without reporting, so it never triggers EF's
            ' refusal to edit the key of a tracked entity.
            If Me._InternetCityProjektMetaDataID <> value Then
                Me.ReportPropertyChanging("InternetCityProjektMetaDataID")
                Me._InternetCityProjektMetaDataID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("InternetCityProjektMetaDataID")
            End If
        End Set
    End Property
    Private _InternetCityProjektMetaDataID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key() As String
        Get
            Return Me._Key
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Key")
            ' False makes SetValidValue reject Nothing with a constraint exception. When that
            ' happens, the old Key stays and no changed report follows the changing report.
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
            ' Value is required in the same way as Key; any string other than Nothing is stored as
            ' given.
            Me._Value = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Value")
        End Set
    End Property
    Private _Value As String

    #End Region
    #Region "Zuordnungseigenschaften"

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjekt")>
    Public Property InternetCityProjekt() As InternetCityProjekt
        Get
            ' The getter reads the reference's Value, which is Nothing while no project is
            ' related. Because the relationship name matches
            ' InternetCityProjekt.InternetCityProjektMetaData, setting a project adds this item to
            ' that project's collection, and setting Nothing removes it.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjekt").Value
        End Get
        Set(ByVal value As InternetCityProjekt)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjekt").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This exposes the EntityReference for loading and key access; it is hidden from property
    ''' grids but kept as a DataMember.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektReference() As EntityReference(Of InternetCityProjekt)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjekt")
        End Get
        Set(ByVal value As EntityReference(Of InternetCityProjekt))
            ' Only a non-null reference is adopted, for example one restored by a serializer;
            ' assigning Nothing leaves the current reference untouched.
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjekt", value)
            End If
        End Set
    End Property

    #End Region

End Class
