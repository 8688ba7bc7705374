' Describes one update package: source and target versions, app name, user messages, a reactivate
' flag and the files to delete. It is stored as XML. One lazily built serializer is shared by the
' load and save methods.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.Schema

Namespace Update.Model
  Public Class Metainfo
    ''' <summary>
    ''' Built on first use and then reused. The class has no nested types, so the extra-types array
    ''' is empty.
    ''' </summary>
    Private Shared ReadOnly _serializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(Metainfo), GetType(Metainfo).GetNestedTypes))

    Public Shared Function DeserializeFromXml(filename As String) As Metainfo
      Dim stream As FileStream = Nothing
      Try
        stream = New FileStream(filename, FileMode.Open, FileAccess.Read)
        Return CType(_serializer.Value.Deserialize(stream), Metainfo)
      Finally
        ' Runs even when Deserialize throws, so the file handle is released on malformed XML.
        If Not IsNothing(stream) Then stream.Close()
      End Try
    End Function

    Public Shared Sub Serialize(filename As String, info As Metainfo)
      Dim stream As FileStream = Nothing
      Try
        ' FileMode.Create overwrites an existing file instead of appending.
        stream = New FileStream(filename, FileMode.Create, FileAccess.Write)
        _serializer.Value.Serialize(stream, info)
        stream.Flush()
      Finally
        If Not IsNothing(stream) Then stream.Close()
      End Try
    End Sub

    Public Property SourceVersion As String
    Public Property TargetVersion As String
    Public Property AppName As String
    Public Property MessageTip As String
    Public Property NotInstallingMessage As String
    Public Property ReactivateHint As Boolean

    ''' <summary>
    ''' Read-only, so XmlSerializer fills the existing list by adding items. Each item is a File
    ''' element.
    ''' </summary>
    <XmlArrayItem("File")>
    Public ReadOnly Property FilesToDelete As New List(Of String)

  End Class
End Namespace
