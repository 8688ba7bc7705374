' Describes one configurable metadata setting as an Entity Framework entity: its owning type code,
' name, data type, description, default value, allowed values, a hide flag and a category. Every
' column is required, because all scalar setters pass False for nullability to
' StructuralObject.SetValidValue, so a null string is rejected on assignment. ToString, ToolTip
' and IsExpanded supply display text and state for a UI listing these entries.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="MetaDataConfig")>
<DataContract(IsReference:=True)>
Public Class MetaDataConfig
    Inherits EntityObject

    Private _MetaDataConfigID As Guid
    Private _Typ As String
    Private _Name As String
    Private _DataType As String
    Private _Description As String
    Private _DefaultValue As String
    Private _Values As String
    Private _Hide As Boolean
    Private _Category As String

    ''' <summary>
    ''' Lists and tree views that show the object directly display its Name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Overridable ReadOnly Property ToolTip() As String
        Get
            ' Appends the data type in parentheses only when it is not empty. For example,
            ' Description "Port" with DataType "Int" gives "Port (Int)", and an empty DataType
            ' gives just "Port".
            Return $"{Description}{If(DataType.IsNotEmpty, $" ({DataType})", "")}"
        End Get
    End Property

    Public Overridable ReadOnly Property IsExpanded() As Boolean
        Get
            ' Always True, and Overridable, so a derived class can change it.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Sets every column in one call; each string argument must be non-null because all of them are
    ''' non-nullable.
    ''' </summary>
    Public Shared Function CreateMetaDataConfig(ByVal metaDataConfigID As Guid, ByVal typ As String, ByVal name As String, ByVal dataType As String, ByVal description As String, ByVal defaultValue As String, ByVal values As String, ByVal hide As Boolean, ByVal category As String) As MetaDataConfig
        Dim entity As MetaDataConfig = New MetaDataConfig()
        entity.MetaDataConfigID = metaDataConfigID
        entity.Typ = typ
        entity.Name = name
        entity.DataType = dataType
        entity.Description = description
        entity.DefaultValue = defaultValue
        entity.Values = values
        entity.Hide = hide
        entity.Category = category
        Return entity
    End Function

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property MetaDataConfigID() As Guid
        Get
            Return _MetaDataConfigID
        End Get
        Set(ByVal value As Guid)
            ' Like the other key, notifications fire only when the value really changes, which
            ' avoids reporting a key change for an identical assignment.
            If _MetaDataConfigID <> value Then
                ReportPropertyChanging("MetaDataConfigID")
                _MetaDataConfigID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("MetaDataConfigID")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Typ() As String
        Get
            Return _Typ
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Typ")
            _Typ = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Typ")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Name")
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property DataType() As String
        Get
            Return _DataType
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("DataType")
            _DataType = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("DataType")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Description")
            _Description = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Description")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property DefaultValue() As String
        Get
            Return _DefaultValue
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("DefaultValue")
            _DefaultValue = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("DefaultValue")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Values() As String
        Get
            Return _Values
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Values")
            _Values = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Values")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Hide() As Boolean
        Get
            Return _Hide
        End Get
        Set(ByVal value As Boolean)
            ReportPropertyChanging("Hide")
            ' The Boolean overload of SetValidValue takes no nullability flag, since a value type
            ' cannot be null.
            _Hide = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Hide")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Category")
            _Category = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Category")
        End Set
    End Property

End Class
