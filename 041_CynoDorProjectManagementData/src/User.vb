Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' The namespace and type name must match the conceptual model, because Entity Framework pairs
''' this class with the model by them. The relationship strings below carry the same namespace.
''' IsReference:=True on the data contract writes each object once and refers to it afterwards.
''' This keeps a related row that points back to this user from looping during serialization.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="User")>
<Serializable>
<DataContractAttribute(IsReference:=True)>
Public Class User
    Inherits Global.System.Data.Entity.Core.Objects.DataClasses.EntityObject

    Default Public Property Item(propertyName As String) As Object
        Get
            ' The address columns can be reached by a built name. For example,
            ' Me("AddressColumn" & 3) reads AddressColumn3. With 0 or 21 the name matches no
            ' property and the lookup below fails.
            Dim myType As Type = GetType(User)
            Dim myPropInfo As System.Reflection.PropertyInfo
            ' Names are looked up on User itself, not on the runtime type of Me, so properties
            ' declared only in a subclass cannot be reached through this indexer.
            myPropInfo = myType.GetProperty(propertyName)
            ' An unknown or misspelled name makes GetProperty return Nothing, so this call
            ' throws NullReferenceException instead of returning Nothing. Matching is
            ' case-sensitive: "name" finds nothing, while "Name" finds the property.
            Return myPropInfo.GetValue(Me, Nothing)
        End Get
        Set(value As Object)
            ' Writing a navigation property by name with Nothing has no effect, because those
            ' setters skip Nothing.
            Dim myType As Type = GetType(User)
            Dim myPropInfo As System.Reflection.PropertyInfo
            myPropInfo = myType.GetProperty(propertyName)
            ' SetValue goes through the public setter, so change reporting and the null checks
            ' of SetValidValue still apply. A value of the wrong type throws rather than being
            ' converted; for example, a String passed for Admin fails here.
            myPropInfo.SetValue(Me, value, Nothing)
        End Set
    End Property
#Region "Factorymethode"
    ''' <summary>
    ''' Erstellen Sie ein neues Objekt vom Type "User".
    ''' </summary>
    Public Shared Function CreateUser(userID As Guid, name As String, password As String, admin As Boolean, project As Boolean, city As Boolean, internetCity As Boolean) As User
        ' Only the columns declared non-nullable are set here. Description, the address
        ' columns and the audit fields start as Nothing, and every relationship collection
        ' starts empty.
        Dim newUser As New User()
        ' The key comes from the caller; the factory does not generate one.
        newUser.UserID = userID
        ' A Nothing name or password throws here, so the factory cannot build a User that
        ' would break the NOT NULL columns.
        newUser.Name = name
        newUser.Password = password
        newUser.Admin = admin
        newUser.Project = project
        newUser.City = city
        newUser.InternetCity = internetCity
        Return newUser
    End Function

#End Region
#Region "Primitive-Eigenschaften"
    ''' <summary>
    ''' The key is part of the data contract, so a serialized copy keeps the UserID by which it
    ''' can be matched to its database row again.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    Public Property UserID() As Guid
        Get
            Return Me._UserID
        End Get
        Set(value As Guid)
            ' UserID is the entity key, and this is the only setter that skips an unchanged
            ' value. Assigning the same Guid again therefore reports nothing to Entity
            ' Framework, which does not accept a key change for an entity it already tracks.
            If (Me._UserID <> value) Then
                ' Changing is reported before the field is assigned and Changed after it, so
                ' the change tracker reads the old value first. Swapping the two calls would
                ' record the new value as the original.
                Me.ReportPropertyChanging("UserID")
                Me._UserID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserID")
            End If
        End Set
    End Property
    Private _UserID As Guid
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "Name" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(value As String)
            ' Unlike UserID, this setter reports a change even when the same string is
            ' assigned again. A property can therefore be marked modified without holding a
            ' different value, and the same holds for every setter below.
            Me.ReportPropertyChanging("Name")
            ' False means Nothing is rejected: assigning Nothing throws ConstraintException,
            ' matching IsNullable:=False in the attribute above. An empty string is accepted.
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "Password" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("Password")
            ' The same rule as for Name applies: Nothing throws. The string is stored exactly
            ' as passed, with no transformation in this class.
            Me._Password = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Password")
        End Set
    End Property
    Private _Password As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "Admin" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    Public Property Admin() As Boolean
        Get
            Return Me._Admin
        End Get
        Set(value As Boolean)
            Me.ReportPropertyChanging("Admin")
            ' Boolean columns cannot hold Nothing, so a User made with New reads False here
            ' until it is set.
            Me._Admin = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Admin")
        End Set
    End Property
    Private _Admin As Boolean
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "Project" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    Public Property Project() As Boolean
        Get
            Return Me._Project
        End Get
        Set(value As Boolean)
            Me.ReportPropertyChanging("Project")
            Me._Project = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Project")
        End Set
    End Property
    Private _Project As Boolean
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "City" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    Public Property City() As Boolean
        Get
            Return Me._City
        End Get
        Set(value As Boolean)
            Me.ReportPropertyChanging("City")
            Me._City = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("City")
        End Set
    End Property
    Private _City As Boolean
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "InternetCity" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    Public Property InternetCity() As Boolean
        Get
            Return Me._InternetCity
        End Get
        Set(value As Boolean)
            Me.ReportPropertyChanging("InternetCity")
            Me._InternetCity = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("InternetCity")
        End Set
    End Property
    Private _InternetCity As Boolean
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "Description" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("Description")
            ' True allows Nothing, which is stored as NULL. The same rule applies to all
            ' twenty address columns and to the audit fields below.
            Me._Description = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn1" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn1() As String
        Get
            Return Me._AddressColumn1
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn1")
            ' The twenty AddressColumn properties differ only in their number. That is what
            ' lets the indexer reach them as "AddressColumn" & n for n from 1 to 20.
            Me._AddressColumn1 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn1")
        End Set
    End Property
    Private _AddressColumn1 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn2" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn2() As String
        Get
            Return Me._AddressColumn2
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn2")
            Me._AddressColumn2 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn2")
        End Set
    End Property
    Private _AddressColumn2 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn3" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn3() As String
        Get
            Return Me._AddressColumn3
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn3")
            Me._AddressColumn3 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn3")
        End Set
    End Property
    Private _AddressColumn3 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn4" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn4() As String
        Get
            Return Me._AddressColumn4
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn4")
            Me._AddressColumn4 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn4")
        End Set
    End Property
    Private _AddressColumn4 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn5" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn5() As String
        Get
            Return Me._AddressColumn5
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn5")
            Me._AddressColumn5 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn5")
        End Set
    End Property
    Private _AddressColumn5 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn6" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn6() As String
        Get
            Return Me._AddressColumn6
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn6")
            Me._AddressColumn6 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn6")
        End Set
    End Property
    Private _AddressColumn6 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn7" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn7() As String
        Get
            Return Me._AddressColumn7
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn7")
            Me._AddressColumn7 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn7")
        End Set
    End Property
    Private _AddressColumn7 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn8" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn8() As String
        Get
            Return Me._AddressColumn8
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn8")
            Me._AddressColumn8 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn8")
        End Set
    End Property
    Private _AddressColumn8 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn9" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn9() As String
        Get
            Return Me._AddressColumn9
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn9")
            Me._AddressColumn9 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn9")
        End Set
    End Property
    Private _AddressColumn9 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn10" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn10() As String
        Get
            Return Me._AddressColumn10
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn10")
            Me._AddressColumn10 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn10")
        End Set
    End Property
    Private _AddressColumn10 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn11" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn11() As String
        Get
            Return Me._AddressColumn11
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn11")
            Me._AddressColumn11 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn11")
        End Set
    End Property
    Private _AddressColumn11 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn12" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn12() As String
        Get
            Return Me._AddressColumn12
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn12")
            Me._AddressColumn12 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn12")
        End Set
    End Property
    Private _AddressColumn12 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn13" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn13() As String
        Get
            Return Me._AddressColumn13
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn13")
            Me._AddressColumn13 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn13")
        End Set
    End Property
    Private _AddressColumn13 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn14" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn14() As String
        Get
            Return Me._AddressColumn14
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn14")
            Me._AddressColumn14 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn14")
        End Set
    End Property
    Private _AddressColumn14 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn15" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn15() As String
        Get
            Return Me._AddressColumn15
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn15")
            Me._AddressColumn15 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn15")
        End Set
    End Property
    Private _AddressColumn15 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn16" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn16() As String
        Get
            Return Me._AddressColumn16
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn16")
            Me._AddressColumn16 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn16")
        End Set
    End Property
    Private _AddressColumn16 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn17" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn17() As String
        Get
            Return Me._AddressColumn17
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn17")
            Me._AddressColumn17 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn17")
        End Set
    End Property
    Private _AddressColumn17 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn18" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn18() As String
        Get
            Return Me._AddressColumn18
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn18")
            Me._AddressColumn18 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn18")
        End Set
    End Property
    Private _AddressColumn18 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn19" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn19() As String
        Get
            Return Me._AddressColumn19
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn19")
            Me._AddressColumn19 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn19")
        End Set
    End Property
    Private _AddressColumn19 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "AddressColumn20" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property AddressColumn20() As String
        Get
            Return Me._AddressColumn20
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("AddressColumn20")
            Me._AddressColumn20 = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("AddressColumn20")
        End Set
    End Property
    Private _AddressColumn20 As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "CreatedBy" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property CreatedBy() As String
        Get
            Return Me._CreatedBy
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("CreatedBy")
            ' This class never fills in CreatedBy, CreatedDate, ChangedBy or ChangedDate on
            ' its own, so whatever code saves a user has to set them.
            Me._CreatedBy = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "CreatedDate" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property CreatedDate() As Global.System.Nullable(Of Date)
        Get
            Return Me._CreatedDate
        End Get
        Set(value As Global.System.Nullable(Of Date))
            Me.ReportPropertyChanging("CreatedDate")
            ' Nothing means no date has been recorded.
            Me._CreatedDate = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("CreatedDate")
        End Set
    End Property
    Private _CreatedDate As Global.System.Nullable(Of Date)
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "ChangedBy" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property ChangedBy() As String
        Get
            Return Me._ChangedBy
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("ChangedBy")
            Me._ChangedBy = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As String
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "ChangedDate" des Entitätstyps "User" vor.
    ''' </summary>
    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    Public Property ChangedDate() As Global.System.Nullable(Of Date)
        Get
            Return Me._ChangedDate
        End Get
        Set(value As Global.System.Nullable(Of Date))
            Me.ReportPropertyChanging("ChangedDate")
            Me._ChangedDate = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ChangedDate")
        End Set
    End Property
    Private _ChangedDate As Global.System.Nullable(Of Date)
#End Region
#Region "Navigations-Eigenschaften"
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "UserAppData" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserAppData_User", "UserAppData")>
    Public Property UserAppData() As EntityCollection(Of UserAppData)
        Get
            ' The getter returns the collection held by the relationship manager and never
            ' returns Nothing; on first access that collection is empty. The relationship name
            ' and role must match both the attribute above and the model, or the call fails at
            ' run time.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of UserAppData)("CynoDor_ProjektManagement.FK_UserAppData_User", "UserAppData")
        End Get
        Set(value As EntityCollection(Of UserAppData))
            ' Nothing is ignored, so a serializer that leaves the member unset keeps the
            ' collection from the getter. A non-null value is handed to the relationship
            ' manager, which accepts it only while this end of the relationship is not yet set
            ' up.
            If (value IsNot Nothing) Then
                ' XmlIgnore and SoapIgnore keep the relationship collections out of XML and
                ' SOAP output, which then carries only the scalar columns. The data contract
                ' still includes them through DataMember.
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of UserAppData)("CynoDor_ProjektManagement.FK_UserAppData_User", "UserAppData", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "UserUserGroup" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserUserGroup_User", "UserUserGroup")>
    Public Property UserUserGroup() As EntityCollection(Of UserUserGroup)
        Get
            ' This follows the same pattern as UserAppData; only the entity type and
            ' relationship name differ. If a relationship is renamed in the model, the
            ' attribute and both strings must change together.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of UserUserGroup)("CynoDor_ProjektManagement.FK_UserUserGroup_User", "UserUserGroup")
        End Get
        Set(value As EntityCollection(Of UserUserGroup))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of UserUserGroup)("CynoDor_ProjektManagement.FK_UserUserGroup_User", "UserUserGroup", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "GroupUser" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUser_User", "GroupUser")>
    Public Property GroupUser() As EntityCollection(Of GroupUser)
        Get
            ' GroupUser and UserUserGroup are separate relationships with their own foreign
            ' keys, so a user's rows in one collection say nothing about the other.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupUser)("CynoDor_ProjektManagement.FK_GroupUser_User", "GroupUser")
        End Get
        Set(value As EntityCollection(Of GroupUser))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupUser)("CynoDor_ProjektManagement.FK_GroupUser_User", "GroupUser", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "InternetCityProjektUser" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUser_User", "InternetCityProjektUser")>
    Public Property InternetCityProjektUser() As EntityCollection(Of InternetCityProjektUser)
        Get
            ' This collection holds InternetCityProjektUser rows and is independent of the
            ' InternetCity flag; setting the flag adds or removes nothing here.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektUser)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_User", "InternetCityProjektUser")
        End Get
        Set(value As EntityCollection(Of InternetCityProjektUser))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektUser)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_User", "InternetCityProjektUser", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "GroupCollection" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollection_User", "GroupCollection")>
    Public Property GroupCollection() As EntityCollection(Of GroupCollection)
        Get
            ' GroupCollection is its own relationship, separate from GroupUser and
            ' UserUserGroup.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollection_User", "GroupCollection")
        End Get
        Set(value As EntityCollection(Of GroupCollection))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollection_User", "GroupCollection", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "MacroUser" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUser_User", "MacroUser")>
    Public Property MacroUser() As EntityCollection(Of MacroUser)
        Get
            ' Loading this collection or any other relationship collection is done by the
            ' context, not by this class. A User created with New sees only the rows added to
            ' it in memory.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of MacroUser)("CynoDor_ProjektManagement.FK_MacroUser_User", "MacroUser")
        End Get
        Set(value As EntityCollection(Of MacroUser))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of MacroUser)("CynoDor_ProjektManagement.FK_MacroUser_User", "MacroUser", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "TableStyle" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableStyle_User", "TableStyle")>
    Public Property TableStyle() As EntityCollection(Of TableStyle)
        Get
            ' The getter and setter must name the same relationship and role, or the setter
            ' would fill a different end than the one the getter reads.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableStyle)("CynoDor_ProjektManagement.FK_TableStyle_User", "TableStyle")
        End Get
        Set(value As EntityCollection(Of TableStyle))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableStyle)("CynoDor_ProjektManagement.FK_TableStyle_User", "TableStyle", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "LicenseLog" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_LicenseLog_User", "LicenseLog")>
    Public Property LicenseLog() As EntityCollection(Of LicenseLog)
        Get
            ' The relationship is reached through the IEntityWithRelationships interface
            ' rather than directly. This is the one path by which EntityObject exposes its
            ' RelationshipManager.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of LicenseLog)("CynoDor_ProjektManagement.FK_LicenseLog_User", "LicenseLog")
        End Get
        Set(value As EntityCollection(Of LicenseLog))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of LicenseLog)("CynoDor_ProjektManagement.FK_LicenseLog_User", "LicenseLog", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Es liegen keine Metadaten für die Eigenschaft "UserMetaData" des Entitätstyps "User" vor.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserMetaData_User", "UserMetaData")>
    Public Property UserMetaData() As EntityCollection(Of UserMetaData)
        Get
            ' Any new relationship added to the model needs a property of this shape. It also
            ' needs the XmlIgnore, SoapIgnore and DataMember attributes so it serializes the
            ' same way as the others.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of UserMetaData)("CynoDor_ProjektManagement.FK_UserMetaData_User", "UserMetaData")
        End Get
        Set(value As EntityCollection(Of UserMetaData))
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of UserMetaData)("CynoDor_ProjektManagement.FK_UserMetaData_User", "UserMetaData", value)
            End If
        End Set
    End Property
#End Region
End Class
