' Defines the Group entity for an Entity Framework object context. Scalar setters wrap each write
' in ReportPropertyChanging and ReportPropertyChanged so the state manager can record edits.
' Navigation properties do not keep their own fields: each one asks the RelationshipManager for
' the collection or reference named by its association and role. DisplayName gives the alias, or
' the name if there is no alias, and ToString uses it. CompleteForImExport walks the related graph
' before export, calling LazyLoad on parents before it iterates their children.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports CynoDor.Extensions

''' <summary>
''' EdmEntityType ties the class to the conceptual entity Group in the CynoDor_ProjektManagement
''' namespace. With IsReference:=True the data contract serializer writes a shared or cyclic object
''' once and refers back to it by id, so it does not repeat the object.
''' </summary>
<Serializable(), EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="Group")>
<DataContract(IsReference:=True)> _
Public Class Group
    Inherits EntityObject

#Region "MetaData"
    ''' <summary>
    ''' Lists and bound controls that call ToString therefore show the alias when one is set, and
    ''' the name otherwise.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DisplayName
    End Function

    ''' <summary>
    ''' NotMapped keeps this computed value out of the storage mapping, because it has no column of
    ''' its own.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped()>
    Public ReadOnly Property DisplayName As String
        Get
            ' When the IsEmpty extension reports Alias as empty, Name is returned. For example,
            ' Name "Sales" with Alias "S" gives "S", and Name "Sales" with an empty Alias gives
            ' "Sales".
            Return If([Alias].IsEmpty(), Name, [Alias])
        End Get
    End Property

    ''' <summary>
    ''' Loads GroupMetadata, Group Folder and other relationships if necesary to serialize an entity.
    ''' </summary>
    Public Sub CompleteForImExport()
        ' Loads the group's own folder reference and metadata collection first, so they are in
        ' place before the entity is serialized.
        Me.GroupFolderReference.LazyLoad()
        Me.GroupMetaData.LazyLoad()
        ' The Table collection must be loaded before the loop below, or the loop would only see
        ' tables already in memory.
        Me.Table.LazyLoad()
        ' Each table's file path and database path references are loaded so they travel with the
        ' table in the export.
        For Each tbl As Table In Me.Table
            tbl.FilePathReference.LazyLoad()
            tbl.DatabasePathReference.LazyLoad()
        Next
        ' The GroupMacro collection is loaded before it is iterated, for the same reason as the
        ' Table collection.
        Me.GroupMacro.LazyLoad()
        For Each gm As GroupMacro In Me.GroupMacro
            ' MacroReference is loaded first because the next line reads gm.Macro. If the
            ' reference were unloaded, Macro could be Nothing and reading FilePathReference from
            ' it would throw.
            gm.MacroReference.LazyLoad()
            gm.Macro.FilePathReference.LazyLoad()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Create a new Group object.
    ''' </summary>
    ''' <param name="groupID">Initial value of the GroupID property.</param>
    ''' <param name="name">Initial value of the Name property.</param>
    ''' <param name="order">Initial value of the Order property.</param>
    Public Shared Function CreateGroup(groupID As System.Guid, name As String, [order] As Integer) As Group
        ' Sets only the three values declared non-nullable in the model. The nullable text and
        ' date properties stay Nothing until they are assigned.
        Dim newGroup As New Group()
        newGroup.GroupID = groupID
        newGroup.Name = name
        newGroup.Order = [order]
        Return newGroup
    End Function

#Region "Primitive Properties"

    ''' <summary>
    ''' EntityKeyProperty:=True makes GroupID the identity the object context uses to track and
    ''' attach this entity.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)> _
    <DataMemberAttribute()> _
    Public Property GroupID() As Global.System.Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Guid)
            ' Only this setter compares before it reports. Assigning the current key again
            ' therefore raises no notifications, while the other setters raise both events on
            ' every assignment, even for an equal value. The state manager refuses key changes on
            ' an attached entity that is not newly added.
            If _GroupID <> value Then
                ReportPropertyChanging("GroupID")
                ' SetValidValue has no null check to make for a Guid, so it passes the value
                ' through unchanged.
                _GroupID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupID")
            End If
        End Set
    End Property
    Private _GroupID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)> _
    <DataMemberAttribute()> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Name")
            ' The False argument means a Nothing name fails the non-null check in SetValidValue
            ' with a constraint exception. Because that check runs after ReportPropertyChanging,
            ' the Changing event has already fired when the exception is thrown.
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property ApplicationFileName() As String
        Get
            Return _ApplicationFileName
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("ApplicationFileName")
            ' The True argument allows Nothing, which matches IsNullable:=True in the attribute
            ' above.
            _ApplicationFileName = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ApplicationFileName")
        End Set
    End Property
    Private _ApplicationFileName As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property ConfigFileName() As String
        Get
            Return _ConfigFileName
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("ConfigFileName")
            _ConfigFileName = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ConfigFileName")
        End Set
    End Property
    Private _ConfigFileName As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property [Alias]() As String
        Get
            Return _Alias
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Alias")
            _Alias = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Alias")
        End Set
    End Property
    Private _Alias As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)> _
    <DataMemberAttribute()> _
    Public Property Order() As Integer
        Get
            Return _Order
        End Get
        Set(ByVal value As Integer)
            ' Order accepts any Integer. Nothing here limits its range or keeps it unique among
            ' groups.
            ReportPropertyChanging("Order")
            _Order = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Order")
        End Set
    End Property
    Private _Order As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property LastOpened() As Global.System.Nullable(Of Date)
        Get
            Return _LastOpened
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            ReportPropertyChanging("LastOpened")
            ' Nothing is a valid value here and means the group has no recorded open time.
            _LastOpened = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("LastOpened")
        End Set
    End Property
    Private _LastOpened As Global.System.Nullable(Of Date)

    ''' <summary>
    ''' The audit fields CreatedBy, CreatedDate, ChangedBy and ChangedDate are plain tracked
    ''' properties. Nothing in this class fills them in, so callers must set them.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property CreatedBy() As String
        Get
            Return _CreatedBy
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("CreatedBy")
            _CreatedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property CreatedDate() As Global.System.Nullable(Of Date)
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            ReportPropertyChanging("CreatedDate")
            _CreatedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CreatedDate")
        End Set
    End Property
    Private _CreatedDate As Global.System.Nullable(Of Date)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property ChangedBy() As String
        Get
            Return _ChangedBy
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("ChangedBy")
            _ChangedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)> _
    <DataMemberAttribute()> _
    Public Property ChangedDate() As Global.System.Nullable(Of Date)
        Get
            Return _ChangedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            ReportPropertyChanging("ChangedDate")
            _ChangedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ChangedDate")
        End Set
    End Property
    Private _ChangedDate As Global.System.Nullable(Of Date)

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' XmlIgnore and SoapIgnore keep this collection out of XML and SOAP serialization. DataMember
    ''' still includes it when the data contract serializer is used.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Table_Group", "Table")> _
    Public Property Table() As EntityCollection(Of Table)
        Get
            ' The RelationshipManager hands out the same tracked collection for this association
            ' and role on every call. The strings must match the model metadata exactly, or the
            ' lookup fails at run time.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Table)("CynoDor_ProjektManagement.FK_Table_Group", "Table")
        End Get
        Set(ByVal value As EntityCollection(Of Table))
            ' The setter only initializes the collection, for example while a serializer rebuilds
            ' the object. Assigning Nothing is ignored and does not clear the existing members.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Table)("CynoDor_ProjektManagement.FK_Table_Group", "Table", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a single-valued navigation. The getter returns the reference's current Value, which
    ''' stays Nothing until the related path is loaded or assigned.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Group_FilePath", "FilePath")> _
    Public Property FilePath() As FilePath
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Group_FilePath", "FilePath").Value
        End Get
        Set(ByVal value As FilePath)
            ' Assigning through Value changes the relationship itself, so assigning Nothing
            ' removes the link to the file path.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Group_FilePath", "FilePath").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides this wrapper from property grids. Callers use it to check or trigger
    ''' loading without touching Value.
    ''' </summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property FilePathReference() As EntityReference(Of FilePath)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Group_FilePath", "FilePath")
        End Get
        Set(ByVal value As EntityReference(Of FilePath))
            If value IsNot Nothing Then
                ' As with the collections, Nothing is ignored. A non-null reference is attached as
                ' the holder for this relationship.
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Group_FilePath", "FilePath", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' CompleteForImExport loads this collection, so exported groups carry their metadata rows.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupMetaData_Group", "GroupMetaData")> _
    Public Property GroupMetaData() As EntityCollection(Of GroupMetaData)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupMetaData)("CynoDor_ProjektManagement.FK_GroupMetaData_Group", "GroupMetaData")
        End Get
        Set(ByVal value As EntityCollection(Of GroupMetaData))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupMetaData)("CynoDor_ProjektManagement.FK_GroupMetaData_Group", "GroupMetaData", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' CompleteForImExport loads this collection and then each macro's path. It uses the same
    ''' association-name lookup as the other collections.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupMacro_Group", "GroupMacro")> _
    Public Property GroupMacro() As EntityCollection(Of GroupMacro)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupMacro)("CynoDor_ProjektManagement.FK_GroupMacro_Group", "GroupMacro")
        End Get
        Set(ByVal value As EntityCollection(Of GroupMacro))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupMacro)("CynoDor_ProjektManagement.FK_GroupMacro_Group", "GroupMacro", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' CompleteForImExport does not load this collection, so an exported group holds only the
    ''' GroupUser rows that were already in memory.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUser_Group", "GroupUser")> _
    Public Property GroupUser() As EntityCollection(Of GroupUser)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupUser)("CynoDor_ProjektManagement.FK_GroupUser_Group", "GroupUser")
        End Get
        Set(ByVal value As EntityCollection(Of GroupUser))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupUser)("CynoDor_ProjektManagement.FK_GroupUser_Group", "GroupUser", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This link ties the group to user groups. It is wired through the RelationshipManager in the
    ''' same way as GroupUser.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupUserGroup_Group", "GroupUserGroup")> _
    Public Property GroupUserGroup() As EntityCollection(Of GroupUserGroup)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupUserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_Group", "GroupUserGroup")
        End Get
        Set(ByVal value As EntityCollection(Of GroupUserGroup))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupUserGroup)("CynoDor_ProjektManagement.FK_GroupUserGroup_Group", "GroupUserGroup", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' CompleteForImExport does not load this collection, so only the entries already in memory are
    ''' included in an export.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektGroupMetaData_Group", "InternetCityProjektGroupMetaData")> _
    Public Property InternetCityProjektGroupMetaData() As EntityCollection(Of InternetCityProjektGroupMetaData)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektGroupMetaData)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_Group", "InternetCityProjektGroupMetaData")
        End Get
        Set(ByVal value As EntityCollection(Of InternetCityProjektGroupMetaData))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektGroupMetaData)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_Group", "InternetCityProjektGroupMetaData", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This collection holds the rows that place the group inside group collections. It follows the
    ''' same get and initialize pattern as the other collections.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollectionGroup_Group", "GroupCollectionGroup")> _
    Public Property GroupCollectionGroup() As EntityCollection(Of GroupCollectionGroup)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupCollectionGroup)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_Group", "GroupCollectionGroup")
        End Get
        Set(ByVal value As EntityCollection(Of GroupCollectionGroup))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupCollectionGroup)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_Group", "GroupCollectionGroup", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Labels tied to this group are reached only through this collection, which the
    ''' RelationshipManager keys by the FK_StaticLabel_Group association.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_StaticLabel_Group", "StaticLabel")> _
    Public Property StaticLabel() As EntityCollection(Of StaticLabel)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of StaticLabel)("CynoDor_ProjektManagement.FK_StaticLabel_Group", "StaticLabel")
        End Get
        Set(ByVal value As EntityCollection(Of StaticLabel))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of StaticLabel)("CynoDor_ProjektManagement.FK_StaticLabel_Group", "StaticLabel", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The group's folder is a single reference. CompleteForImExport loads it through
    ''' GroupFolderReference before export.
    ''' </summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Group_GroupFolder", "GroupFolder")> _
    Public Property GroupFolder() As GroupFolder
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_Group_GroupFolder", "GroupFolder").Value
        End Get
        Set(ByVal value As GroupFolder)
            ' Setting Value links the group to a different folder, and setting Nothing detaches it
            ' from any folder.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_Group_GroupFolder", "GroupFolder").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This wrapper is what CompleteForImExport calls LazyLoad on. Reading GroupFolder before the
    ''' reference is loaded can return Nothing.
    ''' </summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property GroupFolderReference() As EntityReference(Of GroupFolder)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_Group_GroupFolder", "GroupFolder")
        End Get
        Set(ByVal value As EntityReference(Of GroupFolder))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_Group_GroupFolder", "GroupFolder", value)
            End If
        End Set
    End Property

#End Region

End Class
