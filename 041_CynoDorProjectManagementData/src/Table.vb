' Entity Framework entity for one table record in the CynoDor_ProjektManagement model, carrying
' scalar columns, relationship navigation, sorting and a lookup of the table's geometry column.
' Every scalar setter brackets its write with ReportPropertyChanging and ReportPropertyChanged so
' the context can track edits, while each navigation property resolves through the
' RelationshipManager by its association name. Sorting and ToString go by AliasInternal, but
' DisplayName falls back to NameInternal. Order is both the position of the table within its Group
' and the mappability flag that IsMappable and SetOrderByMappability read and write.
' GetGeometryColumnName resolves a database handle from the related DatabasePath on first use and
' keeps it in _iDb for later calls.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports CynoDor.Extensions
Imports CynoDor.Res

''' <summary>
''' The namespace and type name in EdmEntityTypeAttribute must match the conceptual model, or the
''' context cannot map this class. IsReference on the data contract makes the serializer keep object
''' identity, which the cycles through Group and the collections need.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="Table")>
<DataContractAttribute(IsReference:=True)>
Public Class Table
    Inherits EntityObject
    Implements IComparable(Of Table), IComparable

    ''' <summary>
    ''' Ordinal comparison of aliases, so case and culture are ignored and "B" sorts before "a". A
    ''' null alias sorts before any non-null one, and two null aliases compare equal; NameInternal
    ''' is never consulted here. A Nothing argument throws when its alias is read.
    ''' </summary>
    Public Overloads Function CompareTo(tbl As Table) As Integer Implements IComparable(Of Table).CompareTo
        Return String.Compare(Me.AliasInternal, tbl.AliasInternal, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Compares this alias with the argument's ToString result. For a Table argument that is its
    ''' alias, so the result matches the typed overload; any other object is compared by its own
    ''' string form, and Nothing throws.
    ''' </summary>
    Public Overloads Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Return String.Compare(Me.AliasInternal, obj.ToString(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns the alias, not DisplayName, so a table without an alias yields Nothing here.
    ''' </summary>
    Public Overrides Function ToString() As String
        With Me
            Return .AliasInternal
        End With
    End Function

    ''' <summary>
    ''' Database handle created on the first GetGeometryColumnName call that passes the DatabasePath
    ''' check, then reused for the life of this object; a later change of DatabasePath does not
    ''' replace it.
    ''' </summary>
    Private _iDb As Contracts.Data.IDatabase

    ''' <summary>
    ''' Yields String.Empty unless the IsNotNull check on DatabasePath passes. Otherwise it asks
    ''' DatabaseInfo for the geometry column of the table named by DbName (the internal name, not
    ''' the alias) in Schema, using the cached handle.
    ''' </summary>
    Public Function GetGeometryColumnName() As String
        If Me.DatabasePath.IsNotNull Then
            If _iDb.IsNull Then _iDb = DatabaseInfo.GetDb(Me.DatabasePath, Nothing)
            Return DatabaseInfo.GetMiGeometryColumn(Me.DbName, Me.Schema, _iDb)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Example: alias "Roads" with name "tbl_str" gives "Roads"; when the alias counts as empty
    ''' under IsEmpty, the result is "tbl_str". NotMapped keeps this computed value out of the
    ''' model.
    ''' </summary>
    <NotMapped()>
    Public ReadOnly Property DisplayName As String
        Get
            Return If(Me.AliasInternal.IsEmpty(), Me.NameInternal(), Me.AliasInternal())
        End Get
    End Property

    ''' <summary>
    ''' Another name for NameInternal: setting it runs that property's setter, so change
    ''' notifications fire and a null value is rejected the same way.
    ''' </summary>
    <NotMapped()>
    Public Property DbName() As String
        Get
            Return Me.NameInternal()
        End Get
        Set(ByVal value As String)
            Me.NameInternal() = value
        End Set
    End Property

    ''' <summary>
    ''' Order doubles as the mapping flag: above zero is mappable, zero is not. A negative value
    ''' counts as not mappable and is left alone by SetOrderByMappability.
    ''' </summary>
    Public Function IsMappable() As Boolean
        ' Reads only the Order value, so no related data is loaded.
        Return Me.Order > 0
    End Function

    ''' <summary>
    ''' Returns a German status line, indented and ending in a newline, only when the state actually
    ''' changes, and an empty string otherwise, so callers can concatenate the results of many
    ''' tables into one report.
    ''' </summary>
    Public Function SetOrderByMappability(isMappable As Boolean) As String
        Dim info = String.Empty
        If isMappable Then
            ' Only an Order of exactly zero is promoted. A table that is already mappable keeps
            ' its position, and a negative Order is not changed either.
            If Me.Order = 0 Then
                Dim maxOrder = 0
                ' The group and its table collection go through LazyLoad before the maximum is
                ' taken, so the maximum is computed over the group's whole collection rather than
                ' just the part already in memory. This path needs the table to belong to a Group;
                ' otherwise Me.Group is Nothing and the next line throws.
                Me.GroupReference.LazyLoad()
                Me.Group.Table.LazyLoad()
                ' The Count guard avoids Max on an empty sequence, which would throw. Example:
                ' siblings with Order 0, 3 and 5 give maxOrder 5, so this table becomes 6. Gaps
                ' are never closed: orders 1, 2 and 3 with 2 switched off leave 1 and 3, and the
                ' next table switched on gets 4.
                If Me.Group.Table.Count > 0 Then maxOrder = (From t In Me.Group.Table Select t.Order).Max()
                Me.Order = maxOrder + 1
                info = $"  Die Tabelle ist jetzt kartierbar.{Environment.NewLine}"
            End If
        Else
            ' Switching off only touches a positive Order, so zero and negative values stay as
            ' they are.
            If Me.Order > 0 Then
                Me.Order = 0
                info = $"  Die Tabelle ist jetzt nicht mehr kartierbar.{Environment.NewLine}"
            End If
        End If
        Return info
    End Function

    ''' <summary>
    ''' Factory that sets the three non-nullable columns. It is the only way shown to set TableID
    ''' from outside, since that setter is private. Each assignment goes through the property
    ''' setters and so raises change notifications.
    ''' </summary>
    Public Shared Function CreateTable(tableID As System.Guid, nameInternal As String, order As Integer) As Table
        Return New Table With {.TableID = tableID, .NameInternal = nameInternal, .Order = order}
    End Function

    Private _TableID As System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property TableID() As System.Guid
        Get
            Return _TableID
        End Get
        Private Set(ByVal value As System.Guid)
            ' Unlike the other setters, this one reports a change only when the key really
            ' differs, so assigning the current key is silent.
            If (_TableID <> value) Then
                ReportPropertyChanging("TableID")
                _TableID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("TableID")
            End If
        End Set
    End Property

    Private _NameInternal As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property NameInternal() As String
        Get
            Return _NameInternal
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("NameInternal")
            ' SetValidValue with isNullable False makes a null name throw instead of being stored,
            ' matching IsNullable:=False on the attribute.
            _NameInternal = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("NameInternal")
        End Set
    End Property

    Private _AliasInternal As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property AliasInternal() As String
        Get
            Return _AliasInternal
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("AliasInternal")
            ' The nullable variant of SetValidValue lets a null alias through; DisplayName and the
            ' comparisons above must cope with that case.
            _AliasInternal = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("AliasInternal")
        End Set
    End Property

    Private _FileName As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("FileName")
            _FileName = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("FileName")
        End Set
    End Property

    Private _Thematic As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Thematic() As String
        Get
            Return _Thematic
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Thematic")
            _Thematic = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Thematic")
        End Set
    End Property

    ''' <summary>
    ''' Besides the group position, the sign of this value is the mappability flag read by
    ''' IsMappable and written by SetOrderByMappability.
    ''' </summary>
    Private _Order As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Order() As Integer
        Get
            Return _Order
        End Get
        Set(ByVal value As Integer)
            ReportPropertyChanging("Order")
            _Order = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Order")
        End Set
    End Property

    Private _Style As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Style() As String
        Get
            Return _Style
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Style")
            _Style = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Style")
        End Set
    End Property

    ''' <summary>
    ''' Brackets are needed because ReadOnly is a Visual Basic keyword. Here Nothing, True and False
    ''' are three distinct stored states.
    ''' </summary>
    Private _ReadOnly As Nullable(Of Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property [ReadOnly]() As Nullable(Of Boolean)
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            ReportPropertyChanging("ReadOnly")
            _ReadOnly = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ReadOnly")
        End Set
    End Property

    Private _Hide As Nullable(Of Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Hide() As Nullable(Of Boolean)
        Get
            Return _Hide
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            ReportPropertyChanging("Hide")
            _Hide = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Hide")
        End Set
    End Property

    Private _CreatedBy As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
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

    Private _CreatedDate As Nullable(Of DateTime)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedDate() As Nullable(Of DateTime)
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ReportPropertyChanging("CreatedDate")
            _CreatedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CreatedDate")
        End Set
    End Property

    Private _ChangedBy As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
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

    Private _ChangedDate As Nullable(Of DateTime)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedDate() As Nullable(Of DateTime)
        Get
            Return _ChangedDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ReportPropertyChanging("ChangedDate")
            _ChangedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ChangedDate")
        End Set
    End Property

    Private _Schema As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Schema() As String
        Get
            Return _Schema
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Schema")
            _Schema = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Schema")
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the Value of the FK_Table_Group reference. Assigning Nothing removes the
    ''' relationship rather than clearing a column.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Table_Group", "Group")>
    Public Property Group() As Group
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_Table_Group", "Group").Value
        End Get
        Set(ByVal value As Group)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_Table_Group", "Group").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the reference object itself, for example to load or attach the group. The setter
    ''' ignores Nothing, so deserializing an empty member does not reinitialize the relationship.
    ''' </summary>
    <Browsable(False)>
    <DataMemberAttribute()>
    Public Property GroupReference() As EntityReference(Of Group)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_Table_Group", "Group")
        End Get
        Set(ByVal value As EntityReference(Of Group))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Group)("CynoDor_ProjektManagement.FK_Table_Group", "Group", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Group, over the FK_Table_DatabasePath association. GetGeometryColumnName
    ''' depends on this value being present.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Table_DatabasePath", "DatabasePath")>
    Public Property DatabasePath() As DatabasePath
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of DatabasePath)("CynoDor_ProjektManagement.FK_Table_DatabasePath", "DatabasePath").Value
        End Get
        Set(ByVal value As DatabasePath)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of DatabasePath)("CynoDor_ProjektManagement.FK_Table_DatabasePath", "DatabasePath").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Reference object behind DatabasePath. As with GroupReference, a Nothing value is ignored by
    ''' the setter.
    ''' </summary>
    <Browsable(False)>
    <DataMemberAttribute()>
    Public Property DatabasePathReference() As EntityReference(Of DatabasePath)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of DatabasePath)("CynoDor_ProjektManagement.FK_Table_DatabasePath", "DatabasePath")
        End Get
        Set(ByVal value As EntityReference(Of DatabasePath))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of DatabasePath)("CynoDor_ProjektManagement.FK_Table_DatabasePath", "DatabasePath", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern, over the FK_Table_FilePath association.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Table_FilePath", "FilePath")>
    Public Property FilePath() As FilePath
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Table_FilePath", "FilePath").Value
        End Get
        Set(ByVal value As FilePath)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Table_FilePath", "FilePath").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Reference object behind FilePath. A Nothing value is ignored by the setter.
    ''' </summary>
    <Browsable(False)>
    <DataMemberAttribute()>
    Public Property FilePathReference() As EntityReference(Of FilePath)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Table_FilePath", "FilePath")
        End Get
        Set(ByVal value As EntityReference(Of FilePath))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Table_FilePath", "FilePath", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live EntityCollection, so adding an item or removing one changes the
    ''' relationship itself. The setter only initializes the collection and ignores Nothing, which
    ''' lets deserialization attach a collection once.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableMetaData_Table", "TableMetaData")>
    Public Property TableMetaData() As EntityCollection(Of TableMetaData)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableMetaData)("CynoDor_ProjektManagement.FK_TableMetaData_Table", "TableMetaData")
        End Get
        Set(ByVal value As EntityCollection(Of TableMetaData))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableMetaData)("CynoDor_ProjektManagement.FK_TableMetaData_Table", "TableMetaData", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' TableRelation reaches Table through two separate associations, FK_TableRelation_Table here
    ''' and FK_TableRelation_Table1 below. A relation therefore appears in this collection or the
    ''' next one depending on which association links it to this table.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelation_Table", "TableRelation")>
    Public Property TableRelation() As EntityCollection(Of TableRelation)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelation_Table", "TableRelation")
        End Get
        Set(ByVal value As EntityCollection(Of TableRelation))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelation_Table", "TableRelation", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Second association to TableRelation; it is kept apart from TableRelation by its association
    ''' name only, since both use the role name "TableRelation".
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableRelation_Table1", "TableRelation")>
    Public Property TableRelation1() As EntityCollection(Of TableRelation)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelation_Table1", "TableRelation")
        End Get
        Set(ByVal value As EntityCollection(Of TableRelation))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableRelation)("CynoDor_ProjektManagement.FK_TableRelation_Table1", "TableRelation", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Live collection over FK_ColumnMetaData_Table; the setter follows the same Nothing-ignoring
    ''' initialization as the others.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_ColumnMetaData_Table", "ColumnMetaData")>
    Public Property ColumnMetaData() As EntityCollection(Of ColumnMetaData)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of ColumnMetaData)("CynoDor_ProjektManagement.FK_ColumnMetaData_Table", "ColumnMetaData")
        End Get
        Set(ByVal value As EntityCollection(Of ColumnMetaData))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of ColumnMetaData)("CynoDor_ProjektManagement.FK_ColumnMetaData_Table", "ColumnMetaData", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Live collection over FK_TableStyle_Table. It is a separate relationship from the nullable
    ''' Style string column above, and nothing in this class keeps the two in step.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_TableStyle_Table", "TableStyle")>
    Public Property TableStyle() As EntityCollection(Of TableStyle)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of TableStyle)("CynoDor_ProjektManagement.FK_TableStyle_Table", "TableStyle")
        End Get
        Set(ByVal value As EntityCollection(Of TableStyle))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of TableStyle)("CynoDor_ProjektManagement.FK_TableStyle_Table", "TableStyle", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Live collection over FK_ColumnInfo_Table, initialized the same way as the other collections.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_ColumnInfo_Table", "ColumnInfo")>
    Public Property ColumnInfo() As EntityCollection(Of ColumnInfo)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of ColumnInfo)("CynoDor_ProjektManagement.FK_ColumnInfo_Table", "ColumnInfo")
        End Get
        Set(ByVal value As EntityCollection(Of ColumnInfo))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of ColumnInfo)("CynoDor_ProjektManagement.FK_ColumnInfo_Table", "ColumnInfo", value)
            End If
        End Set
    End Property

End Class
