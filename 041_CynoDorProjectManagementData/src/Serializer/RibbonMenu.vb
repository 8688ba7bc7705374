' Holds a ribbon menu as a list of tabs and moves it to and from XML with XmlSerializer. Save
' writes the serialized text to a file, and Load reads a file back through Deserialize. A missing
' file yields an empty menu instead of an error.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Serializer
<XmlRoot("RibbonMenu")>
Public Class RibbonMenu

    Private _RibbonTabs As List(Of RibbonTab)

    Public Property RibbonTabs As List(Of RibbonTab)
        Get
            ' Created on first read so callers can add tabs without a null check.
            If _RibbonTabs Is Nothing Then _RibbonTabs = New List(Of RibbonTab)
            Return _RibbonTabs
        End Get
        Set(value As List(Of RibbonTab))
            _RibbonTabs = value
        End Set
    End Property

    ''' <summary>
    ''' Speichert den Inhalt als Datei
    ''' </summary>
    ''' <param name="fName">Zieldatei</param>
    Public Sub Save(fName As String)
        If String.IsNullOrEmpty(fName) = False Then
            File.WriteAllText(fName, Serialize)
        End If
    End Sub

    Private Function Serialize() As String
        Using sw As New StringWriter
            Dim ser As New XmlSerializer(GetType(Serializer.RibbonMenu))
            ser.Serialize(sw, Me)
            Return sw.ToString
        End Using
    End Function

    Public Shared Function Load(fName As String) As RibbonMenu
        ' An existing but empty file makes Deserialize return Nothing, so Load can return Nothing
        ' too.
        If File.Exists(fName) Then
            Return Deserialize(File.ReadAllText(fName))
        Else
            Return New RibbonMenu
        End If
    End Function

    Public Shared Function Deserialize(xmlstring As String) As RibbonMenu
        Dim obj As RibbonMenu = Nothing

        If String.IsNullOrEmpty(xmlstring) = False Then
            Using sr As New StringReader(xmlstring)
                Using xtr = New XmlTextReader(sr)
                    ' Clearing the resolver keeps the reader from fetching external DTDs or
                    ' entities while parsing.
                    xtr.XmlResolver = Nothing
                    Dim ser As New XmlSerializer(GetType(RibbonMenu))
                    obj = CType(ser.Deserialize(xtr), RibbonMenu)
                End Using
            End Using
        End If

        Return obj
    End Function

End Class

End Namespace
