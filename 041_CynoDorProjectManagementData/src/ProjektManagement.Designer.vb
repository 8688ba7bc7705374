Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<EdmComplexTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GetRibbonGroups_Result1")>
<DataContractAttribute(IsReference:=True)>
<Serializable()>
Public Class GetRibbonGroups_Result1
  Inherits ComplexObject

  Private _RibbonGroupID As Guid
  Private _RibbonTabID As Guid
  Private _RibbonResourceID As Guid
  Private _Name As String
  Private _ToolTipHeader As String
  Private _ToolTipDescription As String
  Private _Position As Integer
  Private _SmallIconName As String
  Private _LargeIconName As String
  Private _IconDLL As String
  Private _Application As String

  Public Shared Function CreateGetRibbonGroups_Result1(ribbonGroupID As Guid, ribbonTabID As Guid, ribbonResourceID As Guid, name As String, position As Integer) As GetRibbonGroups_Result1
    Dim result As GetRibbonGroups_Result1 = New GetRibbonGroups_Result1
    result.RibbonGroupID = ribbonGroupID
    result.RibbonTabID = ribbonTabID
    result.RibbonResourceID = ribbonResourceID
    result.Name = name
    result.Position = position
    Return result
  End Function

  <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
  <DataMemberAttribute()>
  Public Property RibbonGroupID() As Guid
    Get
      Return _RibbonGroupID
    End Get
    Set(value As Guid)
      ReportPropertyChanging("RibbonGroupID")
      _RibbonGroupID = StructuralObject.SetValidValue(value)
      ReportPropertyChanged("RibbonGroupID")
    End Set
  End Property

  <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
  <DataMemberAttribute()>
  Public Property RibbonTabID() As Guid
    Get
      Return _RibbonTabID
    End Get
    Set(value As Guid)
      ReportPropertyChanging("RibbonTabID")
      _RibbonTabID = StructuralObject.SetValidValue(value)
      ReportPropertyChanged("RibbonTabID")
    End Set
  End Property

  <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
  <DataMemberAttribute()>
  Public Property RibbonResourceID() As Guid
    Get
      Return _RibbonResourceID
    End Get
    Set(value As Guid)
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
      _Name = StructuralObject.SetValidValue(value, False)
      ReportPropertyChanged("Name")
    End Set
  End Property

  <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
  <DataMemberAttribute()>
  Public Property ToolTipHeader() As String
    Get
      Return _ToolTipHeader
    End Get
    Set(value As String)
      ReportPropertyChanging("ToolTipHeader")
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
      _ToolTipDescription = StructuralObject.SetValidValue(value, True)
      ReportPropertyChanged("ToolTipDescription")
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

End Class

<EdmComplexTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GetRibbonTabs_Result")>
<DataContractAttribute(IsReference:=True)>
<Serializable()>
Public Class GetRibbonTabs_Result
  Inherits ComplexObject

  Private _RibbonTabID As Guid
  Private _Name As String
  Private _Position As Integer
  Private _Application As String

  Public Shared Function CreateGetRibbonTabs_Result(ribbonTabID As Guid, name As String, position As Integer) As GetRibbonTabs_Result
    Dim result As GetRibbonTabs_Result = New GetRibbonTabs_Result
    result.RibbonTabID = ribbonTabID
    result.Name = name
    result.Position = position
    Return result
  End Function

  <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
  <DataMemberAttribute()>
  Public Property RibbonTabID() As Guid
    Get
      Return _RibbonTabID
    End Get
    Set(value As Guid)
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

End Class

<EdmComplexTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="GetRibbonTabs_Result1")>
<DataContractAttribute(IsReference:=True)>
<Serializable()>
Public Class GetRibbonTabs_Result1
  Inherits ComplexObject

  Private _RibbonTabID As Guid
  Private _Name As String
  Private _Position As Integer
  Private _Application As String

  Public Shared Function CreateGetRibbonTabs_Result1(ribbonTabID As Guid, name As String, position As Integer) As GetRibbonTabs_Result1
    Dim result As GetRibbonTabs_Result1 = New GetRibbonTabs_Result1
    result.RibbonTabID = ribbonTabID
    result.Name = name
    result.Position = position
    Return result
  End Function

  <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
  <DataMemberAttribute()>
  Public Property RibbonTabID() As Guid
    Get
      Return _RibbonTabID
    End Get
    Set(value As Guid)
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

End Class
