' Holds a user name serialized as a single Name element.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ImExport.Xml
    Public Class User
        <XmlElement("Name")>
        Public Property Name As String

    End Class
End Namespace
