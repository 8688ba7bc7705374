' Holds a version string and a type, stored as XML. It shares one lazily created serializer
' between loading and saving, and uses the same stream handling as Metainfo.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema

Namespace Update.Model
  ''' <summary>
  ''' The root element is spelled "Versioninfo", not the class name, so files must use that spelling
  ''' to load.
  ''' </summary>
  <XmlRoot("Versioninfo")>
  Public Class VersionInfo
    Private Shared ReadOnly _serializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(VersionInfo), GetType(VersionInfo).GetNestedTypes))

    Public Shared Function DeserializeFromXml(filename As String) As VersionInfo
      Dim stream As FileStream = Nothing
      Try
        stream = New FileStream(filename, FileMode.Open, FileAccess.Read)
        Return CType(_serializer.Value.Deserialize(stream), VersionInfo)
      Finally
        If Not IsNothing(stream) Then stream.Close()
      End Try
    End Function

    ''' <summary>
    ''' FileMode.Create replaces any existing file. Finally closes the stream even if serialization
    ''' fails.
    ''' </summary>
    Public Shared Sub Serialize(filename As String, info As VersionInfo)
      Dim stream As FileStream = Nothing
      Try
        stream = New FileStream(filename, FileMode.Create, FileAccess.Write)
        _serializer.Value.Serialize(stream, info)
        stream.Flush()
      Finally
        If Not IsNothing(stream) Then stream.Close()
      End Try
    End Sub

    Public Property Version As String
    Public Property Type As String

  End Class
End Namespace
