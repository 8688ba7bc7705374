' Holds one ribbon-group result row as an Entity Framework complex object, so it has no entity key
' of its own and is tracked only as a value. The static factory fills the four required values,
' while the icon, tooltip and application strings are optional and start as Nothing. Each property
' setter wraps the store in ReportPropertyChanging and ReportPropertyChanged so the object
' services layer sees every change. The DataContract and Serializable attributes let instances be
' serialized with references preserved.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<Serializable()>
<EdmComplexTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GetRibbonGroups_Result")>
<DataContractAttribute(IsReference:=True)>
Partial Public Class GetRibbonGroups_Result
    Inherits ComplexObject

    ''' <summary>
    ''' These backing fields are written only through the property setters, so every change passes
    ''' through SetValidValue and change notification; assigning a field directly would skip both.
    ''' </summary>
    Private _RibbonGroupID As System.Guid
    Private _RibbonTabID As System.Guid
    Private _Name As String
    Private _Position As Integer
    Private _SmallIconName As String
    Private _LargeIconName As String
    Private _IconDLL As String
    Private _ToolTipDescription As String
    Private _Application As String

    ''' <summary>
    ''' Builds an instance with only the non-nullable members set. For example,
    ''' CreateGetRibbonGroups_Result(groupId, tabId, "Start", 1) yields Position 1 and leaves
    ''' SmallIconName, LargeIconName, IconDLL, ToolTipDescription and Application as Nothing, which
    ''' their IsNullable:=True mappings allow. Because the factory goes through the properties
    ''' rather than the fields, its assignments raise the same notifications as later edits.
    ''' </summary>
    Public Shared Function CreateGetRibbonGroups_Result(ribbonGroupID As System.Guid, ribbonTabID As System.Guid, name As String, position As Integer) As GetRibbonGroups_Result
        Dim groupResult As GetRibbonGroups_Result = New GetRibbonGroups_Result
        groupResult.RibbonGroupID = ribbonGroupID
        groupResult.RibbonTabID = ribbonTabID
        groupResult.Name = name
        groupResult.Position = position
        Return groupResult
    End Function

#Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property RibbonGroupID() As System.Guid
        Get
            Return _RibbonGroupID
        End Get
        Set(value As System.Guid)
            ' Unlike the key setters of the entity views below, no equality check guards these
            ' notifications, so assigning an unchanged value still reports a change.
            ReportPropertyChanging("RibbonGroupID")
            _RibbonGroupID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("RibbonGroupID")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property RibbonTabID() As System.Guid
        Get
            Return _RibbonTabID
        End Get
        Set(value As System.Guid)
            ReportPropertyChanging("RibbonTabID")
            _RibbonTabID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("RibbonTabID")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ReportPropertyChanging("Name")
            ' The False argument marks Name as non-nullable, so SetValidValue throws on Nothing.
            ' The assignment then never completes, the field keeps its previous value, and
            ' ReportPropertyChanged is not raised even though ReportPropertyChanging already was.
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Position() As Integer
        Get
            Return _Position
        End Get
        Set(value As Integer)
            ReportPropertyChanging("Position")
            _Position = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Position")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property SmallIconName() As String
        Get
            Return _SmallIconName
        End Get
        Set(value As String)
            ReportPropertyChanging("SmallIconName")
            ' Passing True lets Nothing through, matching the IsNullable:=True mapping above;
            ' LargeIconName, IconDLL, ToolTipDescription and Application follow the same rule.
            _SmallIconName = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("SmallIconName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property LargeIconName() As String
        Get
            Return _LargeIconName
        End Get
        Set(value As String)
            ReportPropertyChanging("LargeIconName")
            _LargeIconName = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("LargeIconName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property IconDLL() As String
        Get
            Return _IconDLL
        End Get
        Set(value As String)
            ReportPropertyChanging("IconDLL")
            _IconDLL = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("IconDLL")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ToolTipDescription() As String
        Get
            Return _ToolTipDescription
        End Get
        Set(value As String)
            ReportPropertyChanging("ToolTipDescription")
            _ToolTipDescription = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ToolTipDescription")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Application() As String
        Get
            Return _Application
        End Get
        Set(value As String)
            ReportPropertyChanging("Application")
            _Application = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Application")
        End Set
    End Property

#End Region

End Class
