Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<Serializable(),  _
 DataContractAttribute(IsReference:=true),  _
 EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="TableRelationLink")>  _
Public Class TableRelationLink
    Inherits EntityObject
    
    Private _TableRelationLinkID As System.Guid
    
    Private _Order As Nullable(Of Integer)
    
    '''<summary>
    '''Factory-Methode zum Erstellen neuer TableRelationLink-Objekte.
    '''</summary>
    '''<param name="tableRelationLinkID">Anfangswert der TableRelationLinkID-Eigenschaft.</param>
    Public Shared Function CreateTableRelationLink(ByVal tableRelationLinkID As System.Guid) As TableRelationLink
        Dim newTableRelationLink As TableRelationLink = New TableRelationLink()
        newTableRelationLink.TableRelationLinkID = tableRelationLinkID
        Return newTableRelationLink
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property TableRelationLinkID() As System.Guid
        Get
            Return Me._TableRelationLinkID
        End Get
        Set
            If (Me._TableRelationLinkID <> value) Then
                Me.ReportPropertyChanging("TableRelationLinkID")
                Me._TableRelationLinkID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("TableRelationLinkID")
            End If
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=true),  _
     DataMemberAttribute()>  _
    Public Property [Order]() As Nullable(Of Integer)
        Get
            Return Me._Order
        End Get
        Set
            Me.ReportPropertyChanging("Order")
            Me._Order = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Order")
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelationLink_Child", "TableRelation")>  _
    Public Property TableRelationChild() As TableRelation
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Child", "TableRelation").Value
        End Get
        Set
            CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Child", "TableRelation").Value = value
        End Set
    End Property
    
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property TableRelationChildReference() As EntityReference(Of TableRelation)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Child", "TableRelation")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Child", "TableRelation", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelationLink_Parent", "TableRelation")>  _
    Public Property TableRelationParent() As TableRelation
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Parent", "TableRelation").Value
        End Get
        Set
            CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Parent", "TableRelation").Value = value
        End Set
    End Property
    
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property TableRelationParentReference() As EntityReference(Of TableRelation)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Parent", "TableRelation")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelationLink_Parent", "TableRelation", value)
            End If
        End Set
    End Property
End Class

<Serializable(),  _
 DataContractAttribute(IsReference:=true),  _
 EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="TableStyle")>  _
Public Class TableStyle
    Inherits EntityObject
    
    Private _TableStyleID As System.Guid
    
    Private _Style As String
    
    Private _Order As Integer
    
    '''<summary>
    '''Factory-Methode zum Erstellen neuer TableStyle-Objekte.
    '''</summary>
    '''<param name="tableStyleID">Anfangswert der TableStyleID-Eigenschaft.</param>
    '''<param name="style">Anfangswert der Style-Eigenschaft.</param>
    '''<param name="order">Anfangswert der Order-Eigenschaft.</param>
    Public Shared Function CreateTableStyle(ByVal tableStyleID As System.Guid, ByVal style As String, ByVal order As Integer) As TableStyle
        Dim newTableStyle As TableStyle = New TableStyle()
        newTableStyle.TableStyleID = tableStyleID
        newTableStyle.Style = style
        newTableStyle.Order = order
        Return newTableStyle
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property TableStyleID() As System.Guid
        Get
            Return Me._TableStyleID
        End Get
        Set
            If (Me._TableStyleID <> value) Then
                Me.ReportPropertyChanging("TableStyleID")
                Me._TableStyleID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("TableStyleID")
            End If
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Style() As String
        Get
            Return Me._Style
        End Get
        Set
            Me.ReportPropertyChanging("Style")
            Me._Style = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Style")
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property [Order]() As Integer
        Get
            Return Me._Order
        End Get
        Set
            Me.ReportPropertyChanging("Order")
            Me._Order = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Order")
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableStyle_Table", "Table")>  _
    Public Property Table() As Table
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableStyle_Table", "Table").Value
        End Get
        Set
            CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableStyle_Table", "Table").Value = value
        End Set
    End Property
    
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property TableReference() As EntityReference(Of Table)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableStyle_Table", "Table")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableStyle_Table", "Table", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableStyle_User", "User")>  _
    Public Property User() As User
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_TableStyle_User", "User").Value
        End Get
        Set
            CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_TableStyle_User", "User").Value = value
        End Set
    End Property
    
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property UserReference() As EntityReference(Of User)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_TableStyle_User", "User")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_TableStyle_User", "User", value)
            End If
        End Set
    End Property
End Class

<Serializable(),  _
 DataContractAttribute(IsReference:=true),  _
 EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="UserAddressDataConfig")>  _
Public Class UserAddressDataConfig
    Inherits EntityObject
    
    Private _UserAddressDataConfigID As System.Guid
    
    Private _Id As Integer
    
    Private _Name As String
    
    Private _Default As Boolean
    
    '''<summary>
    '''Factory-Methode zum Erstellen neuer UserAddressDataConfig-Objekte.
    '''</summary>
    '''<param name="userAddressDataConfigID">Anfangswert der UserAddressDataConfigID-Eigenschaft.</param>
    '''<param name="id">Anfangswert der Id-Eigenschaft.</param>
    '''<param name="name">Anfangswert der Name-Eigenschaft.</param>
    '''<param name="default">Anfangswert der Default-Eigenschaft.</param>
    Public Shared Function CreateUserAddressDataConfig(ByVal userAddressDataConfigID As System.Guid, ByVal id As Integer, ByVal name As String, ByVal [default] As Boolean) As UserAddressDataConfig
        Dim newUserAddressDataConfig As UserAddressDataConfig = New UserAddressDataConfig()
        newUserAddressDataConfig.UserAddressDataConfigID = userAddressDataConfigID
        newUserAddressDataConfig.Id = id
        newUserAddressDataConfig.Name = name
        newUserAddressDataConfig.[Default] = [default]
        Return newUserAddressDataConfig
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserAddressDataConfigID() As System.Guid
        Get
            Return Me._UserAddressDataConfigID
        End Get
        Set
            If (Me._UserAddressDataConfigID <> value) Then
                Me.ReportPropertyChanging("UserAddressDataConfigID")
                Me._UserAddressDataConfigID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserAddressDataConfigID")
            End If
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Id() As Integer
        Get
            Return Me._Id
        End Get
        Set
            Me.ReportPropertyChanging("Id")
            Me._Id = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Id")
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property [Default]() As Boolean
        Get
            Return Me._Default
        End Get
        Set
            Me.ReportPropertyChanging("Default")
            Me._Default = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Default")
        End Set
    End Property
End Class

<Serializable(),  _
 DataContractAttribute(IsReference:=true),  _
 EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="UserAppData")>  _
Public Class UserAppData
    Inherits EntityObject
    
    Private _UserAppDataID As System.Guid
    
    Private _Key As String
    
    Private _Value As String
    
    '''<summary>
    '''Factory-Methode zum Erstellen neuer UserAppData-Objekte.
    '''</summary>
    '''<param name="userAppDataID">Anfangswert der UserAppDataID-Eigenschaft.</param>
    '''<param name="key">Anfangswert der Key-Eigenschaft.</param>
    '''<param name="value">Anfangswert der Value-Eigenschaft.</param>
    Public Shared Function CreateUserAppData(ByVal userAppDataID As System.Guid, ByVal key As String, ByVal value As String) As UserAppData
        Dim newUserAppData As UserAppData = New UserAppData()
        newUserAppData.UserAppDataID = userAppDataID
        newUserAppData.Key = key
        newUserAppData.Value = value
        Return newUserAppData
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserAppDataID() As System.Guid
        Get
            Return Me._UserAppDataID
        End Get
        Set
            If (Me._UserAppDataID <> value) Then
                Me.ReportPropertyChanging("UserAppDataID")
                Me._UserAppDataID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserAppDataID")
            End If
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Key() As String
        Get
            Return Me._Key
        End Get
        Set
            Me.ReportPropertyChanging("Key")
            Me._Key = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Key")
        End Set
    End Property
    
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
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserAppData_CynoDorApplication", "CynoDorApplication")>  _
    Public Property CynoDorApplication() As CynoDorApplication
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of CynoDorApplication)("CynoDor_ProjektManagement.FK_UserAppData_CynoDorApplication", "CynoDorApplication").Value
        End Get
        Set
            CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of CynoDorApplication)("CynoDor_ProjektManagement.FK_UserAppData_CynoDorApplication", "CynoDorApplication").Value = value
        End Set
    End Property
    
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property CynoDorApplicationReference() As EntityReference(Of CynoDorApplication)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of CynoDorApplication)("CynoDor_ProjektManagement.FK_UserAppData_CynoDorApplication", "CynoDorApplication")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of CynoDorApplication)("CynoDor_ProjektManagement.FK_UserAppData_CynoDorApplication", "CynoDorApplication", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserAppData_User", "User")>  _
    Public Property User() As User
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserAppData_User", "User").Value
        End Get
        Set
            CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserAppData_User", "User").Value = value
        End Set
    End Property
    
    <BrowsableAttribute(false),  _
     DataMemberAttribute()>  _
    Public Property UserReference() As EntityReference(Of User)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserAppData_User", "User")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_UserAppData_User", "User", value)
            End If
        End Set
    End Property
End Class

<Serializable(),  _
 DataContractAttribute(IsReference:=true),  _
 EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="UserGroup")>  _
Public Class UserGroup
    Inherits EntityObject
    
    Private _UserGroupID As System.Guid
    
    Private _Name As String
    
    Private _Description As String
    
    '''<summary>
    '''Factory-Methode zum Erstellen neuer UserGroup-Objekte.
    '''</summary>
    '''<param name="userGroupID">Anfangswert der UserGroupID-Eigenschaft.</param>
    '''<param name="name">Anfangswert der Name-Eigenschaft.</param>
    Public Shared Function CreateUserGroup(ByVal userGroupID As System.Guid, ByVal name As String) As UserGroup
        Dim newUserGroup As UserGroup = New UserGroup()
        newUserGroup.UserGroupID = userGroupID
        newUserGroup.Name = name
        Return newUserGroup
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserGroupID() As System.Guid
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
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    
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
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_UserUserGroup_UserGroup", "UserUserGroup")>  _
    Public Property UserUserGroup() As EntityCollection(Of UserUserGroup)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of UserUserGroup)("CynoDor_ProjektManagement.FK_UserUserGroup_UserGroup", "UserUserGroup")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of UserUserGroup)("CynoDor_ProjektManagement.FK_UserUserGroup_UserGroup", "UserUserGroup", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUserGroup_UserGroup", "GroupUserGroup")>  _
    Public Property GroupUserGroup() As EntityCollection(Of GroupUserGroup)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupUserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_UserGroup", "GroupUserGroup")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupUserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_UserGroup", "GroupUserGroup", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUserGroup_UserGroup2", "InternetCityProjektUserGroup")>  _
    Public Property InternetCityProjektUserGroup() As EntityCollection(Of InternetCityProjektUserGroup)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektUserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_UserGroup2", "InternetCityProjektUserGroup")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektUserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_UserGroup2", "InternetCityProjektUserGroup", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUserGroup_UserGroup", "MacroUserGroup")>  _
    Public Property MacroUserGroup() As EntityCollection(Of MacroUserGroup)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of MacroUserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_UserGroup", "MacroUserGroup")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of MacroUserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_UserGroup", "MacroUserGroup", value)
            End If
        End Set
    End Property
    
    <XmlIgnoreAttribute(),  _
     SoapIgnoreAttribute(),  _
     DataMemberAttribute(),  _
     EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollection_UserGroup", "GroupCollection")>  _
    Public Property GroupCollection() As EntityCollection(Of GroupCollection)
        Get
            Return CType(Me,IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollection_UserGroup", "GroupCollection")
        End Get
        Set
            If (Not (value) Is Nothing) Then
                CType(Me,IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollection_UserGroup", "GroupCollection", value)
            End If
        End Set
    End Property
End Class

<Serializable(),  _
 DataContractAttribute(IsReference:=true),  _
 EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="UserInterface")>  _
Public Class UserInterface
    Inherits EntityObject
    
    Private _UserInterfaceID As System.Guid
    
    Private _Name As String
    
    Private _ItemID As Integer
    
    '''<summary>
    '''Factory-Methode zum Erstellen neuer UserInterface-Objekte.
    '''</summary>
    '''<param name="userInterfaceID">Anfangswert der UserInterfaceID-Eigenschaft.</param>
    '''<param name="name">Anfangswert der Name-Eigenschaft.</param>
    '''<param name="itemID">Anfangswert der ItemID-Eigenschaft.</param>
    Public Shared Function CreateUserInterface(ByVal userInterfaceID As System.Guid, ByVal name As String, ByVal itemID As Integer) As UserInterface
        Dim newUserInterface As UserInterface = New UserInterface()
        newUserInterface.UserInterfaceID = userInterfaceID
        newUserInterface.Name = name
        newUserInterface.ItemID = itemID
        Return newUserInterface
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property UserInterfaceID() As System.Guid
        Get
            Return Me._UserInterfaceID
        End Get
        Set
            If (Me._UserInterfaceID <> value) Then
                Me.ReportPropertyChanging("UserInterfaceID")
                Me._UserInterfaceID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("UserInterfaceID")
            End If
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, false)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    
    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false),  _
     DataMemberAttribute()>  _
    Public Property ItemID() As Integer
        Get
            Return Me._ItemID
        End Get
        Set
            Me.ReportPropertyChanging("ItemID")
            Me._ItemID = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ItemID")
        End Set
    End Property
End Class
