' Entity for the model's GroupFolderMetaData type: one key/value entry attached to a GroupFolder,
' with an optional Category and Description. CreateGroupFolderMetaData fills the GUID key and the
' required Key and Value. Every setter reports the change before and after storing the validated
' value, so the change tracker and property-change listeners follow edits. The owning folder is
' held by the inherited relationship manager under FK_GroupFolderMetaData_GroupFolder, which
' GroupFolder.GroupFolderMetaData reads from the other side.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GroupFolderMetaData")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class GroupFolderMetaData
    Inherits EntityObject
#Region "Factory Method"

    ''' <summary>
    ''' Create a new GroupFolderMetaData object.
    ''' </summary>
    ''' <param name="groupFolderMetaDataID">Initial value of GroupFolderMetaDataID.</param>
    ''' <param name="key">Initial value of Key.</param>
    ''' <param name="value">Initial value of Value.</param>
    Public Shared Function CreateGroupFolderMetaData(groupFolderMetaDataID As Guid, key As String, value As String) As GroupFolderMetaData
        ' Key and Value are set through their properties, so either being Nothing raises a
        ' ConstraintException; the folder link is left empty and has to be made separately.
        Dim newGroupFolderMetaData As New GroupFolderMetaData()
        newGroupFolderMetaData.GroupFolderMetaDataID = groupFolderMetaDataID
        newGroupFolderMetaData.Key = key
        newGroupFolderMetaData.Value = value
        Return newGroupFolderMetaData
    End Function

#End Region
#Region "Primitive Properties"


    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupFolderMetaDataID As Guid
        Get
            Return _GroupFolderMetaDataID
        End Get
        Set

            ' Only a different GUID is reported and stored.
            If (_GroupFolderMetaDataID <> value) Then
                ReportPropertyChanging("GroupFolderMetaDataID")
                _GroupFolderMetaDataID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupFolderMetaDataID")
            End If
        End Set
    End Property
    Private _GroupFolderMetaDataID As Guid


    ''' <summary>
    ''' Key has no uniqueness check here, so as far as this class is concerned two rows of the same
    ''' folder may carry the same Key.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key As String
        Get
            Return _Key
        End Get
        Set

            ReportPropertyChanging("Key")
            _Key = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Key")
        End Set
    End Property
    Private _Key As String


    ''' <summary>
    ''' Inside this property's setter, the implicit parameter "value" shadows the property named
    ''' Value, so "value" is the incoming string and _Value is the stored one.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set

            ReportPropertyChanging("Value")
            _Value = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Value")
        End Set
    End Property
    Private _Value As String


    ''' <summary>
    ''' Passing True tells SetValidValue to accept Nothing, which matches IsNullable:=True.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Category As String
        Get
            Return _Category
        End Get
        Set

            ReportPropertyChanging("Category")
            _Category = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Category")
        End Set
    End Property
    Private _Category As String


    ''' <summary>
    ''' Description likewise may be Nothing, because it is passed to SetValidValue with True.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set

            ReportPropertyChanging("Description")
            _Description = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String

#End Region
#Region "Navigation Properties"


    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupFolderMetaData_GroupFolder", "GroupFolder")>
    Public Property GroupFolder As GroupFolder
        Get
            ' The getter returns the owning folder, or Nothing while this row is not linked to
            ' one.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolderMetaData_GroupFolder", "GroupFolder").Value
        End Get
        Set

            ' Setting a folder moves this row into that folder's GroupFolderMetaData collection
            ' and out of any previous folder's collection.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolderMetaData_GroupFolder", "GroupFolder").Value = value
        End Set
    End Property

    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupFolderReference As EntityReference(Of GroupFolder)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolderMetaData_GroupFolder", "GroupFolder")
        End Get
        Set

            ' Nothing is ignored; assigning Nothing to GroupFolder is what detaches the row from
            ' its folder.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of GroupFolder)("CynoDor_ProjektManagement.FK_GroupFolderMetaData_GroupFolder", "GroupFolder", value)
            End If
        End Set
    End Property

#End Region
End Class
