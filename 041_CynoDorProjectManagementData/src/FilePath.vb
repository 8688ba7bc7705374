' Defines an Entity Framework entity for a named storage location. The location holds a network
' path, an optional local path, a web path, a description and audit fields. Scalar setters report
' changes through EntityObject so the object context tracks each edit. The Group, Table and Macro
' collections are resolved through the relationship manager. The path helpers treat NetworkPath as
' the primary root and LocalPath as the fallback, and only check the file system when asked.
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization


''' <summary>
''' With IsReference on the data contract, shared instances are serialized once and referenced after
''' that, so cycles through the navigation collections can be serialized.
''' </summary>
<Serializable()>
<EdmEntityType(NamespaceName:="CynoDor_ProjektManagement", Name:="FilePath")>
<DataContract(IsReference:=True)>
Public Class FilePath
    Inherits EntityObject

    ''' <summary>
    ''' These backing fields are written only by the property setters below, which wrap each write
    ''' in change notifications.
    ''' </summary>
    Private _FilePathID As Guid
    Private _Name As String
    Private _NetworkPath As String
    Private _LocalPath As String
    Private _WebPath As String
    Private _Description As String
    Private _CynoDorPathID As Nullable(Of Integer)
    Private _CreatedBy As String
    Private _CreatedDate As Nullable(Of DateTime)
    Private _ChangedBy As String
    Private _ChangedDate As Nullable(Of DateTime)

    Public ReadOnly Property ToolTip As String
        Get
            ' In a VB interpolated string the backslash is literal, so a Name of "Docs" gives
            ' "Docs\".
            Return $"{Name}\"
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' The file is probed under NetworkPath first and then under LocalPath. The first combined path
    ''' that exists is returned; otherwise the caller's fileName comes back unchanged. Example:
    ''' NetworkPath "\\srv\proj", LocalPath "C:\proj", fileName "a.txt" found only locally gives
    ''' "C:\proj\a.txt".
    ''' </summary>
    Public Function GetFullName(fileName As String) As String
        Dim fullName = IO.Path.Combine(NetworkPath, fileName)
        ' The fallback is tried only when a local root is set. With no local root, a missing
        ' network file falls through to returning fileName.
        If Not IO.File.Exists(fullName) AndAlso LocalPath IsNot Nothing Then
            fullName = IO.Path.Combine(LocalPath, fileName)
        End If
        If IO.File.Exists(fullName) Then
            Return fullName
        End If
        Return fileName
    End Function

    ''' <summary>
    ''' True when at least one configured root exists as a directory. The network root is checked
    ''' before the local one.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' When neither root is filled in, the result is False without touching the file
            ' system.
            If Not NetworkPath.IsNotEmpty AndAlso Not LocalPath.IsNotEmpty Then
                Return False
            End If
            If NetworkPath.IsNotEmpty AndAlso IO.Directory.Exists(NetworkPath) Then
                Return True
            End If
            If LocalPath.IsNotEmpty AndAlso IO.Directory.Exists(LocalPath) Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' When both roots are set, the local root comes first, joined to the network root with " bzw.
    ''' ". When only one is set, that one is returned alone. When neither is set, the result is an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property PathTooltip As String
        Get
            If NetworkPath.IsNotEmpty Then
                If LocalPath.IsNotEmpty Then
                    Return $"{LocalPath} bzw. {NetworkPath}"
                Else
                    Return NetworkPath
                End If
            ElseIf LocalPath.IsNotEmpty Then
                Return LocalPath
            End If
            Return String.Empty
        End Get
    End Property


    ''' <summary>
    ''' The file is resolved against NetworkPath and its directory is turned into a path relative to
    ''' that root. Example: NetworkPath "\\srv\proj" with "sub\a.txt" gives the directory
    ''' "\\srv\proj\sub", which is passed on to GetRelativePath.
    ''' </summary>
    Public Function GetRelativPathTo(filename As String) As String
        Dim fullName = IO.Path.Combine(NetworkPath, filename)
        Dim info As New IO.FileInfo(fullName)
        Dim pathName = info.DirectoryName
        ' Only the lengths are compared. When the directory name is exactly as long as
        ' NetworkPath, the file is taken to sit directly in the root, and the result is an empty
        ' relative folder.
        If pathName.Length = NetworkPath.Length Then
            Return String.Empty
        End If
        Return CynoDor.Shared.Tools.InOut.GetRelativePath(pathName, NetworkPath)
    End Function

    ''' <summary>
    ''' The file keeps its name but moves into a new relative folder. Example: old "a\b.txt" and new
    ''' "c" build "\\srv\proj\c\b.txt", and that path is made relative to NetworkPath.
    ''' </summary>
    Public Function GetNewRelativePathFor(oldRelativFilename As String, newRelativFilename As String) As String
        ' An empty target folder means no move, so the old relative name is returned as is.
        If newRelativFilename = "" Then Return oldRelativFilename
        Dim path = IO.Path.Combine(NetworkPath, newRelativFilename)
        ' FileInfo is used only to take the last segment of the old name. Its directory part is
        ' discarded.
        path = IO.Path.Combine(path, New IO.FileInfo(oldRelativFilename).Name)
        Return CynoDor.Shared.Tools.InOut.GetRelativePath(path, NetworkPath)
    End Function

    ''' <summary>
    ''' Fills only the key and the two properties mapped as non-nullable strings. Every other
    ''' property keeps its default.
    ''' </summary>
    Public Shared Function CreateFilePath(filePathID As Guid, name As String, networkPath As String) As FilePath
        Dim filePath As New FilePath()
        filePath.FilePathID = filePathID
        filePath.Name = name
        filePath.NetworkPath = networkPath
        Return filePath
    End Function

    <EdmScalarProperty(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMember()>
    Public Property FilePathID As Guid
        Get
            Return _FilePathID
        End Get
        Set(value As Guid)
            ' Unlike the other setters, the key setter only reports a change when the value
            ' actually differs.
            If _FilePathID <> value Then
                ReportPropertyChanging("FilePathID")
                _FilePathID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("FilePathID")
            End If
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMember()>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ReportPropertyChanging("Name")
            ' With isNullable False, SetValidValue rejects Nothing with a ConstraintException, so
            ' Name must always be set to a value.
            _Name = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("Name")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMember()>
    Public Property NetworkPath As String
        Get
            Return _NetworkPath
        End Get
        Set(value As String)
            ReportPropertyChanging("NetworkPath")
            ' NetworkPath is also mapped as non-nullable. A Nothing here throws, which is why
            ' CreateFilePath requires it.
            _NetworkPath = StructuralObject.SetValidValue(value, False)
            ReportPropertyChanged("NetworkPath")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property LocalPath As String
        Get
            Return _LocalPath
        End Get
        Set(value As String)
            ReportPropertyChanging("LocalPath")
            ' Passing True lets LocalPath be cleared to Nothing. The path helpers then skip the
            ' local fallback.
            _LocalPath = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("LocalPath")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property WebPath As String
        Get
            Return _WebPath
        End Get
        Set(value As String)
            ReportPropertyChanging("WebPath")
            _WebPath = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("WebPath")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            ReportPropertyChanging("Description")
            _Description = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("Description")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property CynoDorPathID As Nullable(Of Integer)
        Get
            Return _CynoDorPathID
        End Get
        Set(value As Nullable(Of Integer))
            ReportPropertyChanging("CynoDorPathID")
            ' For nullable value types SetValidValue passes the value through, so Nothing is
            ' stored as is.
            _CynoDorPathID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CynoDorPathID")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property CreatedBy As String
        Get
            Return _CreatedBy
        End Get
        Set(value As String)
            ReportPropertyChanging("CreatedBy")
            _CreatedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("CreatedBy")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property CreatedDate As Nullable(Of DateTime)
        Get
            Return _CreatedDate
        End Get
        Set(value As Nullable(Of DateTime))
            ReportPropertyChanging("CreatedDate")
            _CreatedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("CreatedDate")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ChangedBy As String
        Get
            Return _ChangedBy
        End Get
        Set(value As String)
            ReportPropertyChanging("ChangedBy")
            _ChangedBy = StructuralObject.SetValidValue(value, True)
            ReportPropertyChanged("ChangedBy")
        End Set
    End Property

    <EdmScalarProperty(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMember()>
    Public Property ChangedDate As Nullable(Of DateTime)
        Get
            Return _ChangedDate
        End Get
        Set(value As Nullable(Of DateTime))
            ReportPropertyChanging("ChangedDate")
            _ChangedDate = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ChangedDate")
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMember()>
    <EdmRelationshipNavigationProperty("CynoDor_ProjektManagement", "FK_Group_FilePath", "Group")>
    Public Property Group As EntityCollection(Of Group)
        Get
            ' The collection is looked up by the qualified relationship name and the target role.
            ' The relationship manager owns it, so the same tracked collection is returned on each
            ' call.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Group)("CynoDor_ProjektManagement.FK_Group_FilePath", "Group")
        End Get
        Set(value As EntityCollection(Of Group))
            ' A Nothing value is ignored, so deserializing without this collection leaves whatever
            ' the relationship manager already holds.
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Group)("CynoDor_ProjektManagement.FK_Group_FilePath", "Group", value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMember()>
    <EdmRelationshipNavigationProperty("CynoDor_ProjektManagement", "FK_Table_FilePath", "Table")>
    Public Property Table As EntityCollection(Of Table)
        Get
            ' The collection is resolved the same way as Group, but over the FK_Table_FilePath
            ' relationship.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Table)("CynoDor_ProjektManagement.FK_Table_FilePath", "Table")
        End Get
        Set(value As EntityCollection(Of Table))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Table)("CynoDor_ProjektManagement.FK_Table_FilePath", "Table", value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    <SoapIgnore()>
    <DataMember()>
    <EdmRelationshipNavigationProperty("CynoDor_ProjektManagement", "FK_Macro_FilePath", "Macro")>
    Public Property Macro As EntityCollection(Of Macro)
        Get
            ' The Macro collection also comes from the relationship manager, so adding to it or
            ' removing from it changes the tracked relationship rather than a detached list.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Macro)("CynoDor_ProjektManagement.FK_Macro_FilePath", "Macro")
        End Get
        Set(value As EntityCollection(Of Macro))
            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Macro)("CynoDor_ProjektManagement.FK_Macro_FilePath", "Macro", value)
            End If
        End Set
    End Property
End Class
