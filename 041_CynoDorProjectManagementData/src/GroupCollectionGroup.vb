' Entity for the model's GroupCollectionGroup type: a link row with its own GUID key that joins
' one Group to one GroupCollection. Its only scalar, the key, is set through
' CreateGroupCollectionGroup and is reported to the change tracker only when it actually changes.
' The Group and GroupCollection ends are kept by the relationship manager inherited from
' EntityObject, not in fields. Because GroupCollection.GroupCollectionGroup uses the same
' association, setting the GroupCollection end here also updates that collection on the other
' side.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GroupCollectionGroup")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Public Class GroupCollectionGroup
    Inherits EntityObject

#Region "Factory Method"

    ''' <summary>
    ''' Create a new GroupCollectionGroup object.
    ''' </summary>
    ''' <param name="groupCollectionGroupID">Initial value of GroupCollectionGroupID.</param>
    Public Shared Function CreateGroupCollectionGroup(groupCollectionGroupID As Guid) As GroupCollectionGroup
        ' Only the key is filled in; Group and GroupCollection stay unset until assigned through
        ' the navigation properties or their Reference counterparts.
        Dim newGroupCollectionGroup As New GroupCollectionGroup()
        newGroupCollectionGroup.GroupCollectionGroupID = groupCollectionGroupID
        Return newGroupCollectionGroup
    End Function

#End Region
#Region "Primitive Properties"


    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GroupCollectionGroupID As Guid
        Get
            Return _GroupCollectionGroupID
        End Get
        Set

            ' Reassigning the current GUID is skipped entirely, so no change notifications are
            ' raised for it.
            If (_GroupCollectionGroupID <> value) Then
                ReportPropertyChanging("GroupCollectionGroupID")
                _GroupCollectionGroupID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GroupCollectionGroupID")
            End If
        End Set
    End Property
    Private _GroupCollectionGroupID As Guid

#End Region
#Region "Navigation Properties"


    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollectionGroup_Group", "Group")>
    Public Property Group As Group
        Get
            ' The getter returns the Group at the far end of FK_GroupCollectionGroup_Group, or
            ' Nothing when none is related.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_Group", "Group").Value
        End Get
        Set

            ' Setting a Group here links this row to it; setting Nothing unlinks it.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_Group", "Group").Value = value
        End Set
    End Property

    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupReference As EntityReference(Of Group)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_Group", "Group")
        End Get
        Set

            ' Nothing is ignored, so this property cannot clear the link; assigning Nothing to
            ' Group does that.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_Group", "Group", value)
            End If
        End Set
    End Property


    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupCollectionGroup_GroupCollection", "GroupCollection")>
    Public Property GroupCollection As GroupCollection
        Get
            ' The getter reads the GroupCollection end of FK_GroupCollectionGroup_GroupCollection;
            ' for example, after gc.GroupCollectionGroup.Add(row), row.GroupCollection returns gc.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_GroupCollection", "GroupCollection").Value
        End Get
        Set

            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_GroupCollection", "GroupCollection").Value = value
        End Set
    End Property

    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property GroupCollectionReference As EntityReference(Of GroupCollection)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_GroupCollection", "GroupCollection")
        End Get
        Set

            ' This has the same null guard as GroupReference: only a non-Nothing EntityReference
            ' reaches InitializeRelatedReference.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of GroupCollection)("CynoDor_ProjektManagement.FK_GroupCollectionGroup_GroupCollection", "GroupCollection", value)
            End If
        End Set
    End Property

#End Region
End Class
