Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses


<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="View_Group_UserGroup")>  _
<Serializable(),  _
 DataContractAttribute([IsReference]:=true)>  _
Public Class View_Group_UserGroup
    Inherits EntityObject
    
    '''<summary>
    '''There are no comments for UserGroupID in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserGroupID() As Guid
        Get
            Return Me._UserGroupID
        End Get
        Set
            If (Me._UserGroupID <> value) Then
                Me.ReportPropertyChanging("UserGroupID")
                Me._UserGroupID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserGroupID")
            End If
        End Set
    End Property
    Private _UserGroupID As Guid
    
    '''<summary>
    '''There are no comments for Name in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            If (Me._Name <> value) Then
                Me.ReportPropertyChanging("Name")
                Me._Name = StructuralObject.SetValidValue(value, false)
                Me.ReportPropertyChanged("Name")
            End If
        End Set
    End Property
    Private _Name As String
    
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
    '''There are no comments for GroupID in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property GroupID() As Guid
        Get
            Return Me._GroupID
        End Get
        Set
            If (Me._GroupID <> value) Then
                Me.ReportPropertyChanging("GroupID")
                Me._GroupID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("GroupID")
            End If
        End Set
    End Property
    Private _GroupID As Guid
    
    '''<summary>
    '''Create a new View_Group_UserGroup object.
    '''</summary>
    '''<param name="userGroupID">Initial value of the UserGroupID property.</param>
    '''<param name="name">Initial value of the Name property.</param>
    '''<param name="groupID">Initial value of the GroupID property.</param>
    Public Shared Function CreateView_Group_UserGroup(userGroupID As Guid, name As String, groupID As Guid) As View_Group_UserGroup
        Dim newViewGroupUserGroup As View_Group_UserGroup = New View_Group_UserGroup()
        newViewGroupUserGroup.UserGroupID = userGroupID
        newViewGroupUserGroup.Name = name
        newViewGroupUserGroup.GroupID = groupID
        Return newViewGroupUserGroup
    End Function
End Class
