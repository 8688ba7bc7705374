' Declares four Entity Framework entities: GroupMacro, GroupMetaData, GroupUser and
' GroupUserGroup. Each is keyed by a Guid and linked to a Group, and GroupMacro, GroupUser and
' GroupUserGroup are also linked to a Macro, User or UserGroup. Scalar properties keep their own
' backing fields and report every write to the change tracker through ReportPropertyChanging and
' ReportPropertyChanged. Navigation properties hold no fields; they read and write through the
' RelationshipManager, using the association and role names declared in the model. Each class
' offers a static factory that fills the key and the other non-nullable scalars, leaving every
' relationship empty until it is assigned.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' No Metadoc comments were found for GroupMacro.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement",
    Name:="GroupMacro")>
<DataContractAttribute(IsReference:=True)>
Public Class GroupMacro
    Inherits EntityObject

    ''' <summary>
    ''' Only the key is taken here because GroupMacro declares no other non-nullable scalar. The
    ''' Group and Macro links stay empty until their navigation or reference properties are set.
    ''' </summary>
    Public Shared Function CreateGroupMacro(ByVal groupMacroID As System.Guid) As GroupMacro
        Dim newGroupMacro As New GroupMacro()
        newGroupMacro.GroupMacroID = groupMacroID
        Return newGroupMacro
    End Function
    ''' <summary>
    ''' No Metadoc comments were found for GroupMacroID
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupMacroID() As System.Guid
        Get
            Return _GroupMacroID
        End Get
        Set(ByVal value As System.Guid)
            ' Comparing first stops an assignment of the same value from raising
            ' ReportPropertyChanging and ReportPropertyChanged, so key notifications fire only on
            ' a real change.
            If (_GroupMacroID <> value) Then
                ReportPropertyChanging("GroupMacroID")
                _GroupMacroID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupMacroID")
            End If
        End Set
    End Property
    Private _GroupMacroID As System.Guid
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupMacro_Group", "Group")>
    Public Property Group() As Group
        Get
            ' XmlIgnore and SoapIgnore keep this navigation out of XML and SOAP serialization.
            ' DataMember keeps it in data-contract serialization, where IsReference on the class
            ' writes a shared Group once and refers to it afterwards. The getter returns the Value
            ' of the FK_GroupMacro_Group reference, which is Nothing when the reference holds no
            ' Group.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupMacro_Group", "Group").Value
        End Get
        Set(ByVal value As Group)
            ' Assigning Value rewires the association through the relationship manager, and
            ' assigning Nothing removes the link to the Group.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupMacro_Group",
                                              "Group").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupReference() As EntityReference(Of Group)
        Get
            ' Returns the EntityReference itself rather than its Value, so callers can load the
            ' related Group or inspect the link without going through the Group property.
            ' Browsable(False) hides it from designer property grids.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupMacro_Group", "Group")
        End Get
        Set(ByVal value As EntityReference(Of Group))
            ' A Nothing assignment is skipped, leaving the existing reference in place. Otherwise
            ' InitializeRelatedReference installs the supplied reference as this entity's end of
            ' the association, which is how a deserialized reference is wired back in.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group
                      )("CynoDor_ProjektManagement.FK_GroupMacro_Group", "Group", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for Macro property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupMacro_Macro", "Macro")>
    Public Property Macro() As Macro
        Get
            ' The association and role strings must match the model's FK_GroupMacro_Macro
            ' declaration exactly, or the relationship manager fails at run time. The getter
            ' yields Nothing when no Macro is held.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_GroupMacro_Macro", "Macro").Value
        End Get
        Set(ByVal value As Macro)
            ' Setting a different Macro replaces the link, and setting Nothing clears it.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_GroupMacro_Macro", "Macro").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for Macro property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property MacroReference() As EntityReference(Of Macro)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_GroupMacro_Macro", "Macro")
        End Get
        Set(ByVal value As EntityReference(Of Macro))
            ' As with GroupReference, Nothing is ignored here rather than clearing the Macro link.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Macro)(
                    "CynoDor_ProjektManagement.FK_GroupMacro_Macro", "Macro", value)
            End If
        End Set
    End Property
End Class
''' <summary>
''' No Metadoc comments were found for GroupMetaData.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement",
    Name:="GroupMetaData")>
<DataContractAttribute(IsReference:=True)>
Public Class GroupMetaData
    Inherits EntityObject

    ''' <summary>
    ''' Key and Value are both non-nullable strings, so the factory takes them along with the Guid.
    ''' Passing Nothing for either one makes its setter throw, because those setters pass False to
    ''' SetValidValue.
    ''' </summary>
    Public Shared Function CreateGroupMetaData _
    (ByVal groupMetaDataID As System.Guid, ByVal key As String, ByVal value As String) As GroupMetaData

        Dim newGroupMetaData As New GroupMetaData()
        newGroupMetaData.GroupMetaDataID = groupMetaDataID
        newGroupMetaData.Key = key
        newGroupMetaData.Value = value

        Return newGroupMetaData
    End Function
    ''' <summary>
    ''' No Metadoc comments were found for GroupMetaDataID
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupMetaDataID() As System.Guid
        Get
            Return _GroupMetaDataID
        End Get
        Set(ByVal value As System.Guid)
            ' Only this key setter compares before reporting. Every other setter in GroupMetaData
            ' raises notifications even when the new value equals the old one.
            If (_GroupMetaDataID <> value) Then
                ReportPropertyChanging("GroupMetaDataID")
                _GroupMetaDataID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupMetaDataID")
            End If
        End Set
    End Property
    Private _GroupMetaDataID As System.Guid
    ''' <summary>
    ''' No Metadoc comments were found for Key property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Key")
            ' False marks Key as required, matching IsNullable:=False on the attribute above, so
            ' Nothing is rejected here rather than at save time.
            _Key = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Key")
        End Set
    End Property
    Private _Key As String
    ''' <summary>
    ''' No Metadoc comments were found for Value property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Value")
            ' Value is required in the same way as Key; the parameter name shadows nothing because
            ' the field carries the leading underscore.
            _Value = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Value")
        End Set
    End Property
    Private _Value As String
    ''' <summary>
    ''' No Metadoc comments were found for Category
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Category")
            ' True lets Category be Nothing, unlike Key and Value. CreatedBy, ChangedBy and
            ' Description below follow the same rule.
            _Category = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Category")
        End Set
    End Property
    Private _Category As String
    ''' <summary>
    ''' No Metadoc comments were found for CreatedBy
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedBy() As String
        Get
            Return _CreatedBy
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("CreatedBy")
            ' Nothing in this class fills CreatedBy or CreatedDate automatically. Callers must
            ' assign them, and each assignment is reported like any other scalar.
            _CreatedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As String
    ''' <summary>
    ''' No Metadoc comments were found for CreatedDate
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedDate() As Global.System.Nullable(Of Global.System.DateTime)
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Global.System.DateTime))
            ReportPropertyChanging("CreatedDate")
            ' CreatedDate is a Nullable DateTime, so Nothing leaves it without a value, as
            ' IsNullable:=True on the attribute allows.
            _CreatedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CreatedDate")
        End Set
    End Property
    Private _CreatedDate As Global.System.Nullable(Of Global.System.DateTime)
    ''' <summary>
    ''' No Metadoc comments were found for ChangedBy
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedBy() As String
        Get
            Return _ChangedBy
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("ChangedBy")
            ' ChangedBy and ChangedDate are likewise never updated by this class when other
            ' properties change, so they only hold what callers last wrote.
            _ChangedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As String
    ''' <summary>
    ''' No Metadoc comments were found for ChangedDate
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedDate() As Global.System.Nullable(Of Global.System.DateTime)
        Get
            Return _ChangedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Global.System.DateTime))
            ReportPropertyChanging("ChangedDate")
            ' Assigning Nothing to ChangedDate clears the stored date, and it is reported to the
            ' change tracker the same way.
            _ChangedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ChangedDate")
        End Set
    End Property
    Private _ChangedDate As Global.System.Nullable(Of Global.System.DateTime)
    ''' <summary>
    ''' No Metadoc comments were found for Description
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Description")
            ' Description accepts Nothing because True is passed, matching IsNullable:=True above.
            _Description = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupMetaData_Group", "Group")>
    Public Property Group() As Group
        Get
            ' GroupMetaData links only to a Group, through FK_GroupMetaData_Group. The getter
            ' yields Nothing when the reference holds no Group.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupMetaData_Group", "Group").Value
        End Get
        Set(ByVal value As Group)
            ' Setting a different Group moves this metadata entry to that group's side of the
            ' association, and setting Nothing detaches it.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupMetaData_Group",
                                              "Group").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupReference() As EntityReference(Of Group)
        Get
            ' Exposes the raw reference for loading or inspecting the Group link. Browsable(False)
            ' keeps it out of property grids.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupMetaData_Group", "Group")
        End Get
        Set(ByVal value As EntityReference(Of Group))
            ' Nothing is ignored, so this setter cannot be used to clear the link; assign Nothing
            ' to Group for that.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group
                      )("CynoDor_ProjektManagement.FK_GroupMetaData_Group", "Group", value)
            End If
        End Set
    End Property
End Class
''' <summary>
''' No Metadoc comments were found for GroupUser.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement",
    Name:="GroupUser")>
<DataContractAttribute(IsReference:=True)>
Public Class GroupUser
    Inherits EntityObject

    ''' <summary>
    ''' UserStatus is a non-nullable Integer, so the factory takes it together with the key. An
    ''' instance made with New alone carries 0 until it is assigned.
    ''' </summary>
    Public Shared Function CreateGroupUser _
    (ByVal groupUserID As System.Guid, ByVal userStatus As Integer) As GroupUser

        Dim newGroupUser As New GroupUser()
        newGroupUser.GroupUserID = groupUserID
        newGroupUser.UserStatus = userStatus
        Return newGroupUser
    End Function
    ''' <summary>
    ''' No Metadoc comments were found for GroupUserID
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupUserID() As System.Guid
        Get
            Return _GroupUserID
        End Get
        Set(ByVal value As System.Guid)
            ' The guard means that re-assigning the current key raises no notifications.
            If (_GroupUserID <> value) Then
                ReportPropertyChanging("GroupUserID")
                _GroupUserID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupUserID")
            End If
        End Set
    End Property
    Private _GroupUserID As System.Guid
    ''' <summary>
    ''' No Metadoc comments were found for UserStatus
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property UserStatus() As Integer
        Get
            Return _UserStatus
        End Get
        Set(ByVal value As Integer)
            ReportPropertyChanging("UserStatus")
            ' The status is stored as given, with no mapping of its values in this class, and the
            ' setter reports even an unchanged value.
            _UserStatus = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("UserStatus")
        End Set
    End Property
    Private _UserStatus As Integer
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUser_Group", "Group")>
    Public Property Group() As Group
        Get
            ' GroupUser joins one Group to one User through two separate associations,
            ' FK_GroupUser_Group and FK_GroupUser_User, which are read and written independently.
            ' The getter yields Nothing when no Group is held.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupUser_Group", "Group").Value
        End Get
        Set(ByVal value As Group)
            ' Assigning Nothing removes only the Group link; the User link is unaffected.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupUser_Group",
                                              "Group").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupReference() As EntityReference(Of Group)
        Get
            ' Returns the reference object for the Group end, which is useful for loading the
            ' Group explicitly.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupUser_Group", "Group")
        End Get
        Set(ByVal value As EntityReference(Of Group))
            ' Nothing is ignored, leaving the current Group reference in place.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group
                      )("CynoDor_ProjektManagement.FK_GroupUser_Group", "Group", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for User property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUser_User", "User")>
    Public Property User() As User
        Get
            ' The User getter reads Value from the FK_GroupUser_User reference and yields Nothing
            ' when the reference holds no User.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupUser_User", "User").Value
        End Get
        Set(ByVal value As User)
            ' Replacing the User rewires only this association; the Group end stays as it was.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupUser_User", "User").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for User property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property UserReference() As EntityReference(Of User)
        Get
            ' Gives direct access to the User reference so callers can load or check it without
            ' reading the User property.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_GroupUser_User", "User")
        End Get
        Set(ByVal value As EntityReference(Of User))
            ' As with GroupReference, a Nothing assignment changes nothing.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)(
                    "CynoDor_ProjektManagement.FK_GroupUser_User", "User", value)
            End If
        End Set
    End Property
End Class
''' <summary>
''' No Metadoc comments were found for GroupUserGroup.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement",
    Name:="GroupUserGroup")>
<DataContractAttribute(IsReference:=True)>
Public Class GroupUserGroup
    Inherits EntityObject

    ''' <summary>
    ''' Mirrors CreateGroupUser: the key and the non-nullable UserStatus are required, while the
    ''' Group and UserGroup links are set afterwards.
    ''' </summary>
    Public Shared Function CreateGroupUserGroup _
    (ByVal groupUserGroupID As System.Guid, ByVal userStatus As Integer) As GroupUserGroup

        Dim newGroupUserGroup As New GroupUserGroup()
        newGroupUserGroup.GroupUserGroupID = groupUserGroupID
        newGroupUserGroup.UserStatus = userStatus
        Return newGroupUserGroup
    End Function
    ''' <summary>
    ''' No Metadoc comments were found for GroupUserGroupID
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupUserGroupID() As System.Guid
        Get
            Return _GroupUserGroupID
        End Get
        Set(ByVal value As System.Guid)
            ' Re-assigning the same key raises no notifications because of this comparison.
            If (_GroupUserGroupID <> value) Then
                ReportPropertyChanging("GroupUserGroupID")
                _GroupUserGroupID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupUserGroupID")
            End If
        End Set
    End Property
    Private _GroupUserGroupID As System.Guid
    ''' <summary>
    ''' No Metadoc comments were found for UserStatus
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property UserStatus() As Integer
        Get
            Return _UserStatus
        End Get
        Set(ByVal value As Integer)
            ReportPropertyChanging("UserStatus")
            ' Any Integer is stored and reported here, and calling the setter with the current
            ' status still raises both notifications.
            _UserStatus = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("UserStatus")
        End Set
    End Property
    Private _UserStatus As Integer
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUserGroup_Group", "Group")>
    Public Property Group() As Group
        Get
            ' Links the same way as GroupUser, but its second end is a UserGroup rather than a
            ' User. The getter yields Nothing when no Group is held.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupUserGroup_Group", "Group").Value
        End Get
        Set(ByVal value As Group)
            ' Assigning Nothing removes the Group link and leaves the UserGroup link alone.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupUserGroup_Group",
                                              "Group").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for Group property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupReference() As EntityReference(Of Group)
        Get
            ' Returns the EntityReference for the Group end, hidden from property grids by
            ' Browsable(False).
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupUserGroup_Group", "Group")
        End Get
        Set(ByVal value As EntityReference(Of Group))
            ' Nothing is ignored, so clearing has to go through the Group property instead.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group
                      )("CynoDor_ProjektManagement.FK_GroupUserGroup_Group", "Group", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for UserGroup
    ''' property.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUserGroup_UserGroup",
        "UserGroup")>
    Public Property UserGroup() As UserGroup
        Get
            ' The association FK_GroupUserGroup_UserGroup and the role UserGroup must match the
            ' model's declarations. The getter yields Nothing when no UserGroup is held.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_UserGroup",
                                                  "UserGroup").Value
        End Get
        Set(ByVal value As UserGroup)
            ' Assigning Nothing removes the UserGroup link, whereas passing Nothing to
            ' UserGroupReference has no effect.
            CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_UserGroup",
                                                  "UserGroup").Value = value
        End Set
    End Property
    ''' <summary>
    ''' No Metadoc comments were found for UserGroup
    ''' property.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property UserGroupReference() As EntityReference(Of UserGroup)
        Get
            ' Exposes the UserGroup reference itself, so the related UserGroup can be loaded or
            ' checked without reading its Value.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.
                GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_UserGroup",
                                                  "UserGroup")
        End Get
        Set(ByVal value As EntityReference(Of UserGroup))
            ' Only a non-Nothing reference is installed through InitializeRelatedReference,
            ' keeping any existing link when Nothing is passed.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of UserGroup
                      )("CynoDor_ProjektManagement.FK_GroupUserGroup_UserGroup", "UserGroup", value)
            End If
        End Set
    End Property
End Class
