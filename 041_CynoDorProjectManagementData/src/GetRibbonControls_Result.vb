Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<Serializable()>
<EdmComplexTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GetRibbonControls_Result")>
<DataContractAttribute(IsReference:=True)>
Partial Public Class GetRibbonControls_Result
    Inherits ComplexObject

    ''' <summary>
    ''' Complex type for query result rows. It has no key, so no setter checks for an unchanged
    ''' value and every assignment reports a change. The reports go through the ComplexObject base
    ''' to the owning entity, if there is one.
    ''' </summary>
    Private _RibbonControlID As System.Guid
    ''' <summary>
    ''' Each backing field in this list is touched in this file only by its own property; writing a
    ''' field directly would skip both the change reports and the SetValidValue check.
    ''' </summary>
    Private _ParentID As System.Guid
    Private _RibbonResourceID As System.Guid
    ''' <summary>
    ''' Until a setter runs, every string field holds Nothing, the required ones included, because
    ''' the constructor does not go through the setters; only the factory and the setters enforce
    ''' the rule.
    ''' </summary>
    Private _Name As String
    Private _ToolTipHeader As String
    Private _ToolTipDescription As String
    Private _Type As String
    ''' <summary>
    ''' Starts at 0 on a new object and stays there until Position is assigned.
    ''' </summary>
    Private _Position As Integer
    Private _Calling As String
    ''' <summary>
    ''' Starts as False on a new object, so a row built with New alone reads as disabled.
    ''' </summary>
    Private _IsEnabled As Boolean
    Private _SmallIconName As String
    Private _LargeIconName As String
    Private _IconDLL As String
    Private _Application As String

    ''' <summary>
    ''' Takes every non-nullable member, leaving only ToolTipHeader and ToolTipDescription at
    ''' Nothing. These setters have no guard, so Nothing for any string argument throws a
    ''' ConstraintException here and no object is returned.
    ''' </summary>
    Public Shared Function CreateGetRibbonControls_Result(ribbonControlID As System.Guid, parentID As System.Guid, ribbonResourceID As System.Guid, name As String, type As String, position As Integer, calling As String, isEnabled As Boolean, smallIconName As String, largeIconName As String, iconDLL As String, application As String) As GetRibbonControls_Result
        ' The object starts with default field values, and each of the twelve assignments below
        ' goes through a property setter, so each one raises a changing and a changed report.
        Dim controlResult As GetRibbonControls_Result = New GetRibbonControls_Result
        controlResult.RibbonControlID = ribbonControlID
        controlResult.ParentID = parentID
        controlResult.RibbonResourceID = ribbonResourceID
        ' If name is Nothing, this is the first line that throws: the three Guid members have
        ' already been set and reported, and the partly built object is dropped because no
        ' reference to it has left the method yet.
        controlResult.Name = name
        controlResult.Type = type
        controlResult.Position = position
        ' Calling, the three icon members and application throw the same way on Nothing, so the
        ' order of these lines only decides which members were already set before the throw.
        controlResult.Calling = calling
        controlResult.IsEnabled = isEnabled
        controlResult.SmallIconName = smallIconName
        controlResult.LargeIconName = largeIconName
        controlResult.IconDLL = iconDLL
        controlResult.Application = application
        ' A returned object therefore holds a value for every required string, though any of them
        ' may be an empty string.
        Return controlResult
    End Function

#Region "Primitive Properties"

    ''' <summary>
    ''' Guid is a value type, so IsNullable:=False here only restates what the type already ensures;
    ''' EntityKeyProperty is False on every member, which fits a complex type with no key.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property RibbonControlID() As System.Guid
        Get
            Return _RibbonControlID
        End Get
        Set(value As System.Guid)
            ' ReportPropertyChanging must come before the assignment so the old value is still in
            ' place when the change begins. ReportPropertyChanged follows the assignment.
            ReportPropertyChanging("RibbonControlID")
            ' The Guid overload has no Nothing case to reject, so this assignment cannot throw.
            _RibbonControlID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("RibbonControlID")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ParentID() As System.Guid
        Get
            Return _ParentID
        End Get
        Set(value As System.Guid)
            ' This uses the same changing, assign, changed order as RibbonControlID.
            ReportPropertyChanging("ParentID")
            _ParentID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ParentID")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property RibbonResourceID() As System.Guid
        Get
            Return _RibbonResourceID
        End Get
        Set(value As System.Guid)
            ReportPropertyChanging("RibbonResourceID")
            _RibbonResourceID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("RibbonResourceID")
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
            ' Nothing throws a ConstraintException, while an empty string is accepted.
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property

    ''' <summary>
    ''' The IsNullable value in the attribute and the Boolean passed to SetValidValue state the same
    ''' rule twice; they must be changed together or the metadata and the setter will disagree.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ToolTipHeader() As String
        Get
            Return _ToolTipHeader
        End Get
        Set(value As String)
            ReportPropertyChanging("ToolTipHeader")
            ' Nullable member: Nothing is stored as it is.
            _ToolTipHeader = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ToolTipHeader")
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
            ' True matches IsNullable:=True above, so Nothing and the empty string are both stored
            ' unchanged.
            _ToolTipDescription = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ToolTipDescription")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(value As String)
            ReportPropertyChanging("Type")
            ' Type is stored as free text with no check on its content; only Nothing is rejected.
            _Type = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Type")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Position() As Integer
        Get
            Return _Position
        End Get
        Set(value As Integer)
            ' Any Integer is stored without a check, negative values included.
            ReportPropertyChanging("Position")
            ' A value such as -3 is stored as -3, and no ordering or uniqueness against other rows
            ' is checked here.
            _Position = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Position")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Calling() As String
        Get
            Return _Calling
        End Get
        Set(value As String)
            ' Required: Nothing throws a ConstraintException.
            ReportPropertyChanging("Calling")
            ' The check only rejects Nothing, so an empty string or whitespace passes.
            _Calling = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Calling")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property IsEnabled() As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            ReportPropertyChanging("IsEnabled")
            ' Like the Guid members, a Boolean has no Nothing case, so this assignment always
            ' succeeds.
            _IsEnabled = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Icon names and IconDLL are required here, unlike the same members on GetRibbonGroups_Result,
    ''' which accept Nothing.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property SmallIconName() As String
        Get
            Return _SmallIconName
        End Get
        Set(value As String)
            ReportPropertyChanging("SmallIconName")
            ' False makes Nothing throw, while an empty string passes and is stored.
            _SmallIconName = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("SmallIconName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property LargeIconName() As String
        Get
            Return _LargeIconName
        End Get
        Set(value As String)
            ReportPropertyChanging("LargeIconName")
            ' This setter follows the same rule as SmallIconName, so Nothing throws a
            ' ConstraintException before the field changes.
            _LargeIconName = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("LargeIconName")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property IconDLL() As String
        Get
            Return _IconDLL
        End Get
        Set(value As String)
            ReportPropertyChanging("IconDLL")
            ' Only Nothing is rejected; the text is not checked as a file name.
            _IconDLL = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("IconDLL")
        End Set
    End Property

    ''' <summary>
    ''' Application is required on a control row but nullable on a group row.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Application() As String
        Get
            Return _Application
        End Get
        Set(value As String)
            ReportPropertyChanging("Application")
            ' The assignment reaches this field only after SetValidValue has accepted the value,
            ' so a thrown ConstraintException leaves _Application as it was.
            _Application = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Application")
        End Set
    End Property

#End Region

End Class
