' Defines XML-serializable module configuration records: each ModulConfiguration holds a label
' Guid and string settings written as child elements, and ModulConfigurations wraps a list of
' them.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ImExport.Xml

    Public Class ModulConfiguration
        <XmlElement("StaticlabelId")>
        Public Property StaticlabelId As Guid
        <XmlElement("MapLayer")>
        Public Property MapLayer As String
        <XmlElement("Sort")>
        Public Property Sort As String
        <XmlElement("DataText")>
        Public Property DataText As String
        <XmlElement("DataMax")>
        Public Property DataMax As String
        <XmlElement("DataSelect")>
        Public Property DataSelect As String
        <XmlElement("DataShow")>
        Public Property DataShow As String
    End Class

    Public Class ModulConfigurations
        ''' <summary>
        ''' XmlElement on a list writes each item as a repeated ModulConfigurations element, with no
        ''' extra wrapper element around the list.
        ''' </summary>
        <XmlElement("ModulConfigurations")>
        Public Property ModulConfigurations As List(Of ModulConfiguration)
    End Class
End Namespace
