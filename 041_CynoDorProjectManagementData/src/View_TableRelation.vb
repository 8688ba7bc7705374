' Maps the View_TableRelation store view as an Entity Framework entity that describes one relation
' between a source table and a destination table. Its entity key is the three strings SourceTable,
' DestinationTable and RelationType. The column names, the join and type strings, the
' delete-cascade flag, the sort order and the link number are optional. The factory fills exactly
' the key, and only the key setters compare before notifying, so the other properties report every
' assignment.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="View_TableRelation")>
<DataContractAttribute(IsReference:=True)>
Partial Public Class View_TableRelation
    Inherits EntityObject

    Private _SourceTable As String
    Private _DestinationTable As String
    Private _DestinationColumn As String
    Private _RelationType As String
    Private _MultiJoin As String
    Private _Type As String
    Private _NoDeleteCascade As Global.System.Nullable(Of Boolean)
    Private _Sort As Global.System.Nullable(Of Integer)
    Private _CynoDorLinkID As Global.System.Nullable(Of Integer)
    Private _SourceColumn As String

    ''' <summary>
    ''' For example, CreateView_TableRelation("Orders", "Customers", "1:n") returns an entity whose
    ''' SourceColumn, DestinationColumn, Sort and other optional members remain Nothing until
    ''' assigned through their setters.
    ''' </summary>
    Public Shared Function CreateView_TableRelation(sourceTable As String, destinationTable As String, relationType As String) As View_TableRelation
        Dim relation As View_TableRelation = New View_TableRelation
        relation.SourceTable = sourceTable
        relation.DestinationTable = destinationTable
        relation.RelationType = relationType
        Return relation
    End Function

#Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property SourceTable() As String
        Get
            Return _SourceTable
        End Get
        Set(value As String)
            ' The equality test stops a same-value assignment from reaching
            ' ReportPropertyChanging, which would raise an exception for a key member of an entity
            ' attached to a context; a different value still goes through.
            If (_SourceTable <> value) Then
                ReportPropertyChanging("SourceTable")
                ' False makes SetValidValue throw when Nothing reaches it, which leaves the
                ' previous key value in place.
                _SourceTable = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("SourceTable")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property DestinationTable() As String
        Get
            Return _DestinationTable
        End Get
        Set(value As String)
            If (_DestinationTable <> value) Then
                ReportPropertyChanging("DestinationTable")
                _DestinationTable = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("DestinationTable")
            End If
        End Set
    End Property

    ''' <summary>
    ''' DestinationColumn is mapped with IsNullable:=True and is not a key, so Nothing is a legal
    ''' value and every assignment raises both notifications.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property DestinationColumn() As String
        Get
            Return _DestinationColumn
        End Get
        Set(value As String)
            ReportPropertyChanging("DestinationColumn")
            _DestinationColumn = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("DestinationColumn")
        End Set
    End Property

    ''' <summary>
    ''' RelationType is the third key part, so two rows with the same tables but a different
    ''' relation type are distinct entities.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property RelationType() As String
        Get
            Return _RelationType
        End Get
        Set(value As String)
            If (_RelationType <> value) Then
                ReportPropertyChanging("RelationType")
                _RelationType = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("RelationType")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property MultiJoin() As String
        Get
            Return _MultiJoin
        End Get
        Set(value As String)
            ReportPropertyChanging("MultiJoin")
            _MultiJoin = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("MultiJoin")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(value As String)
            ReportPropertyChanging("Type")
            _Type = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Type")
        End Set
    End Property

    ''' <summary>
    ''' NoDeleteCascade has three states: True, False, or Nothing when the view supplies no value.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property NoDeleteCascade() As Global.System.Nullable(Of Boolean)
        Get
            Return _NoDeleteCascade
        End Get
        Set(value As Global.System.Nullable(Of Boolean))
            ReportPropertyChanging("NoDeleteCascade")
            _NoDeleteCascade = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("NoDeleteCascade")
        End Set
    End Property

    ''' <summary>
    ''' Sort and CynoDorLinkID are Nullable(Of Integer), so SetValidValue passes Nothing through
    ''' unchanged and applies no range check.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Sort() As Global.System.Nullable(Of Integer)
        Get
            Return _Sort
        End Get
        Set(value As Global.System.Nullable(Of Integer))
            ReportPropertyChanging("Sort")
            _Sort = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Sort")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CynoDorLinkID() As Global.System.Nullable(Of Integer)
        Get
            Return _CynoDorLinkID
        End Get
        Set(value As Global.System.Nullable(Of Integer))
            ReportPropertyChanging("CynoDorLinkID")
            _CynoDorLinkID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CynoDorLinkID")
        End Set
    End Property

    ''' <summary>
    ''' SourceColumn is optional and outside the key even though SourceTable is a key part, so rows
    ''' are identified by the table pair and relation type, not by columns.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property SourceColumn() As String
        Get
            Return _SourceColumn
        End Get
        Set(value As String)
            ReportPropertyChanging("SourceColumn")
            _SourceColumn = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("SourceColumn")
        End Set
    End Property

#End Region

End Class
