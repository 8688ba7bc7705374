' Models relation and metadata records for XML exchange. A TableRelation writes its scalar fields
' as attributes and its links as repeated TableRelationLink child elements. TableRelations and
' TableMetadatas hold lists that are serialized as repeated elements without a wrapper, and each
' TableMetadata stores a key with two values and a category.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ImExport.Xml
    Public Class TableRelations

        ''' <summary>
        ''' The list is not initialized here, so it stays Nothing on a new instance until it is
        ''' assigned.
        ''' </summary>
        <XmlElement("TableRelation")>
        Public Property TableRelation As List(Of TableRelation)

    End Class

    Public Class TableRelation

        <XmlElement("TableRelationLink")>
        Public Property TableRelationLink As List(Of TableRelationLink)
        <XmlAttribute("Id")>
        Public Property Id As String
        <XmlAttribute("SourceTable")>
        Public Property SourceTable As String
        <XmlAttribute("SourceTablename")>
        Public Property SourceTablename As String
        <XmlAttribute("DestinationTablename")>
        Public Property DestinationTablename As String
        <XmlAttribute("DestinationTable")>
        Public Property DestinationTable As String
        <XmlAttribute("SourceColumn")>
        Public Property SourceColumn As String
        <XmlAttribute("DestinationColumn")>
        Public Property DestinationColumn As String
        <XmlAttribute("RelationType")>
        Public Property RelationType As String
        <XmlAttribute("MultiJoin")>
        Public Property MultiJoin As String

        <XmlAttribute("Type")>
        Public Property Type As String
        ''' <summary>
        ''' As a Boolean attribute it is written as true or false, and it stays False when the
        ''' attribute is absent on read.
        ''' </summary>
        <XmlAttribute("NoDeleteCascade")>
        Public Property NoDeleteCascade As Boolean
        <XmlAttribute("Sort")>
        Public Property Sort As String
        <XmlAttribute("CynodorLinkID")>
        Public Property CynodorLinkID As String

    End Class

    Public Class TableMetadatas

        <XmlElement("TableMetadata")>
        Public Property TableMetadata As List(Of TableMetadata)

    End Class

    Public Class TableMetadata
        <XmlElement("TableMetadataId")>
        Public Property TableMetadataId As Guid
        <XmlElement("Key")>
        Public Property Key As String
        <XmlElement("Value")>
        Public Property Value As String
        <XmlElement("Value2")>
        Public Property Value2 As String
        <XmlElement("Category")>
        Public Property Category As String
    End Class
End Namespace
