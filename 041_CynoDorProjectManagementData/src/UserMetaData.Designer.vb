Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses


<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="UserMetaData")>  _
<Serializable(),  _
 DataContractAttribute([IsReference]:=true)>  _
Public Class UserMetaData
    Inherits EntityObject
    
    '''<summary>
    '''There are no comments for UserMetaDataID in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserMetaDataID() As Guid
        Get
            Return Me._UserMetaDataID
        End Get
        Set
            If (Me._UserMetaDataID <> value) Then
                Me.ReportPropertyChanging("UserMetaDataID")
                Me._UserMetaDataID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserMetaDataID")
            End If
        End Set
    End Property
    Private _UserMetaDataID As Guid
    
    '''<summary>
    '''There are no comments for Category in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property Category() As String
        Get
            Return Me._Category
        End Get
        Set
            Me.ReportPropertyChanging("Category")
            Me._Category = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("Category")
        End Set
    End Property
    Private _Category As String
    
    '''<summary>
    '''There are no comments for Key in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property [Key]() As String
        Get
            Return Me._Key
        End Get
        Set
            Me.ReportPropertyChanging("Key")
            Me._Key = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Key")
        End Set
    End Property
    Private _Key As String
    
    '''<summary>
    '''There are no comments for Value in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Value() As String
        Get
            Return Me._Value
        End Get
        Set
            Me.ReportPropertyChanging("Value")
            Me._Value = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Value")
        End Set
    End Property
    Private _Value As String
    
    '''<summary>
    '''There are no comments for Description in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set
            Me.ReportPropertyChanging("Description")
            Me._Description = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String
    
    '''<summary>
    '''There are no comments for User in the schema.
    '''</summary>
    <XmlIgnore(),  _
     SoapIgnore(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserMetaData_User", "User")>  _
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
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserMetaData_User", "User")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserMetaData_User", "User", value)
            End If
        End Set
    End Property
    
    '''<summary>
    '''Create a new UserMetaData object.
    '''</summary>
    '''<param name="userMetaDataID">Initial value of the UserMetaDataID property.</param>
    '''<param name="key">Initial value of the Key property.</param>
    '''<param name="value">Initial value of the Value property.</param>
    Public Shared Function CreateUserMetaData(userMetaDataID As Guid, key As String, value As String) As UserMetaData
        Dim newUserMetaData As UserMetaData = New UserMetaData()
        newUserMetaData.UserMetaDataID = userMetaDataID
        newUserMetaData.Key = key
        newUserMetaData.Value = value
        Return newUserMetaData
    End Function
End Class
