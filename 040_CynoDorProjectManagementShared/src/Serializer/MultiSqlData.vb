' Stores the width of a SQL editor dialog and round-trips it through an XML string rooted at
' MultiSqlEditor. It follows the same pattern as the editor data. It parses only text that starts
' with '<' and resolves no external resources. On failure it logs to the application protocol and
' returns Nothing rather than throwing.
Namespace Serializer
    <System.Xml.Serialization.XmlRootAttribute("MultiSqlEditor")> _
    Public Class MultiSqlData

#Region "Properties"
        ''' <summary>
        ''' The width is nullable, so a missing element reads back as Nothing and callers can keep
        ''' their own default instead of 0.
        ''' </summary>
        <Xml.Serialization.XmlElement("DialogWidth")>
        Public Property DialogWidth As Integer?

#End Region

#Region "Methods"

        ''' <summary>
        ''' Deserialisiert eine vorhandene Serialisierung der Klasse MultiSqlData und liefert eine Instanz von MultiSqlData zurück.
        ''' </summary>
        ''' <param name="xmlstring"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Deserialize(ByVal xmlstring As String) As MultiSqlData

            Dim sqlData As MultiSqlData = Nothing
            If Not String.IsNullOrEmpty(xmlstring) AndAlso xmlstring.StartsWith("<") Then

                Using reader = New IO.StringReader(xmlstring)

                    Using xmlReader = New Xml.XmlTextReader(reader)
                        xmlReader.XmlResolver = Nothing

                        Try

                            Dim serializer = New Xml.Serialization.XmlSerializer(GetType(MultiSqlData))
                            ' Malformed XML or a different root element throws here, is logged,
                            ' and leaves sqlData as Nothing.
                            sqlData = DirectCast(serializer.Deserialize(xmlReader), MultiSqlData)
                        Catch ex As Exception
                            ApplicationInfo.GetInfo.Protocol.Write(ex)
                        End Try

                    End Using

                End Using

            End If
            Return sqlData

        End Function

        Public Function Serialize() As String

            Using writer = New IO.StringWriter()

                Try

                    Dim serializer = New Xml.Serialization.XmlSerializer(GetType(MultiSqlData))
                    serializer.Serialize(writer, Me)
                    Return writer.ToString
                Catch ex As Exception
                    ApplicationInfo.GetInfo.Protocol.Write(ex)
                End Try
            End Using

            ' This is reached only when serialization failed.
            Return Nothing

        End Function

#End Region

    End Class

End Namespace
