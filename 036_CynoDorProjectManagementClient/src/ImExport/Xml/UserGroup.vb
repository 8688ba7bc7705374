' XML shape of one user group: its id, its name, a nested Users list and a status kept as plain
' text.
Imports System.Xml.Serialization

Namespace ImExport.Xml

   Public Class UserGroup


      <XmlElement("GroupUserGroupId")>
      Public Property GroupUserGroupId As Guid

      <XmlElement("Name")>
      Public Property Name As String

      <XmlElement("Users")>
      Public Property Users As Users

      <XmlElement("UserStatus")>
      Public Property UserStatus As String

   End Class
End Namespace
