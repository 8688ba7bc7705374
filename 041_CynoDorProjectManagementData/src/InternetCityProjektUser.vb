' Links one User to one InternetCityProjekt and gives the link an integer status; the link is its
' own entity with a Guid key. The status is required but no range is checked, so any Integer is
' stored. Both links are RelationshipManager references, each with a plain property for the
' related entity and a Reference property for the EntityReference itself. The project link shares
' its relationship name with the user collection on InternetCityProjekt, so EF updates both sides
' together.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="InternetCityProjektUser")>
<DataContract(IsReference:=True)>
Public Class InternetCityProjektUser
    Inherits EntityObject

    #Region "Factorymethode"
    ''' <summary>
    ''' Erstellen eines neuen InternetCityProjektUser-Objekts.
    ''' </summary>
    ''' <param name="internetCityProjektUserID">Anfänglicher Wert der Eigenschaft "InternetCityProjektUserID".</param>
    ''' <param name="userStatus">Anfänglicher Wert der Eigenschaft "UserStatus".</param>
    Public Shared Function CreateInternetCityProjektUser(internetCityProjektUserID As Global.System.Guid, userStatus As Integer) As InternetCityProjektUser
        ' Only the key and status are set here; both the project and the user start unlinked until
        ' a caller assigns them.
        Dim newProjektUser As InternetCityProjektUser = New InternetCityProjektUser()
        newProjektUser.InternetCityProjektUserID = internetCityProjektUserID
        newProjektUser.UserStatus = userStatus
        Return newProjektUser
    End Function
    #End Region
    #Region "Einfache Eigenschaften"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektUserID() As Guid
        Get
            Return Me._InternetCityProjektUserID
        End Get
        Set(ByVal value As Guid)
            ' A key change is reported only when the Guid differs, so reassigning the current key
            ' never reaches EF's rule against editing the key of a tracked entity.
            If Me._InternetCityProjektUserID <> value Then
                Me.ReportPropertyChanging("InternetCityProjektUserID")
                Me._InternetCityProjektUserID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("InternetCityProjektUserID")
            End If
        End Set
    End Property
    Private _InternetCityProjektUserID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property UserStatus() As Integer
        Get
            Return Me._UserStatus
        End Get
        Set(ByVal value As Integer)
            ' Every assignment is reported, even one that repeats the current number.
            ' SetValidValue accepts any Integer, so no status value is rejected here.
            Me.ReportPropertyChanging("UserStatus")
            Me._UserStatus = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("UserStatus")
        End Set
    End Property
    Private _UserStatus As Integer

    #End Region
    #Region "Zuordnungseigenschaften"

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjekt")>
    Public Property InternetCityProjekt() As InternetCityProjekt
        Get
            ' Reads Value of the project reference, which is Nothing while no project is related.
            ' Because the relationship name matches InternetCityProjekt.InternetCityProjektUser,
            ' assigning a project adds this link to its collection, and assigning Nothing removes
            ' it.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjekt").Value
        End Get
        Set(ByVal value As InternetCityProjekt)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjekt").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This exposes the EntityReference to the project for loading and key access. A non-null value
    ''' is adopted on set, and Nothing is ignored.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektReference() As EntityReference(Of InternetCityProjekt)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjekt")
        End Get
        Set(ByVal value As EntityReference(Of InternetCityProjekt))
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjekt", value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUser_User", "User")>
    Public Property User() As User
        Get
            ' Reads or replaces the related User through its own relationship name. Assigning
            ' Nothing removes the user from this link without deleting the link entity.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_User", "User").Value
        End Get
        Set(ByVal value As User)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_User", "User").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This exposes the raw EntityReference to the User; it is hidden from property grids but
    ''' serialized as a DataMember.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property UserReference() As EntityReference(Of User)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_User", "User")
        End Get
        Set(ByVal value As EntityReference(Of User))
            ' Only a non-null reference is adopted through InitializeRelatedReference; assigning
            ' Nothing leaves the existing reference in place.
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_User", "User", value)
            End If
        End Set
    End Property

    #End Region

End Class
