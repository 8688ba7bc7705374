' Entity for the model's GroupFolder type: a named, ordered folder that holds Groups, carries
' key/value GroupFolderMetaData rows and can nest under another GroupFolder. Its scalars are a
' GUID key, a required Name and an integer Order, and each follows the EntityObject sequence of
' report-changing, validate, store and report-changed, so the change tracker sees every edit. All
' four navigation properties read and write through the inherited relationship manager. The
' self-referencing association FK_GroupFolder_GroupFolder appears twice, as the children
' collection GroupFolders and as the single Parent, so a change made on one side shows on the
' other.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' Entity mapped to the GroupFolder type of the CynoDor_ProjektManagement model. IsReference:=True
''' makes the data contract serializer write a shared object once and refer back to it, so the
''' Parent and GroupFolders cycle does not recurse endlessly.
''' </summary>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GroupFolder")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class GroupFolder
    Inherits EntityObject
#Region "Factory Method"

    ''' <summary>
    ''' Create a new GroupFolder object.
    ''' </summary>
    ''' <param name="groupFolderID">Initial value of GroupFolderID.</param>
    ''' <param name="name">Initial value of Name.</param>
    ''' <param name="order">Initial value of Order.</param>
    Public Shared Function CreateGroupFolder(groupFolderID As Guid, name As String, order As Integer) As GroupFolder
        ' Name passes SetValidValue(value, False), so a Nothing name raises a ConstraintException
        ' from this factory; order is stored as given.
        Dim newGroupFolder As New GroupFolder()
        newGroupFolder.GroupFolderID = groupFolderID
        newGroupFolder.Name = name
        newGroupFolder.Order = order
        Return newGroupFolder
    End Function

#End Region
#Region "Primitive Properties"


    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupFolderID As Guid
        Get
            Return _GroupFolderID
        End Get
        Set

            ' This is the key guard: an unchanged GUID is neither reported nor written.
            If (_GroupFolderID <> value) Then
                ReportPropertyChanging("GroupFolderID")
                _GroupFolderID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupFolderID")
            End If
        End Set
    End Property
    Private _GroupFolderID As Guid


    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set

            ReportPropertyChanging("Name")
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String


    ''' <summary>
    ''' Order is a plain Integer with no range check in the setter, so any value, negative included,
    ''' is stored, and nothing here keeps it unique or gap-free among sibling folders.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Order As Integer
        Get
            Return _Order
        End Get
        Set

            ' There is no equality check here, so writing the same Order again still raises both
            ' notifications.
            ReportPropertyChanging("Order")
            _Order = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Order")
        End Set
    End Property
    Private _Order As Integer

#End Region
#Region "Navigation Properties"


    ''' <summary>
    ''' These are the Groups in this folder, the many end of FK_Group_GroupFolder; the role string
    ''' "Group" selects that end, with the folder at the other.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Group_GroupFolder", "Group")>
    Public Property Groups As EntityCollection(Of Group)
        Get
            ' Adding a Group here records the link in the relationship manager, so the Group's end
            ' of FK_Group_GroupFolder points back to this folder.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Group)("CynoDor_ProjektManagement.FK_Group_GroupFolder", "Group")
        End Get
        Set

            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Group)("CynoDor_ProjektManagement.FK_Group_GroupFolder", "Group", value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' These are the metadata rows of this folder; each row's GroupFolder property is the other
    ''' end, so adding row m here makes m.GroupFolder return this folder.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupFolderMetaData_GroupFolder", "GroupFolderMetaData")>
    Public Property GroupFolderMetaData As EntityCollection(Of GroupFolderMetaData)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupFolderMetaData)("CynoDor_ProjektManagement.FK_GroupFolderMetaData_GroupFolder", "GroupFolderMetaData")
        End Get
        Set

            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupFolderMetaData)("CynoDor_ProjektManagement.FK_GroupFolderMetaData_GroupFolder", "GroupFolderMetaData", value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' These are the child folders. Role GroupFolder1 is the child end of the self-association and
    ''' role GroupFolder, used by Parent, is the parent end; these two role strings alone decide
    ''' which side is which.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupFolder_GroupFolder", "GroupFolder1")>
    Public Property GroupFolders As EntityCollection(Of GroupFolder)
        Get
            ' For example, after p.GroupFolders.Add(c), c.Parent returns p, and setting c.Parent =
            ' Nothing takes c out of p.GroupFolders.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolder_GroupFolder", "GroupFolder1")
        End Get
        Set

            ' Nothing is skipped, so assignment never drops an existing children collection.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolder_GroupFolder", "GroupFolder1", value)
            End If
        End Set
    End Property


    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupFolder_GroupFolder", "GroupFolder")>
    Public Property Parent As GroupFolder
        Get
            ' The getter returns Nothing for a folder that has no parent.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolder_GroupFolder", "GroupFolder").Value
        End Get
        Set

            ' Assigning a folder moves this one under it: this folder leaves the old parent's
            ' GroupFolders and joins the new parent's collection.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolder_GroupFolder", "GroupFolder").Value = value
        End Set
    End Property


    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property ParentReference As EntityReference(Of GroupFolder)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolder_GroupFolder", "GroupFolder")
        End Get
        Set

            ' A Nothing EntityReference is ignored; only a supplied one goes to
            ' InitializeRelatedReference.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolder_GroupFolder", "GroupFolder", value)
            End If
        End Set
    End Property

#End Region
End Class
