' Maps the View_License store view as an Entity Framework entity whose key is the combination of
' UserName, ComputerName and FileName, with LicenseType and TimeStamp as optional data columns.
' The factory sets the three key parts. The key setters skip change notifications when the new
' value equals the current one, while the two nullable setters always report.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="View_License")>
<DataContractAttribute(IsReference:=True)>
Partial Public Class View_License
    Inherits EntityObject

    Private _UserName As String
    Private _ComputerName As String
    Private _FileName As String
    Private _LicenseType As Global.System.Nullable(Of Integer)
    Private _TimeStamp As Global.System.Nullable(Of Date)

    ''' <summary>
    ''' For example, CreateView_License("user1", "pc1", "a.dat") yields an entity with those three
    ''' key parts, and LicenseType and TimeStamp both stay Nothing until assigned.
    ''' </summary>
    Public Shared Function CreateView_License(userName As String, computerName As String, fileName As String) As View_License
        Dim license As View_License = New View_License
        license.UserName = userName
        license.ComputerName = computerName
        license.FileName = fileName
        Return license
    End Function

#Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            ' Comparing first makes reassigning the same key value a no-op, so neither
            ' notification nor validation runs. This matters because the object services layer
            ' refuses key changes on an entity that is attached to a context.
            If (_UserName <> value) Then
                ReportPropertyChanging("UserName")
                _UserName = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("UserName")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ComputerName() As String
        Get
            Return _ComputerName
        End Get
        Set(value As String)
            If (_ComputerName <> value) Then
                ReportPropertyChanging("ComputerName")
                _ComputerName = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("ComputerName")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            If (_FileName <> value) Then
                ReportPropertyChanging("FileName")
                _FileName = StructuralObject.SetValidValue(value, False)
                ReportPropertyChanged("FileName")
            End If
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property LicenseType() As Global.System.Nullable(Of Integer)
        Get
            Return _LicenseType
        End Get
        Set(value As Global.System.Nullable(Of Integer))
            ' LicenseType is not part of the key, so its setter reports every assignment,
            ' including one that repeats the current value; SetValidValue on a Nullable(Of
            ' Integer) accepts Nothing.
            ReportPropertyChanging("LicenseType")
            _LicenseType = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("LicenseType")
        End Set
    End Property

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property TimeStamp() As Global.System.Nullable(Of Date)
        Get
            Return _TimeStamp
        End Get
        Set(value As Global.System.Nullable(Of Date))
            ReportPropertyChanging("TimeStamp")
            _TimeStamp = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("TimeStamp")
        End Set
    End Property

#End Region

End Class
