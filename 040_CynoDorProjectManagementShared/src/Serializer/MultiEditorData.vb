' Holds an editor's layout options and converts them to and from an XML string rooted at
' MultiEditor. Deserialize and Serialize each build an XmlSerializer for the type. On an exception
' they log it to the application protocol and return Nothing instead of throwing, so callers must
' handle a missing result. The output of Serialize begins with an XML declaration, so it passes
' the input check in Deserialize.
Imports System.ComponentModel

Namespace Serializer
    <System.Xml.Serialization.XmlRootAttribute("MultiEditor")>
    Public Class MultiEditorData

#Region "Klassen"

        ''' <summary>
        ''' The Description texts are for display only, because XmlSerializer writes the member
        ''' names; renaming a member breaks stored XML. Unknown is the zero value and the result
        ''' when Filecard is absent.
        ''' </summary>
        Public Enum FileCardType
            <Description("")> Unknown
            <Description("automatisch")> Automatic
            <Description("Fachprogramm")> DeveloperApplication
            <Description("Dokumentenverwaltung")> Documentmanagement
            ' Names 036 (CynoDor.Management) uses.
            folder
            linkfile
        End Enum

#End Region

#Region "Properties"
        <Xml.Serialization.XmlElement("Filecard")> _
        Public Property FileCard As FileCardType

        <Xml.Serialization.XmlElement("Textwidth")> _
        Public Property TextWidth As Integer

        <Xml.Serialization.XmlElement("Fieldwidth")> _
        Public Property FieldWidth As Integer


        <Xml.Serialization.XmlElement("ColumnSelected")> _
        Public Property ColumnSelected As Integer

        <Xml.Serialization.XmlElement("Memofield")> _
        Public Property MemoField As String


        <Xml.Serialization.XmlElement("ColumnHeightAutomatic")> _
        Public Property ColumnHeightAutomatic As Boolean

        <Xml.Serialization.XmlElement("Automenue")> _
        Public Property AutoMenu As Boolean

#End Region

#Region "Methods"

        ''' <summary>
        ''' Deserialisiert eine vorhandene Serialisierung der Klasse MultiEditorData und liefert eine Instanz von MultiEditorData zurück.
        ''' </summary>
        ''' <param name="xmlstring"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserialize(ByVal xmlstring As String) As MultiEditorData

            Dim editorData As MultiEditorData = Nothing
            ' Null, empty, or text that does not start with '<' (leading whitespace included)
            ' skips parsing and yields Nothing.
            If Not String.IsNullOrEmpty(xmlstring) AndAlso xmlstring.StartsWith("<") Then

                Using reader = New IO.StringReader(xmlstring)

                    Using xmlReader = New Xml.XmlTextReader(reader)
                        ' With no resolver, external DTDs or entities referenced by the text are
                        ' not fetched.
                        xmlReader.XmlResolver = Nothing

                        Try
                            Dim serializer = New Xml.Serialization.XmlSerializer(GetType(MultiEditorData))
                            ' Malformed XML or a different root element throws here, is logged,
                            ' and leaves editorData as Nothing.
                            editorData = DirectCast(serializer.Deserialize(xmlReader), MultiEditorData)
                        Catch ex As Exception
                            ApplicationInfo.GetInfo.Protocol.Write(ex)
                        End Try

                    End Using

                End Using

            End If
            Return editorData

        End Function

        Public Function Serialize() As String

            Using writer = New IO.StringWriter()

                Try
                    Dim serializer = New Xml.Serialization.XmlSerializer(GetType(MultiEditorData))
                    serializer.Serialize(writer, Me)
                    ' The declaration names utf-16, because that is the encoding a StringWriter
                    ' reports.
                    Return writer.ToString
                Catch ex As Exception
                    ApplicationInfo.GetInfo.Protocol.Write(ex)
                End Try
            End Using

            Return Nothing

        End Function


#End Region

    End Class

End Namespace
