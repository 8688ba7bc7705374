Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses


<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="View_Group_User")>  _
<Serializable(),  _
 DataContractAttribute([IsReference]:=true)>  _
Public Class View_Group_User
    Inherits EntityObject
    
    '''<summary>
    '''There are no comments for UserID in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserID() As Guid
        Get
            Return Me._UserID
        End Get
        Set
            If (Me._UserID <> value) Then
                Me.ReportPropertyChanging("UserID")
                Me._UserID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserID")
            End If
        End Set
    End Property
    Private _UserID As Guid
    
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
    '''There are no comments for Password in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set
            If (Me._Password <> value) Then
                Me.ReportPropertyChanging("Password")
                Me._Password = StructuralObject.SetValidValue(value, false)
                Me.ReportPropertyChanged("Password")
            End If
        End Set
    End Property
    Private _Password As String
    
    '''<summary>
    '''There are no comments for Admin in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Admin() As Boolean
        Get
            Return Me._Admin
        End Get
        Set
            If (Me._Admin <> value) Then
                Me.ReportPropertyChanging("Admin")
                Me._Admin = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("Admin")
            End If
        End Set
    End Property
    Private _Admin As Boolean
    
    '''<summary>
    '''There are no comments for Project in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Project() As Boolean
        Get
            Return Me._Project
        End Get
        Set
            If (Me._Project <> value) Then
                Me.ReportPropertyChanging("Project")
                Me._Project = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("Project")
            End If
        End Set
    End Property
    Private _Project As Boolean
    
    '''<summary>
    '''There are no comments for City in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property City() As Boolean
        Get
            Return Me._City
        End Get
        Set
            If (Me._City <> value) Then
                Me.ReportPropertyChanging("City")
                Me._City = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("City")
            End If
        End Set
    End Property
    Private _City As Boolean
    
    '''<summary>
    '''There are no comments for InternetCity in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property InternetCity() As Boolean
        Get
            Return Me._InternetCity
        End Get
        Set
            If (Me._InternetCity <> value) Then
                Me.ReportPropertyChanging("InternetCity")
                Me._InternetCity = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("InternetCity")
            End If
        End Set
    End Property
    Private _InternetCity As Boolean
    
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
    '''There are no comments for AddressColumn1 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn1() As String
        Get
            Return Me._AddressColumn1
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn1")
            Me._AddressColumn1 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn1")
        End Set
    End Property
    Private _AddressColumn1 As String
    
    '''<summary>
    '''There are no comments for AddressColumn2 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn2() As String
        Get
            Return Me._AddressColumn2
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn2")
            Me._AddressColumn2 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn2")
        End Set
    End Property
    Private _AddressColumn2 As String
    
    '''<summary>
    '''There are no comments for AddressColumn3 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn3() As String
        Get
            Return Me._AddressColumn3
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn3")
            Me._AddressColumn3 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn3")
        End Set
    End Property
    Private _AddressColumn3 As String
    
    '''<summary>
    '''There are no comments for AddressColumn4 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn4() As String
        Get
            Return Me._AddressColumn4
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn4")
            Me._AddressColumn4 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn4")
        End Set
    End Property
    Private _AddressColumn4 As String
    
    '''<summary>
    '''There are no comments for AddressColumn5 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn5() As String
        Get
            Return Me._AddressColumn5
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn5")
            Me._AddressColumn5 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn5")
        End Set
    End Property
    Private _AddressColumn5 As String
    
    '''<summary>
    '''There are no comments for AddressColumn6 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn6() As String
        Get
            Return Me._AddressColumn6
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn6")
            Me._AddressColumn6 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn6")
        End Set
    End Property
    Private _AddressColumn6 As String
    
    '''<summary>
    '''There are no comments for AddressColumn7 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn7() As String
        Get
            Return Me._AddressColumn7
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn7")
            Me._AddressColumn7 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn7")
        End Set
    End Property
    Private _AddressColumn7 As String
    
    '''<summary>
    '''There are no comments for AddressColumn8 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn8() As String
        Get
            Return Me._AddressColumn8
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn8")
            Me._AddressColumn8 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn8")
        End Set
    End Property
    Private _AddressColumn8 As String
    
    '''<summary>
    '''There are no comments for AddressColumn9 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn9() As String
        Get
            Return Me._AddressColumn9
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn9")
            Me._AddressColumn9 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn9")
        End Set
    End Property
    Private _AddressColumn9 As String
    
    '''<summary>
    '''There are no comments for AddressColumn10 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn10() As String
        Get
            Return Me._AddressColumn10
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn10")
            Me._AddressColumn10 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn10")
        End Set
    End Property
    Private _AddressColumn10 As String
    
    '''<summary>
    '''There are no comments for AddressColumn11 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn11() As String
        Get
            Return Me._AddressColumn11
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn11")
            Me._AddressColumn11 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn11")
        End Set
    End Property
    Private _AddressColumn11 As String
    
    '''<summary>
    '''There are no comments for AddressColumn12 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn12() As String
        Get
            Return Me._AddressColumn12
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn12")
            Me._AddressColumn12 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn12")
        End Set
    End Property
    Private _AddressColumn12 As String
    
    '''<summary>
    '''There are no comments for AddressColumn13 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn13() As String
        Get
            Return Me._AddressColumn13
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn13")
            Me._AddressColumn13 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn13")
        End Set
    End Property
    Private _AddressColumn13 As String
    
    '''<summary>
    '''There are no comments for AddressColumn14 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn14() As String
        Get
            Return Me._AddressColumn14
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn14")
            Me._AddressColumn14 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn14")
        End Set
    End Property
    Private _AddressColumn14 As String
    
    '''<summary>
    '''There are no comments for AddressColumn15 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn15() As String
        Get
            Return Me._AddressColumn15
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn15")
            Me._AddressColumn15 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn15")
        End Set
    End Property
    Private _AddressColumn15 As String
    
    '''<summary>
    '''There are no comments for AddressColumn16 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn16() As String
        Get
            Return Me._AddressColumn16
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn16")
            Me._AddressColumn16 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn16")
        End Set
    End Property
    Private _AddressColumn16 As String
    
    '''<summary>
    '''There are no comments for AddressColumn17 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn17() As String
        Get
            Return Me._AddressColumn17
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn17")
            Me._AddressColumn17 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn17")
        End Set
    End Property
    Private _AddressColumn17 As String
    
    '''<summary>
    '''There are no comments for AddressColumn18 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn18() As String
        Get
            Return Me._AddressColumn18
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn18")
            Me._AddressColumn18 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn18")
        End Set
    End Property
    Private _AddressColumn18 As String
    
    '''<summary>
    '''There are no comments for AddressColumn19 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn19() As String
        Get
            Return Me._AddressColumn19
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn19")
            Me._AddressColumn19 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn19")
        End Set
    End Property
    Private _AddressColumn19 As String
    
    '''<summary>
    '''There are no comments for AddressColumn20 in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property AddressColumn20() As String
        Get
            Return Me._AddressColumn20
        End Get
        Set
            Me.ReportPropertyChanging("AddressColumn20")
            Me._AddressColumn20 = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("AddressColumn20")
        End Set
    End Property
    Private _AddressColumn20 As String
    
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
    '''There are no comments for CreatedBy in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property CreatedBy() As String
        Get
            Return Me._CreatedBy
        End Get
        Set
            Me.ReportPropertyChanging("CreatedBy")
            Me._CreatedBy = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As String
    
    '''<summary>
    '''There are no comments for CreatedDate in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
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
    Private _CreatedDate As Nullable(Of DateTime)
    
    '''<summary>
    '''There are no comments for ChangedBy in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property ChangedBy() As String
        Get
            Return Me._ChangedBy
        End Get
        Set
            Me.ReportPropertyChanging("ChangedBy")
            Me._ChangedBy = StructuralObject.SetValidValue(value, true)
            Me.ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As String
    
    '''<summary>
    '''There are no comments for ChangedDate in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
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
    Private _ChangedDate As Nullable(Of DateTime)
    
    '''<summary>
    '''Create a new View_Group_User object.
    '''</summary>
    '''<param name="userID">Initial value of the UserID property.</param>
    '''<param name="name">Initial value of the Name property.</param>
    '''<param name="password">Initial value of the Password property.</param>
    '''<param name="admin">Initial value of the Admin property.</param>
    '''<param name="project">Initial value of the Project property.</param>
    '''<param name="city">Initial value of the City property.</param>
    '''<param name="internetCity">Initial value of the InternetCity property.</param>
    '''<param name="groupID">Initial value of the GroupID property.</param>
    Public Shared Function CreateView_Group_User(userID As Guid, name As String, password As String, admin As Boolean, project As Boolean, city As Boolean, internetCity As Boolean, groupID As Guid) As View_Group_User
        Dim newViewGroupUser As View_Group_User = New View_Group_User()
        newViewGroupUser.UserID = userID
        newViewGroupUser.Name = name
        newViewGroupUser.Password = password
        newViewGroupUser.Admin = admin
        newViewGroupUser.Project = project
        newViewGroupUser.City = city
        newViewGroupUser.InternetCity = internetCity
        newViewGroupUser.GroupID = groupID
        Return newViewGroupUser
    End Function
End Class
