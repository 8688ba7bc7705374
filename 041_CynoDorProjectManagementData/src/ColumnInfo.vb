' Defines the Entity Framework entity that stores one column's settings for a project-management
' table. It records the column's name, database type, .NET type, format, order and display and
' search flags, and links to its owning Table. A ColumnInfo is usually built from a Column, which
' also derives the .NET type name and format used by UpdateNetTypeAndFormat and compared in
' HasSameDbPropertiesAs. Equality goes by Name only, so a column can be matched against another
' ColumnInfo or a plain string. Every scalar setter raises the entity's change notifications so
' the object context can track edits.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports CynoDor.Contracts.Data

#Region "ColumnInfo"

''' <summary>
''' The class is an EF entity object in the CynoDor_ProjektManagement model, keyed by ColumnInfoID.
''' IsReference on the data contract keeps the two-way link with Table from repeating during
''' serialization.
''' </summary>
<Serializable(), EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="ColumnInfo"), DataContractAttribute(IsReference:=True)>
Public Class ColumnInfo
    Inherits EntityObject

#Region "Public Methods"

    Sub New()
    End Sub

    ''' <summary>
    ''' Copies the column's identity and type settings, and uses DefaultOrder as both the display
    ''' sequence and the index. NetType and Format are not set here; UpdateNetTypeAndFormat fills
    ''' them.
    ''' </summary>
    Sub New(col As Column)

        With col
            Name = .Name
            DataType = .DataType
            DataTypeDecimals = .DataTypeDecimalplaces
            DataTypeLength = .DataTypeLength
            SequenceNumber = .DefaultOrder
            Index = .DefaultOrder
        End With
    End Sub

    Public ReadOnly Property GetName As String
        Get
            ' Uses the user-facing DisplayName when one is set and falls back to the raw column
            ' Name when it is empty.
            Return If(DisplayName.IsEmpty(), Name, DisplayName)
        End Get
    End Property

    Public ReadOnly Property TableRelationAliasName As String
        Get
            ' A spatial column always reports the fixed alias "<Object>", whatever its names are;
            ' other columns use GetName.
            Return If(IsUsedSpatial(), "<Object>", GetName)
        End Get
    End Property

    Public ReadOnly Property Type As Type
        Get
            ' A spatial column resolves to GeomType regardless of NetType. Otherwise the stored
            ' full type name is resolved with Type.GetType, which returns Nothing for a name it
            ' cannot find. Without a NetType the column is typed as Object.
            If IsUsedSpatial Then
                Return New GeomType().GetType
            ElseIf NetType.IsNotNull Then
                Return Type.GetType(NetType)
            Else
                Return Type.GetType("System.Object")
            End If
        End Get
    End Property

    Public Sub UpdateNetTypeAndFormat()
        ' Recomputes NetType and Format from this entity's own DataType, length and decimals.
        UpdateNetTypeAndFormat(Me)
    End Sub

    Public Sub UpdateNetTypeAndFormat(col As ColumnInfo)
        ' Unset length or decimals are passed as 0, so a column with a Nothing DataTypeLength is
        ' handled like one with length 0.
        UpdateNetTypeAndFormat(col.DataType, col.DataTypeLength.GetValueOrDefault(), col.DataTypeDecimals.GetValueOrDefault())
    End Sub

    Public Sub UpdateNetTypeAndFormat(col As IColumn)
        UpdateNetTypeAndFormat(col.DataType, col.DataTypeLength, col.DataTypeDecimalplaces)
    End Sub

    ''' <summary>
    ''' Builds a temporary Column only to reuse its derivation of format and .NET type from the
    ''' database type, length and decimal places. Both results are copied onto this entity, and each
    ''' assignment raises change notifications.
    ''' </summary>
    Public Sub UpdateNetTypeAndFormat(ptype As String, typeLength As Integer, decimalplaces As Integer)
        Dim cci = New Column With {
            .DataType = ptype,
            .DataTypeLength = typeLength,
            .DataTypeDecimalplaces = decimalplaces
        }

        Format = cci.Format
        NetType = cci.Type.FullName
    End Sub

    ''' <summary>
    ''' Two ColumnInfo objects count as equal when their Names match; ID, type and flags are
    ''' ignored. Nothing is never equal to an instance.
    ''' </summary>
    Public Overloads Function Equals(col As ColumnInfo) As Boolean
        If ReferenceEquals(Nothing, col) Then
            Return False
        End If
        If ReferenceEquals(Me, col) Then
            Return True
        End If
        Return col.Name = Name
    End Function

    Public Overloads Function Equals(col As String) As Boolean
        ' Uses VB string equality, so a Name of Nothing matches an empty string.
        Return col = Name
    End Function

    ''' <summary>
    ''' Lets a string or a ColumnInfo be compared through the same call, for example to find a
    ''' column by name in a list. Any other object type, or Nothing, gives False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        If TypeOf obj Is String Then
            Return Equals(CType(obj, String))
        End If

        Dim col As ColumnInfo = TryCast(obj, ColumnInfo)
        Return col.IsNotNull AndAlso Equals(col)
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Returns True only when every database-relevant setting matches the given Column. These
    ''' settings are decimals, format, database type, length, derived .NET type name, and Index
    ''' against DefaultOrder. The primary-key flag is compared except for Task tables, and
    ''' SequenceNumber only when doResetOrder is set.
    ''' </summary>
    Public Function HasSameDbPropertiesAs(item As Column, tableType As Contracts.Gis.IGis.TableType, doResetOrder As Boolean) As Boolean

        ' DataTypeDecimals is nullable, so this comparison is Nothing rather than False when it is
        ' unset. The Nothing can carry through the following AndAlso steps.
        Dim flag = DataTypeDecimals = item.DataTypeDecimalplaces _
                   AndAlso Format = item.Format _
                   AndAlso DataType = item.DataType
        flag = flag AndAlso DataTypeLength = item.DataTypeLength
        flag = NetType = item.Type.FullName AndAlso
            flag AndAlso
            (If(Index = item.DefaultOrder, True, False))
        If tableType <> Contracts.Gis.IGis.TableType.Task Then
            flag = flag AndAlso IsPrimaryKey = item.IsPrimaryKey
        End If
        If doResetOrder Then
            flag = flag AndAlso SequenceNumber = item.DefaultOrder
        End If

        ' A result that stayed Nothing counts as a mismatch. Example: with DataTypeDecimals unset
        ' and every other field equal, flag is Nothing and the method returns False.
        Return If(flag, False)
    End Function

    ''' <summary>
    ''' Marks or unmarks the column as the table's geometry column. Marking gives it the display
    ''' name "OBJECT" and always includes it in queries.
    ''' </summary>
    Public Sub SetAsGeometry(flag As Boolean)
        If flag Then
            DisplayName = "OBJECT"
            IsSpatial = True
            IsIncludedInQuery = True
        Else
            ' Clearing the display name makes GetName fall back to Name again.
            DisplayName = String.Empty
            IsSpatial = False
            ' Only a column whose database type is geometry is taken out of queries. Any other
            ' column keeps its current IsIncludedInQuery value.
            If (DataTypeIsGeometry()) Then
                IsIncludedInQuery = False
            End If
        End If
    End Sub

#End Region

#Region "Neue Eigenschaften"

#Region "Properties"

    Public ReadOnly Property IsUsedSpatial As Boolean
        Get
            ' An unset IsSpatial counts as not spatial.
            Return IsSpatial.GetValueOrDefault()
        End Get
    End Property

    Public ReadOnly Property DataTypeIsGeometry As Boolean
        Get
            ' Matches the lower-cased DataType against the known geometry type names. DataType
            ' must be set, because ToLower on Nothing throws.
            Return DatabaseInfo.DataTypesGeometry.Contains(DataType.ToLower())
        End Get
    End Property

#End Region

#End Region

    #Region "Factory Method"

    ''' <summary>
    ''' Create a new ColumnInfo object.
    ''' </summary>
    Public Shared Function CreateColumnInfo(ByVal columnInfoID As Global.System.Guid, ByVal name As String, ByVal displayName As String, ByVal netType As String, ByVal dataType As String, ByVal sequenceNumber As Global.System.Int32) As ColumnInfo
        ' Fills exactly the properties that are not nullable in the model, plus the key, so the
        ' new entity can be saved. The key is not generated here; the caller supplies it.
        Dim colinfo As New ColumnInfo()
        colinfo.ColumnInfoID = columnInfoID
        colinfo.Name = name
        colinfo.DisplayName = displayName
        colinfo.NetType = netType
        colinfo.DataType = dataType
        colinfo.SequenceNumber = sequenceNumber
        Return colinfo
    End Function

    #End Region

#Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()>
    Public Property ColumnInfoID() As Global.System.Guid
        Get
            Return Me._ColumnInfoID
        End Get
        Set(value As Global.System.Guid)
            ' Unlike the other setters, the key setter only reports a change when the value
            ' actually differs.
            If (Me._ColumnInfoID <> value) Then
                Me.ReportPropertyChanging("ColumnInfoID")
                ' The key property has change notification around it. Assigning a different key to
                ' an entity that the context already tracks is expected to be rejected by Entity
                ' Framework.
                Me._ColumnInfoID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("ColumnInfoID")
            End If
        End Set
    End Property
    Private _ColumnInfoID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("Name")
            ' SetValidValue with isNullable False throws when given Nothing, so Name must always
            ' be assigned a string.
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()>
    Public Property DisplayName() As String
        Get
            Return Me._DisplayName
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("DisplayName")
            ' DisplayName is also non-nullable, so clearing it needs String.Empty, as
            ' SetAsGeometry does, rather than Nothing.
            Me._DisplayName = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("DisplayName")
        End Set
    End Property
    Private _DisplayName As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()>
    Public Property NetType() As String
        Get
            Return Me._NetType
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("NetType")
            ' NetType holds a full type name such as the one written by UpdateNetTypeAndFormat,
            ' and the Type property resolves it back to a type.
            Me._NetType = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("NetType")
        End Set
    End Property
    Private _NetType As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()>
    Public Property DataType() As String
        Get
            Return Me._DataType
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("DataType")
            ' DataType is the database type name that DataTypeIsGeometry and
            ' UpdateNetTypeAndFormat read.
            Me._DataType = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("DataType")
        End Set
    End Property
    Private _DataType As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property DataTypeLength() As Nullable(Of Global.System.Int32)
        Get
            Return Me._DataTypeLength
        End Get
        Set(value As Nullable(Of Global.System.Int32))
            Me.ReportPropertyChanging("DataTypeLength")
            ' A Nothing length is kept as Nothing here; only the ColumnInfo overload of
            ' UpdateNetTypeAndFormat maps it to 0.
            Me._DataTypeLength = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("DataTypeLength")
        End Set
    End Property
    Private _DataTypeLength As Nullable(Of Global.System.Int32)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property DataTypeDecimals() As Nullable(Of Global.System.Int32)
        Get
            Return Me._DataTypeDecimals
        End Get
        Set(value As Nullable(Of Global.System.Int32))
            Me.ReportPropertyChanging("DataTypeDecimals")
            Me._DataTypeDecimals = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("DataTypeDecimals")
        End Set
    End Property
    Private _DataTypeDecimals As Nullable(Of Global.System.Int32)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()>
    Public Property SequenceNumber() As Global.System.Int32
        Get
            Return Me._SequenceNumber
        End Get
        Set(value As Global.System.Int32)
            Me.ReportPropertyChanging("SequenceNumber")
            ' SequenceNumber is the display order; HasSameDbPropertiesAs compares it only when the
            ' order is being reset.
            Me._SequenceNumber = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("SequenceNumber")
        End Set
    End Property
    Private _SequenceNumber As Global.System.Int32

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property Format() As String
        Get
            Return Me._Format
        End Get
        Set(value As String)
            Me.ReportPropertyChanging("Format")
            ' Format is the one string property allowed to be Nothing.
            Me._Format = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Format")
        End Set
    End Property
    Private _Format As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property IsPrimaryKey() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._IsPrimaryKey
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("IsPrimaryKey")
            ' Nothing means unknown, and for non-Task tables HasSameDbPropertiesAs treats an
            ' unknown flag as a mismatch.
            Me._IsPrimaryKey = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("IsPrimaryKey")
        End Set
    End Property
    Private _IsPrimaryKey As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property IsIncludedInQuery() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._IsIncludedInQuery
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("IsIncludedInQuery")
            ' SetAsGeometry sets or clears this flag depending on whether the column is spatial
            ' and its database type.
            Me._IsIncludedInQuery = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("IsIncludedInQuery")
        End Set
    End Property
    Private _IsIncludedInQuery As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property IsForSearchDialog() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._IsForSearchDialog
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("IsForSearchDialog")
            Me._IsForSearchDialog = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("IsForSearchDialog")
        End Set
    End Property
    Private _IsForSearchDialog As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property IsForFileCard() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._IsForFileCard
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("IsForFileCard")
            Me._IsForFileCard = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("IsForFileCard")
        End Set
    End Property
    Private _IsForFileCard As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property IsForEqualitySearch() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._IsForEqualitySearch
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("IsForEqualitySearch")
            Me._IsForEqualitySearch = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("IsForEqualitySearch")
        End Set
    End Property
    Private _IsForEqualitySearch As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property HasHyperlink() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._HasHyperlink
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("HasHyperlink")
            Me._HasHyperlink = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("HasHyperlink")
        End Set
    End Property
    Private _HasHyperlink As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property HasFileLink() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._HasFileLink
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("HasFileLink")
            Me._HasFileLink = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("HasFileLink")
        End Set
    End Property
    Private _HasFileLink As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property HasPictureHeaderLink() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._HasPictureHeaderLink
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("HasPictureHeaderLink")
            Me._HasPictureHeaderLink = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("HasPictureHeaderLink")
        End Set
    End Property
    Private _HasPictureHeaderLink As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property IsSpatial() As Nullable(Of Global.System.Boolean)
        Get
            Return Me._IsSpatial
        End Get
        Set(value As Nullable(Of Global.System.Boolean))
            Me.ReportPropertyChanging("IsSpatial")
            ' Read through IsUsedSpatial, which treats Nothing as False, and written by
            ' SetAsGeometry.
            Me._IsSpatial = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("IsSpatial")
        End Set
    End Property
    Private _IsSpatial As Nullable(Of Global.System.Boolean)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()>
    Public Property Index() As Nullable(Of Global.System.Int32)
        Get
            Return Me._Index
        End Get
        Set(value As Nullable(Of Global.System.Int32))
            Me.ReportPropertyChanging("Index")
            ' Index starts out equal to DefaultOrder in the Column constructor and is compared
            ' with it again in HasSameDbPropertiesAs.
            Me._Index = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Index")
        End Set
    End Property
    Private _Index As Nullable(Of Global.System.Int32)


#End Region

#Region "Navigation Properties"

    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_ColumnInfo_Table", "Table")>
    Public Property Table() As Table
        Get
            ' The owning table is read through the relationship manager on the FK_ColumnInfo_Table
            ' relationship, role "Table". Setting it goes the same way, so both ends of the link
            ' stay consistent in the context.
            Return CType(Me, IEntityWithRelationships).
             RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnInfo_Table", "Table").Value
        End Get
        Set(value As Table)
            CType(Me, IEntityWithRelationships).
                RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnInfo_Table", "Table").Value = value
        End Set
    End Property

    <BrowsableAttribute(False), DataMemberAttribute()>
    Public Property TableReference() As EntityReference(Of Table)
        Get
            ' Exposes the reference object itself, so callers can check or load the related Table
            ' without going through Table.
            Return CType(Me, IEntityWithRelationships).
                RelationshipManager.GetRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnInfo_Table", "Table")
        End Get
        Set(value As EntityReference(Of Table))
            ' A Nothing reference is ignored. A non-empty one is attached with
            ' InitializeRelatedReference, which is used when the entity is deserialized.
            If (value IsNot Nothing) Then
                CType(Me, IEntityWithRelationships).
                    RelationshipManager.InitializeRelatedReference(Of Table)("CynoDor_ProjektManagement.FK_ColumnInfo_Table", "Table", value)
            End If
        End Set
    End Property

#End Region

End Class

#End Region
