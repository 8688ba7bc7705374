' Reads .TAB table files as text to recover their column list, their table type and, for WMS
' tables, service settings from a referenced XML file. GetColumns finds the table definition
' block. It then parses either the "Fields" lines of native-style tables or the quoted column
' entries of ODBC tables, turning each into a Column through GetColumnFromLine. TableIsMappable
' and IsODBC both depend on GetMiTableType. WmsInfo loads its XML on first use and caches each
' value it derives.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions

Public Class MITabFileInfo

    ''' <summary>
    ''' Returns an empty list for an empty path, a missing file, or a file without a recognised TYPE
    ''' line in its "DEFINITION TABLE" block. The first TYPE line ends the scan, and its value
    ''' selects either the native path (a "Fields n" line, then n field lines) or the ODBC path (a
    ''' regex over the remaining text).
    ''' </summary>
    Public Shared Function GetColumns(fileName As String) As IEnumerable(Of IColumn)
        Dim columns As New List(Of IColumn)()
        If fileName.IsEmpty() OrElse Not File.Exists(fileName) Then
            Return columns
        End If

        Dim line As String
        Using reader As New StreamReader(fileName, Encoding.GetEncoding(1252))
            line = reader.ReadLine()
            Dim hasTableDefinitions As Boolean = False
            Dim isOdbcTable As Boolean = False
            Do While Not (line Is Nothing)
                line = line.Trim
                If line.IsEqual("DEFINITION TABLE", True) Then
                    line = reader.ReadLine()
                    Dim endOfTableDef As Boolean = False
                    While Not endOfTableDef
                        line = line.Trim
                        If line.StartsWithIC("TYPE") Then
                            endOfTableDef = True
                        End If

                        ' Substring(5) skips "TYPE ", so "Type NATIVE Charset ..." leaves "NATIVE
                        ' Charset ..." for the type checks below.
                        Dim rest = line.Substring(5)
                        ' A TYPE line naming a type in neither list still ends the scan, but it
                        ' leaves both flags False, so no columns are returned.
                        If rest.StartsWithIC(MITableType.NATIVE.ToString(), MITableType.LINKED.ToString(), MITableType.ACCESS.ToString(), MITableType.XLS.ToString(), MITableType.SHAPEFILE.ToString(), MITableType.ASCII.ToString(), MITableType.WFS.ToString(), MITableType.DBF.ToString(), MITableType.WKS.ToString()) Then
                            hasTableDefinitions = True
                            Exit While
                        End If

                        If rest.StartsWithIC(MITableType.ODBC.ToString()) Then
                            isOdbcTable = True
                            Exit While
                        End If

                        line = reader.ReadLine()
                    End While

                    ' Leaves the outer loop right after the TYPE line, so the next ReadLine in the
                    ' native path returns the "Fields" line.
                    If endOfTableDef Then
                        Exit Do
                    End If
                End If
                line = reader.ReadLine()
            Loop

            If hasTableDefinitions Then
                line = reader.ReadLine()
                ' Substring(7) drops "Fields ", so "Fields 3" yields 3 columns; Integer.Parse
                ' throws on any other text.
                line = line.Trim().Substring(7)

                Dim numberOfColumns As Integer = Integer.Parse(line)
                line = reader.ReadLine()
                ' Reads exactly numberOfColumns lines, and each index becomes that column's
                ' DefaultOrder.
                For columnNr As Integer = 0 To numberOfColumns - 1
                    columns.Add(GetColumnFromLine(line.Trim(), columnNr))
                    line = reader.ReadLine()
                Next
            ElseIf isOdbcTable Then
                Dim tabContent = reader.ReadToEnd()
                Dim columnIndex As Integer = 0
                ' Captures the text between a \column\N" = " prefix and the following " ;".
                ' Duplicate values are dropped, and the remaining quotes are removed before
                ' parsing, so indexes follow first occurrence.
                For Each columnLine As String In FindRegExDistinct(tabContent, """(?<=\\column\\[0-9]*"" = "")(.*?)(?= ;)")
                    columns.Add(GetColumnFromLine(columnLine.Replace("""", ""), columnIndex))
                    columnIndex += 1
                Next
            End If
        End Using

        Return columns
    End Function

    ''' <summary>
    ''' Splits a field definition on single spaces: token 0 is the name, token 1 the type, and later
    ''' tokens the size. Only Char and Decimal, in the two capitalisations tested, get a length;
    ''' other types keep length and places at 0. A line with fewer than two tokens throws before the
    ''' Try. Inside the Try, exceptions are swallowed, so values already parsed are kept and the
    ''' rest stay 0.
    ''' </summary>
    Private Shared Function GetColumnFromLine(line As String, order As Integer) As IColumn
        Dim columnName As String
        Dim length As Integer
        Dim dataType As String
        Dim decimalPlaces As Integer

        Dim p() As String = line.Split(" "c)
        columnName = p(0)
        dataType = p(1)

        Try
            If dataType = "char" OrElse dataType = "Char" Then
                ' "Name Char (30) ;" gives p(2) = "(30)", stripped to "30", so the length is 30; a
                ' failed TryParse leaves 0.
                Integer.TryParse(Helpers.StripBrackets(p(2)), length)
            ElseIf dataType = "decimal" OrElse dataType = "Decimal" Then
                ' "Wert Decimal (10,2) ;" and "Wert Decimal (10, 2) ;" give length 10 and 2 places.
                Integer.TryParse(Helpers.StripBrackets(p(2)).Split(","c)(0), length)
                ' When the places follow as a separate token and p(2) has no comma, they are
                ' parsed from p(3) as it stands.
                If p.Length > 3 AndAlso Not p(2).Contains(",") Then
                    Integer.TryParse(p(3), decimalPlaces)

                ElseIf p(2).Contains(",") Then
                    ' Splits the whole line at the comma: "Wert Decimal (10,2) ;" leaves "2) ;",
                    ' which becomes "2" after stripping brackets and trimming spaces and
                    ' semicolons.
                    Dim split = line.Split(","c)
                    Integer.TryParse(Helpers.StripBrackets(split(1)).Trim(" "c, ";"c), decimalPlaces)
                Else
                    Fehler.Protocol.Write(New Exception($"Ungültiges Format {line.Highlight}"))
                End If

            End If
        Catch ex As Exception
        End Try


        Return New Column With {
            .Name = columnName,
            .DisplayName = columnName,
            .DataType = dataType,
            .DataTypeLength = length,
            .DataTypeDecimalplaces = decimalPlaces,
            .DefaultOrder = order
        }
    End Function

    ''' <summary>
    ''' NATIVE, ACCESS, WFS and DBF tables count as mappable only when a .map file with the same
    ''' base name sits beside the .tab. XLS, ASCII and WKS never do. RASTER, TILESERVER, WMS, GRID
    ''' and every type not listed return True.
    ''' </summary>
    Public Shared Function TableIsMappable(fileName As String) As Boolean
        Select Case GetMiTableType(fileName)
            Case MITableType.NATIVE, MITableType.ACCESS, MITableType.WFS, MITableType.DBF
                Dim mapFile As String = Path.Combine(Path.GetDirectoryName(fileName), Path.GetFileNameWithoutExtension(fileName) & ".map")
                Return File.Exists(mapFile)

            Case MITableType.RASTER, MITableType.TILESERVER, MITableType.WMS, MITableType.GRID
                Return True

            Case MITableType.XLS, MITableType.ASCII, MITableType.WKS
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Shared Function IsODBC(fileName As String) As Boolean
        Dim tableType = GetMiTableType(fileName)
        If tableType = MITableType.ODBC Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A missing file, or a file whose text matches no type, counts as NATIVE. The whole text is
    ''' searched case-sensitively for Type NAME or Type "NAME", trying enum values in declaration
    ''' order, so the first declared name that matches wins.
    ''' </summary>
    Public Shared Function GetMiTableType(fileName As String) As MITableType
        If fileName.IsEmpty() OrElse Not File.Exists(fileName) Then
            Return MITableType.NATIVE
        End If

        Dim content As String = File.ReadAllText(fileName)
        For Each tableType As MITableType In [Enum].GetValues(GetType(MITableType)) _
                                                 .Cast(Of Object)() _
                                                 .Select(Function(n) CType(n, MITableType))
            If RegExMatch(content, $"Type {tableType.ToString()}") OrElse RegExMatch(content, $"Type ""{tableType.ToString()}""") Then
                Return tableType
            End If
        Next

        Return MITableType.NATIVE
    End Function

    ''' <summary>
    ''' Each property loads lazily and caches its value in a backing field, and all of them go
    ''' through TabXml, so the XML file is loaded once and then reused.
    ''' </summary>
    Public Class WmsInfo

        Public Sub New(layer As IGisApplication.IMapper.ILayer)
            MiTablePath = layer.Path
        End Sub

        Public Sub New(tabPath As String)
            MiTablePath = tabPath
        End Sub

        Public ReadOnly Property MiTablePath As String

        Private _tabXml As XElement

        ' .TAB XML
        Private ReadOnly Property TabXml As XElement
            Get
                If _tabXml Is Nothing Then
                    ' The first File "…" entry in the .tab, read as ISO-8859-1, names the XML
                    ' file, resolved against the .tab's folder. Without such an entry, indexing
                    ' the empty match collection throws.
                    Dim content As String = File.ReadAllText(MiTablePath, Encoding.GetEncoding("iso-8859-1"))
                    Dim fileNameRegex As New Regex("File ""(.*)""")
                    Dim tabXmlFileName As String = fileNameRegex.Matches(content)(0).Groups(1).Value
                    Dim miTabInfo As New FileInfo(MiTablePath)

                    _tabXml = XElement.Load(Path.Combine(miTabInfo.DirectoryName, tabXmlFileName))
                End If

                Return _tabXml
            End Get
        End Property

        Private _Http As XElement

        ' HTTP XML-Part
        Private ReadOnly Property HttpElement As XElement
            Get
                If _Http Is Nothing Then
                    ' First throws if the root has no HTTP child.
                    _Http = TabXml.Elements(XName.Get("HTTP", "")).First
                End If

                Return _Http
            End Get
        End Property

        Private _UrlMap As String

        Public ReadOnly Property UrlMap As String
            Get
                If _UrlMap Is Nothing Then
                    ' A missing GetMap attribute yields Nothing, which is not cached, so the
                    ' lookup repeats on every read.
                    _UrlMap = HttpElement.@GetMap
                End If

                Return _UrlMap
            End Get
        End Property

        Private _UrlCapabilities As String

        Public ReadOnly Property UrlCapabilities As String
            Get
                If _UrlCapabilities Is Nothing Then
                    ' Unlike UrlMap, a missing GetCapabilities attribute throws here through
                    ' First.
                    _UrlCapabilities = HttpElement.Attributes("GetCapabilities").First.Value
                End If

                Return _UrlCapabilities
            End Get
        End Property

        Private _srs As String

        Public ReadOnly Property Srs As String
            Get
                If _srs Is Nothing Then
                    _srs = TabXml.Elements(XName.Get("SRS", "")).First.Value
                End If

                Return _srs
            End Get
        End Property

        Private _Layers As List(Of String)

        Public ReadOnly Property Layers As List(Of String)
            Get
                If _Layers Is Nothing Then
                    ' Takes Layer elements at any depth, using the first Name child's value for
                    ' each, or Nothing if there is none. The cached list itself is returned, so
                    ' changes made by a caller show in later reads.
                    _Layers = (From l In TabXml.Descendants(XName.Get("Layer", "")) Select layer = l.Elements(XName.Get("Name", "")).Value Select layer).ToList
                End If
                Return _Layers
            End Get
        End Property

    End Class

End Class

Public Module Helpers

    ''' <summary>
    ''' Removes every curly, square and round bracket anywhere in the string, so "(10,2)" becomes
    ''' "10,2".
    ''' </summary>
    Public Function StripBrackets(str As String) As String
        Return str.Replace("{", "").Replace("}", "").Replace("[", "").Replace("]", "").Replace("(", "").Replace(")", "")
    End Function

    ''' <summary>
    ''' Matches are kept in first-occurrence order and trimmed when stored, while the duplicate test
    ''' uses the untrimmed match text.
    ''' </summary>
    Public Function FindRegExDistinct(str As String, regExPattern As String) As IEnumerable(Of String)
        Dim words As New List(Of String)
        Dim matchWords As MatchCollection = Regex.Matches(str, regExPattern)
        For Each word As Match In matchWords
            If Not words.Contains(word.Value) Then
                words.Add(word.Value.Trim)
            End If
        Next

        Return words
    End Function

    Public Function RegExMatch(content As String, find As String) As Boolean
        ' find is treated as a pattern, not literal text, and Singleline lets "." match across
        ' line breaks.
        Dim match As Match = Regex.Match(content, find, RegexOptions.Singleline)
        Return match.Success
    End Function

End Module

''' <summary>
''' Declares no members.
''' </summary>
Public Class ProjectManagementDatastore

End Class
