' Holds the repeated UserGroup elements, and the constructor starts the list empty rather than
' Nothing.
Imports System.Xml.Serialization

Namespace ImExport.Xml

   Public Class UserGroups

      Public Sub New()
         UserGroup = New List(Of UserGroup)()
      End Sub

      <XmlElement("UserGroup")>
      Public Property UserGroup As List(Of UserGroup)

   End Class
End Namespace
