' Root element of the XML manifest read and written by XmlSerializer: it carries groups, table
' relations and required users, plus flags saying which parts the package holds. Groups is created
' in the constructor, while TableRelations and Users start as Nothing.
Option Strict On

Imports System.Xml.Serialization
Namespace ImExport.Xml
    <XmlRoot("CynoDorData")>
    Public Class CynoDorData
        Public Sub New()
            Groups = New Groups()
        End Sub

        <XmlElement("Groups")>
        Public Property Groups As Groups

        <XmlElement("TableRelations")>
        Public Property TableRelations As TableRelations

        <XmlElement("Users")>
        Public Property Users As AllRequiredUsers

        <XmlElement("HasData")>
        Public Property HasData As Boolean

        <XmlElement("HasMacros")>
        Public Property HasMacros As Boolean

        <XmlElement("HasFileMacros")>
        Public Property HasFileMacros As Boolean

        <XmlElement("HasConfig")>
        Public Property HasConfig As Boolean

        ''' <summary>
        ''' XmlSerializer keeps the initializer value when an element is absent, so a manifest
        ''' without HasGroup reads as True.
        ''' </summary>
        <XmlElement("HasGroup")>
        Public Property HasGroup As Boolean = True

        ''' <summary>
        ''' Manifests lacking this element deserialize with "1.0".
        ''' </summary>
        <XmlElement("GeoZipVersion")>
        Public Property GeoZipVersion As String = "1.0"
    End Class

End Namespace
