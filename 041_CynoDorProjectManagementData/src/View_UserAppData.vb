' Maps the View_UserAppData store view as an Entity Framework entity that holds one key string and
' one value string per user and application. All four properties, Value included, form the entity
' key and are non-nullable. For that reason the factory takes all four, and every setter skips
' notifications when the assigned value equals the current one.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="View_UserAppData")>
<DataContractAttribute(IsReference:=True)>
Partial Public Class View_UserAppData
    Inherits EntityObject

    Private _UserName As String
    Private _AppName As String
    Private _Key As String
    Private _Value As String

    ''' <summary>
    ''' For example, CreateView_UserAppData("user1", "App", "Theme", "Dark") sets the four key parts
    ''' in order. Each field starts as Nothing, so each differing argument raises a changing and a
    ''' changed notification before the entity is returned.
    ''' </summary>
    Public Shared Function CreateView_UserAppData(userName As String, appName As String, key As String, value As String) As View_UserAppData
        Dim userAppData As View_UserAppData = New View_UserAppData
        userAppData.UserName = userName
        userAppData.AppName = appName
        userAppData.Key = key
        userAppData.Value = value
        Return userAppData
    End Function

#Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            If (_UserName <> value) Then
                ReportPropertyChanging("UserName")
                _UserName = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("UserName")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property AppName() As String
        Get
            Return _AppName
        End Get
        Set(value As String)
            If (_AppName <> value) Then
                ReportPropertyChanging("AppName")
                _AppName = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("AppName")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(value As String)
            If (_Key <> value) Then
                ReportPropertyChanging("Key")
                _Key = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("Key")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Because Value is itself a key part, changing it on an attached entity is a key change rather
    ''' than an ordinary edit, and the object services layer refuses it.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(value As String)
            If (_Value <> value) Then
                ReportPropertyChanging("Value")
                ' Passing False makes SetValidValue throw on Nothing, so a stored value cannot be
                ' replaced by Nothing through this setter.
                _Value = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("Value")
            End If
        End Set
    End Property

#End Region

End Class
