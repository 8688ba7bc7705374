' Defines the Macro entity for an Entity Framework ObjectContext model: a Guid key, a required
' name, and optional text, sort, menu, icon, type and audit values. Each setter raises changing
' and changed notifications so the context can track the entity's state. Related groups, users,
' user groups, a file path and a table relation are reached through the RelationshipManager. Each
' lookup uses a relationship name and a role name that must agree with the Edm attributes.
' DataContract serialization carries the navigation data, with IsReference keeping shared objects
' as references so the two-way links do not recurse, while XML and SOAP serialization skip it.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="Macro")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Partial Public Class Macro
    Inherits EntityObject

#Region "Factory Method"

    ''' <summary>
    ''' Create a new Macro object.
    '''<param name="macroID">Initial value of the MacroID property.</param>
    '''<param name="name">Initial value of the Name property.</param>
    ''' </summary>
    Public Shared Function CreateMacro(macroID As Global.System.Guid, name As Global.System.String) As Macro
        ' Only MacroID and Name are set, the two non-nullable columns, and every other scalar
        ' starts as Nothing. For example, CreateMacro(id, "autostart") yields a macro whose Type
        ' is Nothing, so MacroType reads as value 0.
        Dim newMacro As Macro = New Macro()
        newMacro.MacroID = macroID
        newMacro.Name = name
        Return newMacro
    End Function

#End Region

#Region "Primitive Properties"

    ''' <summary>
    ''' This is the entity key. Changing it on an entity the context already tracks as unchanged or
    ''' modified is rejected by the framework when ReportPropertyChanging runs.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property MacroID As Global.System.Guid
        Get
            Return Me._MacroID
        End Get
        Set(ByVal value As Global.System.Guid)
            ' Only a different value reports a change, so reassigning the same Guid leaves the
            ' tracked state untouched. The other setters report on every assignment.
            If Me._MacroID <> value Then
                Me.ReportPropertyChanging("MacroID")
                Me._MacroID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("MacroID")
            End If
        End Set
    End Property
    Private _MacroID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name As Global.System.String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As Global.System.String)
            ' Unlike MacroID, the notifications are raised even when the value is the same, so
            ' assigning an identical name still passes through change tracking.
            Me.ReportPropertyChanging("Name")
            ' SetValidValue with False treats Nothing as invalid and throws, matching
            ' IsNullable:=False on the attribute.
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Text As Global.System.String
        Get
            Return Me._Text
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("Text")
            ' True lets Nothing through, matching IsNullable:=True. The same pattern holds for
            ' Menu, ButtonPad, Icon, CreatedBy, ChangedBy and ParentRibbonControl.
            Me._Text = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Text")
        End Set
    End Property
    Private _Text As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Sort As Global.System.Nullable(Of Global.System.Int32)
        Get
            Return Me._Sort
        End Get
        Set(ByVal value As Global.System.Nullable(Of Global.System.Int32))
            Me.ReportPropertyChanging("Sort")
            ' Nothing means no sort value is stored. Any integer, including negatives, is accepted
            ' unchecked.
            Me._Sort = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Sort")
        End Set
    End Property
    Private _Sort As Global.System.Nullable(Of Global.System.Int32)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Menu As Global.System.String
        Get
            Return Me._Menu
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("Menu")
            Me._Menu = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Menu")
        End Set
    End Property
    Private _Menu As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ButtonPad As Global.System.String
        Get
            Return Me._ButtonPad
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("ButtonPad")
            Me._ButtonPad = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ButtonPad")
        End Set
    End Property
    Private _ButtonPad As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Icon As Global.System.String
        Get
            Return Me._Icon
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("Icon")
            Me._Icon = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Icon")
        End Set
    End Property
    Private _Icon As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Type As Global.System.Nullable(Of Global.System.Int32)
        Get
            Return Me._Type
        End Get
        Set(ByVal value As Global.System.Nullable(Of Global.System.Int32))
            Me.ReportPropertyChanging("Type")
            ' This raw integer backs MacroType in the partial class extension. Storing 2 makes
            ' MacroType return CType(2, MacroTypeEnum), and any integer is kept even if no enum
            ' member has that value.
            Me._Type = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Type")
        End Set
    End Property
    Private _Type As Global.System.Nullable(Of Global.System.Int32)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedBy As Global.System.String
        Get
            Return Me._CreatedBy
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("CreatedBy")
            ' The audit values are plain optional columns, and nothing in this class fills them,
            ' so callers must set CreatedBy, CreatedDate, ChangedBy and ChangedDate themselves.
            Me._CreatedBy = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("CreatedBy")
        End Set
    End Property
    Private _CreatedBy As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property CreatedDate As Global.System.Nullable(Of Global.System.DateTime)
        Get
            Return Me._CreatedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Global.System.DateTime))
            Me.ReportPropertyChanging("CreatedDate")
            Me._CreatedDate = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("CreatedDate")
        End Set
    End Property
    Private _CreatedDate As Global.System.Nullable(Of Global.System.DateTime)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedBy As Global.System.String
        Get
            Return Me._ChangedBy
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("ChangedBy")
            Me._ChangedBy = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ChangedBy")
        End Set
    End Property
    Private _ChangedBy As Global.System.String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ChangedDate As Global.System.Nullable(Of Global.System.DateTime)
        Get
            Return Me._ChangedDate
        End Get
        Set(ByVal value As Global.System.Nullable(Of Global.System.DateTime))
            Me.ReportPropertyChanging("ChangedDate")
            ' A Nothing date is stored as Nothing, with no default applied.
            Me._ChangedDate = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ChangedDate")
        End Set
    End Property
    Private _ChangedDate As Global.System.Nullable(Of Global.System.DateTime)

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ParentRibbonControl As Global.System.String
        Get
            Return Me._ParentRibbonControl
        End Get
        Set(ByVal value As Global.System.String)
            Me.ReportPropertyChanging("ParentRibbonControl")
            ' This value is stored as given apart from the null check, and nothing here validates
            ' it against an existing control.
            Me._ParentRibbonControl = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ParentRibbonControl")
        End Set
    End Property
    Private _ParentRibbonControl As Global.System.String

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' XmlIgnore and SoapIgnore keep the collection out of XML and SOAP output, while DataMember
    ''' includes it in DataContract serialization.
    ''' </summary>
    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_GroupMacro_Macro", "GroupMacro")>
    Public Property GroupMacro As EntityCollection(Of GroupMacro)
        Get
            ' The relationship string is the model namespace plus the name in the attribute above,
            ' and the second argument names the target role. If either disagrees with the model's
            ' metadata, the lookup fails.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of GroupMacro)("CynoDor_ProjektManagement.FK_GroupMacro_Macro", "GroupMacro")
        End Get
        Set(ByVal value As EntityCollection(Of GroupMacro))
            ' Nothing is ignored, so assignment cannot clear the collection.
            ' InitializeRelatedCollection is only accepted while the entity is detached and this
            ' end is not yet initialized, as during deserialization.
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of GroupMacro)("CynoDor_ProjektManagement.FK_GroupMacro_Macro", "GroupMacro", value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Macro_FilePath", "FilePath")>
    Public Property FilePath As FilePath
        Get
            ' Value is Nothing when no FilePath is related or the reference has not been loaded.
            ' IsLoaded on FilePathReference tells these cases apart.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Macro_FilePath", "FilePath").Value
        End Get
        Set(ByVal value As FilePath)
            ' Assigning Nothing removes the relationship. Assigning a FilePath replaces the
            ' current one, because this end holds at most one.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Macro_FilePath", "FilePath").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable False hides this from property grids. It exposes the reference object itself, on
    ''' which the extension's LazyLoad operates.
    ''' </summary>
    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property FilePathReference As EntityReference(Of FilePath)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Macro_FilePath", "FilePath")
        End Get
        Set(ByVal value As EntityReference(Of FilePath))
            ' As with the collections, Nothing is skipped, and initialization only succeeds on a
            ' detached entity whose reference end is not yet set up.
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of FilePath)("CynoDor_ProjektManagement.FK_Macro_FilePath", "FilePath", value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUser_Macro", "MacroUser")>
    Public Property MacroUser As EntityCollection(Of MacroUser)
        Get
            ' The returned collection is the one the RelationshipManager keeps, so Add and Remove
            ' on it change the relationship the context saves.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of MacroUser)("CynoDor_ProjektManagement.FK_MacroUser_Macro", "MacroUser")
        End Get
        Set(ByVal value As EntityCollection(Of MacroUser))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of MacroUser)("CynoDor_ProjektManagement.FK_MacroUser_Macro", "MacroUser", value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUserGroup_Macro", "MacroUserGroup")>
    Public Property MacroUserGroup As EntityCollection(Of MacroUserGroup)
        Get
            ' This follows the same pattern over FK_MacroUserGroup_Macro, and an unloaded
            ' collection reads as empty rather than Nothing.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of MacroUserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_Macro", "MacroUserGroup")
        End Get
        Set(ByVal value As EntityCollection(Of MacroUserGroup))
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of MacroUserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_Macro", "MacroUserGroup", value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_Macro_TableRelation", "TableRelation")>
    Public Property TableRelation As TableRelation
        Get
            ' This reads through the same EntityReference that TableRelationReference returns, so
            ' loading that reference fills this value.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_Macro_TableRelation", "TableRelation").Value
        End Get
        Set(ByVal value As TableRelation)
            ' Setting Nothing detaches the macro from its table relation, while any other value
            ' replaces the single related relation.
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_Macro_TableRelation", "TableRelation").Value = value
        End Set
    End Property

    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property TableRelationReference As EntityReference(Of TableRelation)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_Macro_TableRelation", "TableRelation")
        End Get
        Set(ByVal value As EntityReference(Of TableRelation))
            If (Not value Is Nothing) Then
                ' The relationship and role strings must match those in the TableRelation getter
                ' and setter, or this reference and TableRelation would address different ends.
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of TableRelation)("CynoDor_ProjektManagement.FK_Macro_TableRelation", "TableRelation", value)
            End If
        End Set
    End Property

#End Region

End Class
