' Holds the repeated User elements, with the list created empty on construction.
Imports System.Xml.Serialization

Namespace ImExport.Xml

   Public Class Users

      Public Sub New()
         User = New List(Of User)()
      End Sub

      <XmlElement("User")>
      Public Property User As List(Of User)
   End Class
End Namespace
