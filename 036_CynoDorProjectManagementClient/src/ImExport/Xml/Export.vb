' Defines XmlSerializer-mapped classes for the export manifest: table relation links, required
' users, column definitions with their metadata, and folders. Attributes fix each XML name. List
' properties marked XmlElement serialize as repeated elements placed directly inside their wrapper
' element, with no extra container element. Column settings are kept as strings, so their values
' pass through as text without any parsing.
Option Strict On
Imports System.Xml
Imports System.Xml.Serialization
Imports CynoDor.Shared.Contract.Model.Enums

Namespace ImExport.Xml
    Public Class TableRelationLink
        ''' <summary>
        ''' These properties are written as attributes on the TableRelationLink element, not as
        ''' child elements.
        ''' </summary>
        <XmlAttribute("TableRelationLinkID")>
        Public Property TableRelationLinkID As String

        <XmlAttribute("ParentTableRelationID")>
        Public Property ParentTableRelationID As String

        <XmlAttribute("ChildTableRelationID")>
        Public Property ChildTableRelationID As String

        <XmlAttribute("Order")>
        Public Property Order As Integer

    End Class
    Public Class TableRelationLinks
        ''' <summary>
        ''' Each link becomes a repeated TableRelationLink child of the wrapper; the list starts as
        ''' Nothing.
        ''' </summary>
        <XmlElement("TableRelationLink")>
        Public Property TableRelationLink As List(Of TableRelationLink)
    End Class

    Public Class AllRequiredUsers
        <XmlElement("User")>
        Public Property User As List(Of RequiredUser) = New List(Of RequiredUser)()
    End Class

    Public Class ColumnInfo
        ''' <summary>
        ''' Flags and numbers here are plain strings, so whatever text the XML holds is stored
        ''' unchanged.
        ''' </summary>
        <XmlElement("DataType")>
        Public Property DataType As String
        <XmlElement("DataTypeDecimals")>
        Public Property DataTypeDecimals As String
        <XmlElement("DataTypeLength")>
        Public Property DataTypeLength As String
        <XmlElement("DisplayName")>
        Public Property DisplayName As String
        <XmlElement("Format")>
        Public Property Format As String
        <XmlElement("HasFileLink")>
        Public Property HasFileLink As String
        <XmlElement("HasHyperlink")>
        Public Property HasHyperlink As String
        <XmlElement("HasPictureHeaderLink")>
        Public Property HasPictureHeaderLink As String
        <XmlElement("IsForEqualitySearch")>
        Public Property IsForEqualitySearch As String
        <XmlElement("IsForFileCard")>
        Public Property IsForFileCard As String
        <XmlElement("IsForSearchDialog")>
        Public Property IsForSearchDialog As String
        <XmlElement("IsIncludedInQuery")>
        Public Property IsIncludedInQuery As String
        <XmlElement("IsPrimaryKey")>
        Public Property IsPrimaryKey As String
        <XmlElement("Name")>
        Public Property Name As String
        <XmlElement("SequenceNumber")>
        Public Property SequenceNumber As String
        ''' <summary>
        ''' Unlike the other fields this is a Guid, so its element text has to parse as a GUID when
        ''' the document is read.
        ''' </summary>
        <XmlElement("ColumnInfoID")>
        Public Property ColumnInfoID As Guid
        <XmlElement("NetType")>
        Public Property NetType As String
        <XmlElement("IsSpatial")>
        Public Property IsSpatial As String
        ''' <summary>
        ''' When the Index element is absent on reading, the value stays "-1".
        ''' </summary>
        <XmlElement("Index")>
        Public Property Index As String = "-1"
    End Class

    Public Class ColumnInfos
        <XmlElement("ColumnInfo")>
        Public Property ColumnInfos As List(Of ColumnInfo)
    End Class

    Public Class ColumnMetadata
        <XmlElement("Name")>
        Public Property Name As String
        <XmlElement("Key")>
        Public Property Key As String
        <XmlElement("Value")>
        Public Property Value As String
        <XmlElement("ColumnMetaDataID")>
        Public Property ColumnMetaDataID As Guid
    End Class
    Public Class ColumnMetadatas
        ''' <summary>
        ''' Each metadata item is written as an element named ColumnMetadatas, which is the same
        ''' name as the wrapper class.
        ''' </summary>
        <XmlElement("ColumnMetadatas")>
        Public Property ColumnMetadatas As List(Of ColumnMetadata)
    End Class

    Public Class Folder
        <XmlElement("Name")>
        Public Property Name As String
    End Class
End Namespace
