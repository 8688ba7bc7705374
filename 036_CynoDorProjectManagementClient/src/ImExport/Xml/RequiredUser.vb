Imports System.Xml
Imports System.Xml.Serialization

Namespace ImExport.Xml

    ''' <summary>
    ''' XmlSerializer writes each property as a child element named by its attribute.
    ''' </summary>
    Public Class RequiredUser
        <XmlElement("GroupUserID")>
        Public Property GroupUserID As Guid
        <XmlElement("Name")>
        Public Property Name As String
        ''' <summary>
        ''' Status stays free text, with no checks on its value here.
        ''' </summary>
        <XmlElement("UserStatus")>
        Public Property UserStatus As String
    End Class

End Namespace
