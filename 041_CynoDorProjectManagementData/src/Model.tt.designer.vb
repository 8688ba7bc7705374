Imports System.Runtime.Serialization

<Global.System.Data.Entity.Core.Objects.DataClasses.EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="StaticLabel")>
<Serializable()>
<DataContract(IsReference:=True)>
Public Class StaticLabel
    Inherits Global.System.Data.Entity.Core.Objects.DataClasses.EntityObject

    #Region "Factory method"

    ''' <summary>
    ''' Create a new StaticLabel object.
    ''' </summary>
    ''' <param name="staticLabelID">Initial value of the StaticLabelID property.</param>
    ''' <param name="mapLayer">Initial value of the MapLayer property.</param>
    Public Shared Function CreateStaticLabel(ByVal staticLabelID As Global.System.Guid, ByVal mapLayer As String) As StaticLabel
        Dim staticLabel As New StaticLabel()
        staticLabel.StaticLabelID = staticLabelID
        staticLabel.MapLayer = mapLayer
        Return staticLabel
    End Function

    #End Region

    #Region "Primitive Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMember()>
    Public Property StaticLabelID() As Global.System.Guid
        Get
            Return Me._StaticLabelID
        End Get
        Set(ByVal value As Global.System.Guid)
            If Me._StaticLabelID <> value Then
                Me.ReportPropertyChanging("StaticLabelID")
                Me._StaticLabelID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("StaticLabelID")
            End If
        End Set
    End Property
    Private _StaticLabelID As Global.System.Guid

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMember()>
    Public Property MapLayer() As String
        Get
            Return Me._MapLayer
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("MapLayer")
            Me._MapLayer = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("MapLayer")
        End Set
    End Property
    Private _MapLayer As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property DataText() As String
        Get
            Return Me._DataText
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("DataText")
            Me._DataText = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("DataText")
        End Set
    End Property
    Private _DataText As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property DataMax() As Global.System.Nullable(Of Integer)
        Get
            Return Me._DataMax
        End Get
        Set(ByVal value As Global.System.Nullable(Of Integer))
            Me.ReportPropertyChanging("DataMax")
            Me._DataMax = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("DataMax")
        End Set
    End Property
    Private _DataMax As Global.System.Nullable(Of Integer)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property DataSelect() As String
        Get
            Return Me._DataSelect
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("DataSelect")
            Me._DataSelect = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("DataSelect")
        End Set
    End Property
    Private _DataSelect As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property DataShow() As Global.System.Nullable(Of Boolean)
        Get
            Return Me._DataShow
        End Get
        Set(ByVal value As Global.System.Nullable(Of Boolean))
            Me.ReportPropertyChanging("DataShow")
            Me._DataShow = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("DataShow")
        End Set
    End Property
    Private _DataShow As Global.System.Nullable(Of Boolean)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Sort() As Global.System.Nullable(Of Integer)
        Get
            Return Me._Sort
        End Get
        Set(ByVal value As Global.System.Nullable(Of Integer))
            Me.ReportPropertyChanging("Sort")
            Me._Sort = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Sort")
        End Set
    End Property
    Private _Sort As Global.System.Nullable(Of Integer)

    #End Region

    #Region "Navigation Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_StaticLabel_Group", "Group")>
    Public Property Group() As Group
        Get
            Return Me.GroupReference.Value
        End Get
        Set(ByVal value As Group)
            Me.GroupReference.Value = value
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(False)>
    <DataMember()>
    Public Property GroupReference() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Group)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_StaticLabel_Group", "Group")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Group))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_StaticLabel_Group", "Group", value)
            End If
        End Set
    End Property

    #End Region

End Class

<Global.System.Data.Entity.Core.Objects.DataClasses.EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="Synchronisation")>
<Serializable()>
<DataContract(IsReference:=True)>
Public Class Synchronisation
    Inherits Global.System.Data.Entity.Core.Objects.DataClasses.EntityObject

    #Region "Factory method"

    ''' <summary>
    ''' Create a new Synchronisation object.
    ''' </summary>
    ''' <param name="syncID">Initial value of the SyncID property.</param>
    Public Shared Function CreateSynchronisation(ByVal syncID As Integer) As Synchronisation
        Dim synchronisation As New Synchronisation()
        synchronisation.SyncID = syncID
        Return synchronisation
    End Function

    #End Region

    #Region "Primitive Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMember()>
    Public Property SyncID() As Integer
        Get
            Return Me._SyncID
        End Get
        Set(ByVal value As Integer)
            If Me._SyncID <> value Then
                Me.ReportPropertyChanging("SyncID")
                Me._SyncID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("SyncID")
            End If
        End Set
    End Property
    Private _SyncID As Integer

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ExportDate() As Global.System.Nullable(Of Date)
        Get
            Return Me._ExportDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            Me.ReportPropertyChanging("ExportDate")
            Me._ExportDate = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ExportDate")
        End Set
    End Property
    Private _ExportDate As Global.System.Nullable(Of Date)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ExportTime() As String
        Get
            Return Me._ExportTime
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("ExportTime")
            Me._ExportTime = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ExportTime")
        End Set
    End Property
    Private _ExportTime As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Folder() As String
        Get
            Return Me._Folder
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Folder")
            Me._Folder = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Folder")
        End Set
    End Property
    Private _Folder As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Description")
            Me._Description = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Group() As String
        Get
            Return Me._Group
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Group")
            Me._Group = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Group")
        End Set
    End Property
    Private _Group As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("UserName")
            Me._UserName = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("UserName")
        End Set
    End Property
    Private _UserName As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ImportDate() As Global.System.Nullable(Of Date)
        Get
            Return Me._ImportDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            Me.ReportPropertyChanging("ImportDate")
            Me._ImportDate = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ImportDate")
        End Set
    End Property
    Private _ImportDate As Global.System.Nullable(Of Date)

    #End Region

End Class

<Global.System.Data.Entity.Core.Objects.DataClasses.EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="TableMetaData")>
<Serializable()>
<DataContract(IsReference:=True)>
Public Class TableMetaData
    Inherits Global.System.Data.Entity.Core.Objects.DataClasses.EntityObject

    #Region "Factory method"

    ''' <summary>
    ''' Create a new TableMetaData object.
    ''' </summary>
    ''' <param name="tableMetaDataID">Initial value of the TableMetaDataID property.</param>
    ''' <param name="key">Initial value of the Key property.</param>
    ''' <param name="value">Initial value of the Value property.</param>
    Public Shared Function CreateTableMetaData(ByVal tableMetaDataID As Global.System.Guid, ByVal key As String, ByVal value As String) As TableMetaData
        Dim tableMetaData As New TableMetaData()
        tableMetaData.TableMetaDataID = tableMetaDataID
        tableMetaData.Key = key
        tableMetaData.Value = value
        Return tableMetaData
    End Function

    #End Region

    #Region "Primitive Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMember()>
    Public Property TableMetaDataID() As Global.System.Guid
        Get
            Return Me._TableMetaDataID
        End Get
        Set(ByVal value As Global.System.Guid)
            If Me._TableMetaDataID <> value Then
                Me.ReportPropertyChanging("TableMetaDataID")
                Me._TableMetaDataID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("TableMetaDataID")
            End If
        End Set
    End Property
    Private _TableMetaDataID As Global.System.Guid

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMember()>
    Public Property Key() As String
        Get
            Return Me._Key
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Key")
            Me._Key = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Key")
        End Set
    End Property
    Private _Key As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMember()>
    Public Property Value() As String
        Get
            Return Me._Value
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Value")
            Me._Value = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Value")
        End Set
    End Property
    Private _Value As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Category() As String
        Get
            Return Me._Category
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Category")
            Me._Category = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Category")
        End Set
    End Property
    Private _Category As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property CreatedBy() As String
        Get
            Return Me._CreatedBy
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("CreatedBy")
            Me._CreatedBy = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property CreatedDate() As Global.System.Nullable(Of Date)
        Get
            Return Me._CreatedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            Me.ReportPropertyChanging("CreatedDate")
            Me._CreatedDate = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("CreatedDate")
        End Set
    End Property
    Private _CreatedDate As Global.System.Nullable(Of Date)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ChangedBy() As String
        Get
            Return Me._ChangedBy
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("ChangedBy")
            Me._ChangedBy = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ChangedDate() As Global.System.Nullable(Of Date)
        Get
            Return Me._ChangedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Date))
            Me.ReportPropertyChanging("ChangedDate")
            Me._ChangedDate = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ChangedDate")
        End Set
    End Property
    Private _ChangedDate As Global.System.Nullable(Of Date)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Description")
            Me._Description = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String

    #End Region

    #Region "Navigation Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableMetaData_Table", "Table")>
    Public Property Table() As Table
        Get
            Return Me.TableReference.Value
        End Get
        Set(ByVal value As Table)
            Me.TableReference.Value = value
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(False)>
    <DataMember()>
    Public Property TableReference() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Table)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableMetaData_Table", "Table")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Table))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableMetaData_Table", "Table", value)
            End If
        End Set
    End Property

    #End Region

End Class

<Global.System.Data.Entity.Core.Objects.DataClasses.EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="TableRelation")>
<Serializable()>
<DataContract(IsReference:=True)>
Public Class TableRelation
    Inherits Global.System.Data.Entity.Core.Objects.DataClasses.EntityObject

    #Region "Factory method"

    ''' <summary>
    ''' Create a new TableRelation object.
    ''' </summary>
    ''' <param name="tableRelationID">Initial value of the TableRelationID property.</param>
    ''' <param name="relationType">Initial value of the RelationType property.</param>
    Public Shared Function CreateTableRelation(ByVal tableRelationID As Global.System.Guid, ByVal relationType As String) As TableRelation
        Dim tableRelation As New TableRelation()
        tableRelation.TableRelationID = tableRelationID
        tableRelation.RelationType = relationType
        Return tableRelation
    End Function

    #End Region

    #Region "Primitive Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMember()>
    Public Property TableRelationID() As Global.System.Guid
        Get
            Return Me._TableRelationID
        End Get
        Set(ByVal value As Global.System.Guid)
            If Me._TableRelationID <> value Then
                Me.ReportPropertyChanging("TableRelationID")
                Me._TableRelationID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("TableRelationID")
            End If
        End Set
    End Property
    Private _TableRelationID As Global.System.Guid

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property SourceColumn() As String
        Get
            Return Me._SourceColumn
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("SourceColumn")
            Me._SourceColumn = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("SourceColumn")
        End Set
    End Property
    Private _SourceColumn As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property DestinationColumn() As String
        Get
            Return Me._DestinationColumn
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("DestinationColumn")
            Me._DestinationColumn = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("DestinationColumn")
        End Set
    End Property
    Private _DestinationColumn As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMember()>
    Public Property RelationType() As String
        Get
            Return Me._RelationType
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("RelationType")
            Me._RelationType = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("RelationType")
        End Set
    End Property
    Private _RelationType As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Type() As String
        Get
            Return Me._Type
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Type")
            Me._Type = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Type")
        End Set
    End Property
    Private _Type As String

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property NoDeleteCascade() As Global.System.Nullable(Of Boolean)
        Get
            Return Me._NoDeleteCascade
        End Get
        Set(ByVal value As Global.System.Nullable(Of Boolean))
            Me.ReportPropertyChanging("NoDeleteCascade")
            Me._NoDeleteCascade = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("NoDeleteCascade")
        End Set
    End Property
    Private _NoDeleteCascade As Global.System.Nullable(Of Boolean)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Sort() As Global.System.Nullable(Of Integer)
        Get
            Return Me._Sort
        End Get
        Set(ByVal value As Global.System.Nullable(Of Integer))
            Me.ReportPropertyChanging("Sort")
            Me._Sort = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Sort")
        End Set
    End Property
    Private _Sort As Global.System.Nullable(Of Integer)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property CynoDorLinkID() As Global.System.Nullable(Of Integer)
        Get
            Return Me._CynoDorLinkID
        End Get
        Set(ByVal value As Global.System.Nullable(Of Integer))
            Me.ReportPropertyChanging("CynoDorLinkID")
            Me._CynoDorLinkID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("CynoDorLinkID")
        End Set
    End Property
    Private _CynoDorLinkID As Global.System.Nullable(Of Integer)

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property MultiJoin() As String
        Get
            Return Me._MultiJoin
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("MultiJoin")
            Me._MultiJoin = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("MultiJoin")
        End Set
    End Property
    Private _MultiJoin As String

    #End Region

    #Region "Navigation Properties"

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelation_Table", "Table")>
    Public Property SourceTable() As Table
        Get
            Return Me.SourceTableReference.Value
        End Get
        Set(ByVal value As Table)
            Me.SourceTableReference.Value = value
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(False)>
    <DataMember()>
    Public Property SourceTableReference() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Table)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableRelation_Table", "Table")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Table))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableRelation_Table", "Table", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelation_Table1", "Table")>
    Public Property DestinationTable() As Table
        Get
            Return Me.DestinationTableReference.Value
        End Get
        Set(ByVal value As Table)
            Me.DestinationTableReference.Value = value
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(False)>
    <DataMember()>
    Public Property DestinationTableReference() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Table)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableRelation_Table1", "Table")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityReference(Of Table))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_TableRelation_Table1", "Table", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Macro_TableRelation", "Macro")>
    Public Property Macro() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of Macro)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Macro)("CynoDor_ProjektManagement.FK_Macro_TableRelation", "Macro")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of Macro))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Macro)("CynoDor_ProjektManagement.FK_Macro_TableRelation", "Macro", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelationLink_Child", "TableRelationLink")>
    Public Property TableRelationLink() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of TableRelationLink)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableRelationLink)("CynoDor_ProjektManagement.FK_TableRelationLink_Child", "TableRelationLink")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of TableRelationLink))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableRelationLink)("CynoDor_ProjektManagement.FK_TableRelationLink_Child", "TableRelationLink", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' No Metadata Documentation available.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>
    <Global.System.Xml.Serialization.SoapIgnoreAttribute()>
    <DataMember()>
    <Global.System.Data.Entity.Core.Objects.DataClasses.EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelationLink_Parent", "TableRelationLink")>
    Public Property TableRelationLink1() As Global.System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of TableRelationLink)
        Get
            Return CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableRelationLink)("CynoDor_ProjektManagement.FK_TableRelationLink_Parent", "TableRelationLink")
        End Get
        Set(ByVal value As Global.System.Data.Entity.Core.Objects.DataClasses.EntityCollection(Of TableRelationLink))
            If value IsNot Nothing Then
                CType(Me, Global.System.Data.Entity.Core.Objects.DataClasses.IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableRelationLink)("CynoDor_ProjektManagement.FK_TableRelationLink_Parent", "TableRelationLink", value)
            End If
        End Set
    End Property

    #End Region

End Class
