' Defines an Entity Framework entity for a version record: a Guid key, a required Version string
' and an optional Type string. Each setter wraps its field write in ReportPropertyChanging and
' ReportPropertyChanged so that the object context's change tracking sees the edit. The static
' factory fills in the non-nullable members.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization

''' <summary>
''' No Metadoc comments were found for GSysVersion.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement",
    Name:="GSysVersion")>
<DataContractAttribute(IsReference:=True)>
Public Class GSysVersion
    Inherits EntityObject

    Public Shared Function CreateGSysVersion _
    (ByVal gSysVersionID As System.Guid, ByVal version As String) As GSysVersion

        ' Building through this factory sets the key and the non-nullable Version. An instance
        ' made with New alone keeps Version as Nothing until it is assigned.
        Dim newGSysVersion As New GSysVersion()
        newGSysVersion.GSysVersionID = gSysVersionID
        newGSysVersion.Version = version
        Return newGSysVersion
    End Function
    ''' <summary>
    ''' No Metadoc comments were found for GSysVersionID
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property GSysVersionID() As System.Guid
        Get
            Return _GSysVersionID
        End Get
        Set(ByVal value As System.Guid)
            ' The equality guard means that assigning the same key again raises no change
            ' notifications. The other setters report even when the value is unchanged.
            If (_GSysVersionID <> value) Then
                ReportPropertyChanging("GSysVersionID")
                _GSysVersionID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("GSysVersionID")
            End If
        End Set
    End Property
    Private _GSysVersionID As System.Guid
    ''' <summary>
    ''' No Metadoc comments were found for Version
    ''' property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Version")
            ' Passing False marks the value as non-nullable, so SetValidValue rejects Nothing with
            ' an exception. The Type setter passes True instead.
            _Version = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Version")
        End Set
    End Property
    Private _Version As String
    ''' <summary>
    ''' No Metadoc comments were found for Type property.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            ReportPropertyChanging("Type")
            _Type = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Type")
        End Set
    End Property
    Private _Type As String
End Class
