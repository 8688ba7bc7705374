Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses


<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="UserUserGroup")>  _
<Serializable(),  _
 DataContractAttribute([IsReference]:=true)>  _
Public Class UserUserGroup
    Inherits EntityObject
    
    '''<summary>
    '''There are no comments for UserUserGroupID in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserUserGroupID() As Guid
        Get
            Return Me._UserUserGroupID
        End Get
        Set
            If (Me._UserUserGroupID <> value) Then
                Me.ReportPropertyChanging("UserUserGroupID")
                Me._UserUserGroupID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserUserGroupID")
            End If
        End Set
    End Property
    Private _UserUserGroupID As Guid
    
    '''<summary>
    '''There are no comments for User in the schema.
    '''</summary>
    <XmlIgnore(),  _
     SoapIgnore(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserUserGroup_User", "User")>  _
    Public Property User() As User
        Get
            Return Me.UserReference.Value
        End Get
        Set
            Me.UserReference.Value = value
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for User in the schema.
    '''</summary>
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property UserReference() As EntityReference(Of User)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserUserGroup_User", "User")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserUserGroup_User", "User", value)
            End If
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for UserGroup in the schema.
    '''</summary>
    <XmlIgnore(),  _
     SoapIgnore(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserUserGroup_UserGroup", "UserGroup")>  _
    Public Property UserGroup() As UserGroup
        Get
            Return Me.UserGroupReference.Value
        End Get
        Set
            Me.UserGroupReference.Value = value
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for UserGroup in the schema.
    '''</summary>
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property UserGroupReference() As EntityReference(Of UserGroup)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_UserUserGroup_UserGroup", "UserGroup")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_UserUserGroup_UserGroup", "UserGroup", value)
            End If
        End Set
    End Property
    
    '''<summary>
    '''Create a new UserUserGroup object.
    '''</summary>
    '''<param name="userUserGroupID">Initial value of the UserUserGroupID property.</param>
    Public Shared Function CreateUserUserGroup(userUserGroupID As Guid) As UserUserGroup
        Dim newUserUserGroup As UserUserGroup = New UserUserGroup()
        newUserUserGroup.UserUserGroupID = userUserGroupID
        Return newUserUserGroup
    End Function
End Class
