' Parses a MapInfo workspace file once, at construction, and keeps the legend-window and
' map-window command text as MapCommand. It also keeps the first map position/width text as
' MapSize, the coordinate-system text as MapSettings, and the OPEN TABLE and ADD COLUMN lines it
' finds. MapLayer, Legends and Shades are built lazily from MapCommand on first access, by
' splitting it on newlines and walking the lines with a hand-advanced index. Shades first rebuilds
' MapLayer and then pairs SHADE blocks with the layers that pass a filter, by position. Both
' Shades and Legends read names from the ILayer list given to the first constructor, indexed by
' 1-based layer id. In a Finally block the workspace file name is handed to InOut.DeleteFile once
' parsing ends, whether it succeeded or threw.
Imports CynoDor.Shared.Tools
Imports System.Text
Namespace Gis.MapInfo
Public Class MIWorkspaceParser
#Region "Class Layer"
    ''' <summary>
    ''' Settings taken from one LAYER block by CreateLayer. The string fields start empty, and
    ''' CreateShades relies on that when it tests font, transparency and grayscale with
    ''' String.IsNullOrEmpty. An empty selectable value lowercases to "" rather than "off", so such
    ''' a layer is filtered out there.
    ''' </summary>
    Public Class Layer
        Property layerid As Integer
        Property display As Layerdisplaytype
        Property globalstyle As String = String.Empty
        Property position As String = String.Empty
        Property font As String = String.Empty
        Property parallel As String = String.Empty
        Property follow As String = String.Empty
        Property auto As String = String.Empty
        Property overlap As String = String.Empty
        Property duplicates As String = String.Empty
        Property offset As String = String.Empty
        Property visibility As String = String.Empty
        ''' <summary>
        ''' Set True only when an INFLECT line appears between the layer's display line and its
        ''' LABEL line.
        ''' </summary>
        Property inflect As Boolean = False
        Property selectable As String = String.Empty
        Property transparency As String = String.Empty
        Property grayscale As String = String.Empty
    End Class
#End Region

#Region "Class Legend"
    ''' <summary>
    ''' One SET LEGEND block, filled by CreateLegend. Every scalar field holds the raw token text;
    ''' layerid is parsed to an integer only to look up the layer name.
    ''' </summary>
    Public Class Legend
        Property layerid As String = String.Empty
        Property layername As String = String.Empty
        Property legendname As String = String.Empty
        Property display As String = String.Empty
        Property shades As String = String.Empty
        Property symbols As String = String.Empty
        Property lines As String = String.Empty
        Property count As String = String.Empty
        Property title As String = String.Empty
        Property subtitle As String = String.Empty
        Property ascending As String = String.Empty
        Property rangesFont As String = String.Empty
        ''' <summary>
        ''' Stays Nothing until CreateLegend assigns the parsed range list.
        ''' </summary>
        Property ranges As List(Of Range)
        Property stylesize As String = String.Empty
        Private mText As StringBuilder
        ''' <summary>
        ''' Created on first access, so every line appended through AppendLine lands in the same
        ''' builder.
        ''' </summary>
        ReadOnly Property Text As StringBuilder
            Get
                If mText Is Nothing Then
                    mText = New StringBuilder
                End If
                Return mText
            End Get
        End Property

        ''' <summary>
        ''' Unlike Shade.AppendLine, the value first goes through ReplaceWith with the pattern
        ''' "\n|\r" and an empty replacement. The lines CreateLegend passes come from splitting
        ''' MapCommand on "\n" only, so they can still carry a trailing carriage return.
        ''' </summary>
        Public Sub AppendLine(value As String)
            Text.AppendLine(value.ReplaceWith("\n|\r", ""))
        End Sub
    End Class
#End Region

#Region "Class Range"
    ''' <summary>
    ''' One entry line of a legend. Shadecolumnvalue is the quoted token after "range", DisplayValue
    ''' is the label text, and Display comes from the on/off word after "display".
    ''' </summary>
    Public Class Range
        Property DisplayValue As String = String.Empty
        Property Display As Boolean
        Property Shadecolumnvalue As String = String.Empty
    End Class
#End Region

#Region "Class TempColumn"
    ''' <summary>
    ''' Table and column names cut from one collected ADD COLUMN line by TempColumns.
    ''' </summary>
    Public Class TempColumn
        Property Name As String
        Property TableName As String
    End Class
#End Region


#Region "Class Shade"
    ''' <summary>
    ''' One SHADE block from the map section. Layerid, Zoommax and Zoommin keep their -1 defaults
    ''' when no filtered layer pairs with the shade, and the zoom values also keep them when the
    ''' paired ILayer has DisplayWithinRange False.
    ''' </summary>
    Public Class Shade
        Property Shadeid As String = String.Empty
        Property Layerid As Integer = -1
        Property Zoommax As Double = -1
        Property Zoommin As Double = -1
        Property Shadedisplay As Layerdisplaytype = Layerdisplaytype.value
        Property ColumnExpression As String = String.Empty
        Property Type As String = String.Empty
        Property Layername As String = String.Empty
        Property ShadeDescription As String = String.Empty
        ''' <summary>
        ''' Assigned only by CreateShades; it is empty, not Nothing, for shade types that match no
        ''' Case.
        ''' </summary>
        Property Shadeparts As List(Of Shadepart)
        ''' <summary>
        ''' Receives the literal "style replace off" when a line of the block contains "style
        ''' replace  off", written with double spaces.
        ''' </summary>
        Property StyleReplace As String = String.Empty
        Private _text As StringBuilder
        ReadOnly Property Text As StringBuilder
            Get
                If _text Is Nothing Then
                    _text = New StringBuilder
                End If
                Return _text
            End Get
        End Property
        Public Sub AppendLine(value As String)
            Text.AppendLine(value)
        End Sub
    End Class
#End Region

#Region "Class Shadepart"
    ''' <summary>
    ''' One value/style pair of a shade. ColumnValue stays empty for bar and pie parts, which carry
    ''' only a style.
    ''' </summary>
    Public Class Shadepart
        Property Label As String = String.Empty
        Property ColumnValue As String = String.Empty

        Private _style As String = String.Empty
        ''' <summary>
        ''' A style that names a brush but no pen gets a fixed Pen clause appended on assignment, so
        ''' every stored brush style also carries a pen.
        ''' </summary>
        Property Style As String
            Get
                Return _style
            End Get
            Set(value As String)
                If value.ContainsIC("BRUSH") AndAlso Not value.ContainsIC("PEN") Then
                    value &= " Pen (1,2,0)"
                End If
                _style = value
            End Set
        End Property
    End Class
#End Region


    ''' <summary>
    ''' Mapped from the token after "display" in CreateLayer; any token other than global, value or
    ''' off becomes graphic.
    ''' </summary>
    Enum Layerdisplaytype
        off = 0
        graphic = 1
        [global] = 2
        value = 3
    End Enum

#Region "Member"
    Private Property FileName As String
    ''' <summary>
    ''' Filled during parsing with OPEN TABLE lines whose text does not end with HIDE INTERACTIVE.
    ''' </summary>
    Private _OpenTableCommands As List(Of String)
    Private ReadOnly Property OpenTableCommands As List(Of String)
        Get
            If IsNull(_OpenTableCommands) Then _OpenTableCommands = New List(Of String)
            Return _OpenTableCommands
        End Get
    End Property

    ''' <summary>
    ''' Raw ADD COLUMN lines; TempColumns derives its entries from this list.
    ''' </summary>
    Private _AddColumnCommands As List(Of String)
    Private ReadOnly Property AddColumnCommands As List(Of String)
        Get
            If IsNull(_AddColumnCommands) Then _AddColumnCommands = New List(Of String)
            Return _AddColumnCommands
        End Get
    End Property
    ''' <summary>
    ''' Window command text gathered by ParseWorkspace. The map-section lines in it were trimmed as
    ''' they were read, which is why the builders can test line prefixes without trimming first.
    ''' </summary>
    Property MapCommand As String


    ''' <summary>
    ''' Holds the first POSITION line plus a space, followed by the next line when that line begins
    ''' with WIDTH; it stays empty when no POSITION line follows MAP FROM.
    ''' </summary>
    Property MapSize As String
        Get
            Return _MapSize
        End Get
        Set(value As String)
            _MapSize = value
        End Set
    End Property

    ''' <summary>
    ''' Space-joined lines from the first COORDSYS line up to, but not including, the SET MAP line.
    ''' </summary>
    Property MapSettings As String
        Get
            Return _MapSettings
        End Get
        Set(value As String)
            _MapSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects only whether the file existed at construction. A parse error escapes as an
    ''' exception, since the Try has no Catch, and leaves this value True.
    ''' </summary>
    Property IsValid As Boolean
        Get
            Return _IsValid
        End Get
        Set(value As Boolean)
            _IsValid = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by the two-argument constructor. Without it, Shades throws, and Legends fails as
    ''' soon as a SET LEGEND block needs a layer name.
    ''' </summary>
    Private Property Layers As List(Of CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayer)
    ''' <summary>
    ''' Built on first read by CreateLayer, which assigns the result back through this setter.
    ''' </summary>
    Property MapLayer As List(Of Layer)
        Get
            If _mapLayer Is Nothing Then
                CreateLayer()
            End If
            Return _mapLayer
        End Get
        Set(value As List(Of Layer))
            _mapLayer = value
        End Set
    End Property

    ''' <summary>
    ''' Built on first read by CreateLegend, which needs Layers to resolve each legend's layer id.
    ''' </summary>
    Property Legends As List(Of Legend)
        Get
            If _legends Is Nothing Then
                CreateLegend()
            End If
            Return _legends
        End Get
        Set(value As List(Of Legend))
            _legends = value
        End Set
    End Property

    ''' <summary>
    ''' CreateLayer runs before CreateShades because CreateShades filters MapLayer. This rebuilds
    ''' MapLayer even if it was already read or assigned, and replaces it.
    ''' </summary>
    Property Shades As List(Of Shade)
        Get
            If _shades Is Nothing Then
                CreateLayer()
                CreateShades()
            End If
            Return _shades
        End Get
        Set(value As List(Of Shade))
            _shades = value
        End Set
    End Property

    ''' <summary>
    ''' Built once from AddColumnCommands by splitting on single spaces. For ADD COLUMN "Stanavg"
    ''' (fc_copy float), token 2 gives the table Stanavg with its quotes removed, and token 3 gives
    ''' the column fc_copy with "(" removed. A run of spaces yields empty tokens and shifts these
    ''' positions.
    ''' </summary>
    ReadOnly Property TempColumns As List(Of TempColumn)
        Get
            'OPEN TABLE "Stanavg"  ADD COLUMN "fc_copy" (  float  )  
            If _TempColumns Is Nothing Then
                _TempColumns = New List(Of TempColumn)
                For Each item In AddColumnCommands
                    Dim values = item.Split({" "c})

                    _TempColumns.Add(New TempColumn With {.Name = values(3).Replace("(", ""), .TableName = values(2).Replace("""", "")})
                Next
            End If
            Return _TempColumns
        End Get
    End Property

    Property WindowID As Integer
        Get
            Return _WindowID
        End Get
        Set(value As Integer)
            _WindowID = value
        End Set
    End Property

    Private _mapLayer As List(Of Layer)
    Private _legends As List(Of Legend)
    Private _shades As List(Of Shade)
    Private _TempColumns As List(Of TempColumn)

    Private _WindowID As Integer
    Private _MapSize As String
    Private _MapSettings As String
    Private _IsValid As Boolean
#End Region


#Region "Konstruktor"
    ''' <summary>
    ''' Parses at once. Init runs first so that MapSize, MapSettings and MapCommand are empty
    ''' strings, not Nothing, when the file is missing and ParseWorkspace does nothing.
    ''' </summary>
    Sub New(workspaceFileName As String, mapinfolayer As List(Of CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayer))
        FileName = workspaceFileName
        Layers = mapinfolayer
        IsValid = IO.File.Exists(FileName)
        Init()
        ParseWorkspace()
    End Sub
    ''' <summary>
    ''' Same as the other constructor but leaves Layers Nothing, so only MapLayer, TempColumns and
    ''' the raw command properties are usable.
    ''' </summary>
    Sub New(workspaceFileName As String)
        FileName = workspaceFileName
        IsValid = IO.File.Exists(FileName)
        Init()
        ParseWorkspace()
    End Sub
#End Region

    Private Sub Init()
        MapSize = String.Empty
        MapSettings = String.Empty
        MapCommand = String.Empty
    End Sub

    ''' <summary>
    ''' Single pass over the file. Each line is trimmed, and lines beginning with "!" are ignored.
    ''' Legend-window lines and everything from MAP FROM onward go into MapCommand, while OPEN TABLE
    ''' and ADD COLUMN lines go into their own lists.
    ''' </summary>
    Private Sub ParseWorkspace()
        If IsValid Then
            Try
                Dim MapWindowBuilder As New StringBuilder
                Dim size As String = ""
                Dim coordsys As String = ""
                Using sr As New IO.StreamReader(FileName, Encoding.GetEncoding(1252))
                    Dim line = sr.ReadLine()
                    Do While line IsNot Nothing
                        line = line.Trim
                        ' Cleared when an inner loop has already read the next unhandled line.
                        ' Without that, the outer ReadLine would skip it.
                        Dim doNext As Boolean = True
                        If Not line.StartsWithIC("!") Then
                            If line.StartsWithIC("SET WINDOW LEGEND") Then
                                MapWindowBuilder.AppendLine(line)
                                line = sr.ReadLine()
                                ' Continuation lines are recognised on the raw, untrimmed text by
                                ' their leading space, and they are appended untrimmed.
                                Do While line.StartsWithIC(" ")
                                    MapWindowBuilder.AppendLine(line)
                                    line = sr.ReadLine()
                                Loop
                                doNext = False
                            ElseIf line.StartsWithIC("OPEN WINDOW LEGEND") Then
                                MapWindowBuilder.AppendLine(line)
                            ElseIf line.StartsWithIC("OPEN TABLE") Then
                                If Not line.EndsWithIC("HIDE INTERACTIVE") Then
                                    OpenTableCommands.Add(line)
                                End If
                            ElseIf line.StartsWithIC("ADD COLUMN") Then
                                AddColumnCommands.Add(line)
                            ElseIf line.StartsWithIC("MAP FROM") Then
                                Do While line IsNot Nothing
                                    line = line.Trim
                                    ' Only the first POSITION line is taken. The line read after
                                    ' it is appended to size when it starts with WIDTH and is
                                    ' appended to the map text at the end of the iteration in
                                    ' every case, so it is not lost.
                                    If line.StartsWithIC("POSITION") AndAlso String.IsNullOrEmpty(size) Then
                                        size = line & " "
                                        MapWindowBuilder.AppendLine(line)
                                        line = sr.ReadLine()
                                        line = line.Trim
                                        If line.StartsWithIC("WIDTH") Then
                                            size &= line
                                        End If
                                    ElseIf line.StartsWithIC("COORDSYS") AndAlso String.IsNullOrEmpty(coordsys) Then
                                        ' Collects lines from COORDSYS until a SET MAP line. That
                                        ' SET MAP line is then appended to the map text at the end
                                        ' of the iteration but is left out of coordsys, which ends
                                        ' with a trailing space.
                                        Do While IsNotNull(line) AndAlso Not line.StartsWithIC("SET MAP")
                                            coordsys &= line & " "
                                            MapWindowBuilder.AppendLine(line)
                                            line = sr.ReadLine()
                                            line = line.Trim
                                        Loop
                                    End If
                                    MapWindowBuilder.AppendLine(line)
                                    line = sr.ReadLine()
                                Loop
                            End If
                        End If
                        If doNext Then line = sr.ReadLine()
                    Loop
                End Using
                ' Assigned only after the whole file was read, so an exception leaves the values
                ' Init set.
                MapCommand = MapWindowBuilder.ToString
                MapSize = size
                MapSettings = coordsys
            Finally
                InOut.DeleteFile(FileName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads SHADE blocks from the first map section. A second SET MAP line or a SET LEGEND line
    ''' stops the scan. Each block becomes a Shade with parts according to its type, and the shades
    ''' are then paired with the filtered layers.
    ''' </summary>
    Private Sub CreateShades()
        If Layers Is Nothing Then
            Throw New Exception($"Zum korrekten Ermitteln von Legenden/Layerbeziehnung ist es erforderlich das dem MIWorkspaceparser beim Erstellen die betroffenen ILayer Objekte übergeben werden.")
        End If
        Dim listMapShades As New List(Of Shade)
        ' Splitting on "\n" alone can leave a trailing carriage return on each line. The Trim
        ' calls used below remove it, and the prefix tests are not affected by it.
        Dim lines() As String = Text.RegularExpressions.Regex.Split(MapCommand, "\n")
        Dim mapsectionpart As Integer = 0

        For i As Integer = 0 To lines.Count - 1

            If lines(i).StartsWithIC("SET MAP") Then
                If mapsectionpart = 1 Then Exit For
                mapsectionpart = 1
            End If
            If lines(i).StartsWithIC("SET LEGEND") Then Exit For
            If lines(i).StartsWithIC("SHADE") Then

                ' Tokens are split on single spaces. For shade 3 with Pop ranges, the id is 3, the
                ' expression is Pop and the type is ranges. When token 4 is exactly "ignore", the
                ' type is taken from token 6 instead.
                Dim templine = lines(i).Split({" "c})
                Dim s As New Shade
                s.AppendLine(lines(i))
                s.Shadeid = templine(1).Trim
                s.ColumnExpression = templine(3).Trim
                s.Type = templine(4).Trim
                If templine(4) = "ignore" Then s.Type = templine(6).Trim
                Dim parts As New List(Of Shadepart)
                ' The type is compared exactly, so any other type gives a shade with no parts.
                ' Each Case consumes lines until a trimmed line starts with "default" or "#", and
                ' leaves i on that line for the check after the Select; the For increment then
                ' moves past it.
                Select Case s.Type
                    Case "values"
                        s.ShadeDescription = s.ColumnExpression
                        i += 1
                        Do While lines(i) IsNot Nothing AndAlso
                                Not lines(i).Trim.StartsWithIC("default") AndAlso
                                Not lines(i).Trim.StartsWithIC("#")
                            s.AppendLine(lines(i))
                            Dim p As New Shadepart
                            Dim temp = lines(i).Trim
                            temp = temp.TrimEnd(" ,".ToCharArray)
                            ' For a quoted value such as "Berlin" Brush (...), the text between
                            ' the first pair of quotes is the value and the rest is the style. An
                            ' empty quoted value produces no part.
                            If temp.StartsWithIC("""") Then
                                p.ColumnValue = temp.Split(""""c)(1)
                                If Not String.IsNullOrEmpty(p.ColumnValue) Then
                                    p.Style = temp.Replace($"""{p.ColumnValue}""", "").Trim
                                    parts.Add(p)
                                End If
                            Else
                                ' Unquoted form: the first token is the value. TrimStart treats
                                ' the value as a set of characters, so it strips every leading
                                ' character found in the value, not just the value as a prefix.
                                p.ColumnValue = temp.Split({" "c})(0)
                                p.Style = temp.TrimStart(p.ColumnValue.ToCharArray).Trim
                                parts.Add(p)
                            End If

                            If InStr((lines(i)), "style  replace  off") > 0 Then s.StyleReplace = "style replace off"
                            i += 1
                        Loop
                    Case "ranges"
                        s.ShadeDescription = s.ColumnExpression
                        i += 1
                        'Teste ob Style replace off 
                        For j As Integer = i To lines.Count - 1
                            If lines(j).Trim.StartsWithIC("default") OrElse lines(j).Trim.StartsWithIC("#") Then Exit For
                            If InStr(lines(j), "style  replace  off") > 0 Then s.StyleReplace = "style replace off"
                        Next
                        Do While lines(i) IsNot Nothing AndAlso Not lines(i).Trim.StartsWithIC("default") AndAlso Not lines(i).Trim.StartsWithIC("#")

                            s.AppendLine(lines(i))
                            Dim temp = lines(i).Trim
                            temp = temp.TrimEnd(" ,".ToCharArray)
                            Dim helper() As String = temp.Split({" "c})
                            Dim p As New Shadepart
                            ' For 1: 10 Brush (...), the value is "1: 10". The style is cut out
                            ' with that text before ":" is turned into " -", so the stored value
                            ' ends as "1 - 10".
                            p.ColumnValue = helper(0) & " " & helper(1)
                            p.Style = temp.Replace(p.ColumnValue, "").Trim
                            p.ColumnValue = p.ColumnValue.Replace(":", " -")
                            parts.Add(p)
                            i += 1
                        Loop
                    ' Lines before a line beginning with "style" are only recorded in the shade
                    ' text. The line after it, and every later line up to the terminator, becomes
                    ' a part whose style is the trimmed line, with trailing commas and spaces
                    ' removed.
                    Case "bar"
                        s.ShadeDescription = s.ColumnExpression
                        i += 1
                        Dim foundstyle As Boolean = False
                        Do While lines(i) IsNot Nothing AndAlso Not lines(i).Trim.StartsWithIC("default") AndAlso Not lines(i).Trim.StartsWithIC("#")
                            s.AppendLine(lines(i))
                            If lines(i).StartsWithIC("style") Then
                                foundstyle = True
                                i += 1
                                s.AppendLine(lines(i))
                            End If

                            If foundstyle Then
                                Dim p As New Shadepart
                                lines(i) = lines(i).TrimEnd(" ,".ToCharArray)
                                p.Style = lines(i).Trim
                                parts.Add(p)
                            End If
                            i += 1
                        Loop
                    ' Handled the same way as bar: parts start with the line after the first
                    ' "style" line.
                    Case "pie"
                        s.ShadeDescription = s.ColumnExpression
                        i += 1
                        Dim foundstyle As Boolean = False
                        Do While lines(i) IsNot Nothing AndAlso Not lines(i).Trim.StartsWithIC("default") AndAlso Not lines(i).Trim.StartsWithIC("#")
                            s.AppendLine(lines(i))
                            If lines(i).StartsWithIC("style") Then
                                foundstyle = True
                                i += 1
                                s.AppendLine(lines(i))
                            End If
                            If foundstyle Then
                                Dim p As New Shadepart
                                lines(i) = lines(i).TrimEnd(" ,".ToCharArray)
                                p.Style = lines(i).Trim
                                parts.Add(p)
                            End If
                            i += 1
                        Loop
                End Select

                ' i points at the terminating line here, so that line is also checked for the
                ' replace-off marker.
                If InStr((lines(i)), "style  replace  off") > 0 Then s.StyleReplace = "style replace off"
                s.Shadeparts = parts
                listMapShades.Add(s)
            End If
        Next
        ' A layer pairs with a shade only if its display is value or off, it has no label font,
        ' selectable is "off", it has no INFLECT line, and it has no transparency or grayscale
        ' value.
        Dim layerlist = MapLayer.Where(Function(l) (l.display = Layerdisplaytype.value OrElse l.display = Layerdisplaytype.off) AndAlso
                                                    (String.IsNullOrEmpty(l.font)) AndAlso l.selectable.ToLower = "off" AndAlso Not l.inflect AndAlso String.IsNullOrEmpty(l.transparency) AndAlso
                                                    String.IsNullOrEmpty(l.grayscale))
        Dim tempLayer = layerlist.Select(Function(l) l).ToList()

        ' After the reversal, shade 0 pairs with the last qualifying layer, shade 1 with the one
        ' before it, and so on. Layers beyond the shade count are ignored.
        tempLayer.Reverse()
        For i As Integer = 0 To tempLayer.Count - 1
            If i < listMapShades.Count Then
                ' Layer ids from the workspace are 1-based positions in the ILayer list given to
                ' the constructor.
                Dim currentLI = Layers(tempLayer(i).layerid - 1)
                Dim layername As String = currentLI.Name
                ' The name is cut at its last "(". "Towns (Points)" becomes "Towns " and keeps the
                ' trailing space.
                If layername.Contains("(") Then
                    layername = layername.Remove(layername.LastIndexOf("("))
                End If
                listMapShades(i).Layername = layername
                listMapShades(i).Shadedisplay = tempLayer(i).display
                listMapShades(i).Layerid = tempLayer(i).layerid
                If currentLI.DisplayWithinRange Then
                    listMapShades(i).Zoommax = currentLI.DisplayZoomMax
                    listMapShades(i).Zoommin = currentLI.DisplayZoomMin
                End If
            End If
        Next
        Me.Shades = listMapShades
    End Sub

    ''' <summary>
    ''' Expects a fixed line order after SET LEGEND: layer id, display, shades, symbols, lines,
    ''' count, title, subtitle, ascending, an optional style size line, then the ranges font. Each
    ''' value is the second space-separated token, except title and subtitle, which keep everything
    ''' after their first space. The range lines follow.
    ''' </summary>
    Private Sub CreateLegend()
        Dim listMapLegends As New List(Of Legend)
        Dim lines As List(Of String) = Text.RegularExpressions.Regex.Split(MapCommand, "\n").ToList

        For i As Integer = 0 To lines.Count - 1
            If lines(i).StartsWithIC("SET LEGEND") Then
                Dim currentLegend As New Legend
                currentLegend.AppendLine(lines(i))
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.layerid = lines(i).Trim.Split({" "c})(1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.display = lines(i).Trim.Split({" "c})(1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.shades = lines(i).Trim.Split({" "c})(1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.symbols = lines(i).Trim.Split({" "c})(1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.lines = lines(i).Trim.Split({" "c})(1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.count = lines(i).Trim.Split({" "c})(1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.title = lines(i).Trim
                Dim index As Integer = currentLegend.title.IndexOf(" ")
                currentLegend.title = currentLegend.title.Remove(0, index + 1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.subtitle = lines(i).Trim
                index = currentLegend.subtitle.IndexOf(" ")
                currentLegend.subtitle = currentLegend.subtitle.Remove(0, index + 1)
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.ascending = lines(i).Trim.Split({" "c})(1)
                ' Peeks one line ahead, so a missing style size line does not shift the
                ' ranges-font line.
                If lines(i + 1).StartsWithIC("style size") Then
                    i += 1
                    currentLegend.AppendLine(lines(i))
                    currentLegend.stylesize = lines(i).Trim.Split({" "c})(2)
                End If
                i += 1
                currentLegend.AppendLine(lines(i))
                currentLegend.rangesFont = lines(i).Trim.Split({" "c})(2)
                ' Throws when the id token is not an integer. The full name, parenthesis included,
                ' becomes legendname, and only layername is cut.
                Dim templayername As String = Layers(Integer.Parse(currentLegend.layerid) - 1).Name
                currentLegend.legendname = templayername
                If templayername.Contains("(") Then
                    templayername = templayername.Remove(templayername.LastIndexOf("("))
                End If

                currentLegend.layername = templayername

                Dim rangesList As New List(Of Range)
                i += 1
                Do While lines(i) IsNot Nothing AndAlso
                         Not String.IsNullOrEmpty(lines(i)) AndAlso
                         Not lines(i).StartsWithIC("CREATE CARTOGRAPHIC LEGEND") AndAlso
                         Not lines(i).StartsWithIC("SET WINDOW FRONTWINDOW") AndAlso
                         Not lines(i).StartsWithIC("SET LEGEND")
                    currentLegend.AppendLine(lines(i))
                    Dim r As New Range
                    ' For range "A"  "Alpha" display on, splitting on "display" gives the text
                    ' before it and "on". Any word other than on or off leaves Display False.
                    Dim temp = Text.RegularExpressions.Regex.Split(lines(i).Trim.TrimEnd(" ,".ToCharArray), "display")
                    Select Case temp(1).Trim
                        Case "off"
                            r.Display = False
                        Case "on"
                            r.Display = True
                    End Select
                    Dim tempDisplayValue = temp(0).Trim
                    ' The shade value sits between "range " and the first double space, here "A"
                    ' with its quotes stripped. The rest, "Alpha", becomes DisplayValue.
                    If tempDisplayValue.StartsWithIC("range") Then
                        Dim rangeIndex = tempDisplayValue.IndexOf("  ")
                        Dim shadecolval = tempDisplayValue.Substring("range ".Length, rangeIndex - "range ".Length).TrimStart("""").TrimEnd("""")
                        r.Shadecolumnvalue = shadecolval
                        tempDisplayValue = tempDisplayValue.Substring(rangeIndex)
                    End If
                    r.DisplayValue = tempDisplayValue.Trim.TrimStart("""").TrimEnd("""")
                    ' Entries whose shade value is "default" are left out; lines without the range
                    ' prefix keep an empty shade value and are kept.
                    If Not r.Shadecolumnvalue.IsEqual("default") Then rangesList.Add(r)
                    i += 1
                    ' When the next line is another SET LEGEND, i steps back, so the For increment
                    ' lands on that line instead of skipping it.
                    If lines(i).StartsWithIC("SET LEGEND") Then
                        i -= 1
                        Exit Do
                    End If
                Loop
                currentLegend.ranges = rangesList
                ' When at least one kept range has an empty shade value, exactly one entry is
                ' removed: the first in the list, whichever it is.
                Dim count = currentLegend.ranges.Where(Function(l) String.IsNullOrEmpty(l.Shadecolumnvalue)).Count
                If count > 0 Then
                    currentLegend.ranges.Remove(currentLegend.ranges.First)
                End If
                listMapLegends.Add(currentLegend)
            End If

        Next
        Legends = listMapLegends
    End Sub

    ''' <summary>
    ''' Builds one Layer for each LAYER line. The line after it is read as the display setting,
    ''' later lines up to LABEL or the next LAYER line are scanned for flags, and a LABEL line found
    ''' there is followed by a fixed run of label-option lines.
    ''' </summary>
    Private Sub CreateLayer()
        Dim mapLayers As New List(Of Layer)
        Dim lines As List(Of String) = Text.RegularExpressions.Regex.Split(MapCommand, "\n").ToList
        For i As Integer = 0 To lines.Count - 1
            If lines(i).StartsWithIC("LAYER") Then
                Dim currentLayer As New Layer
                ' The id is the last space token of the LAYER line; -1 marks a non-numeric id.
                If Not Integer.TryParse(lines(i).Trim.Split({" "c}).Last, currentLayer.layerid) Then
                    currentLayer.layerid = -1
                End If

                i += 1
                Dim parts = lines(i).Trim.Split({" "c})
                If parts.Count > 0 Then
                    If parts(0).IsEqual("display") Then
                        Dim displayValue As String = parts(1)
                        If displayValue.IsEqual("global") Then
                            currentLayer.display = Layerdisplaytype.[global]
                            i += 1
                            ' For global display, the next line is the global style, lowercased.
                            ' TrimStart removes any leading letters found in "global", not only
                            ' the word itself.
                            currentLayer.globalstyle = lines(i).Trim
                            If Not String.IsNullOrEmpty(currentLayer.globalstyle) Then currentLayer.globalstyle = currentLayer.globalstyle.ToLower.TrimStart("global".ToCharArray).Trim
                        ElseIf displayValue.IsEqual("value") Then
                            currentLayer.display = Layerdisplaytype.value
                        ElseIf displayValue.IsEqual("off") Then
                            currentLayer.display = Layerdisplaytype.off
                        Else
                            currentLayer.display = Layerdisplaytype.graphic
                        End If
                    End If
                End If
                ' The first check sees the display line, or the global-style line, which starts
                ' with neither keyword. Each flag is taken only from a line of exactly two tokens.
                Do Until lines(i).StartsWithIC("LABEL") OrElse
                         lines(i).StartsWithIC("LAYER")
                    i += 1
                    ' The last line of the text is never tested for flags. When i passes the end,
                    ' Exit For ends the whole layer loop, and the layer being read is not added.
                    If lines.Count - 1 > i Then
                        If lines(i).StartsWithIC("INFLECT") Then
                            currentLayer.inflect = True
                        End If
                        If lines(i).StartsWithIC("TRANSPARENCY") Then
                            Dim v = lines(i).Trim.Split({" "c})
                            If v.Length = 2 Then currentLayer.transparency = lines(i).Trim.Split({" "c})(1)
                        End If
                        If lines(i).StartsWithIC("GRAYSCALE") Then
                            Dim v = lines(i).Trim.Split({" "c})
                            If v.Length = 2 Then currentLayer.grayscale = lines(i).Trim.Split({" "c})(1)
                        End If
                        If lines(i).StartsWithIC("SELECTABLE") Then
                            Dim v = lines(i).Trim.Split({" "c})
                            If v.Length = 2 Then currentLayer.selectable = lines(i).Trim.Split({" "c})(1)
                        End If
                    End If
                    If i > lines.Count - 1 Then
                        Exit For
                    End If
                Loop
                lines(i) = lines(i).Trim
                ' The block ended at another LAYER line without a label. Stepping back lets the
                ' For increment revisit that line, and this layer keeps empty label fields.
                If lines(i).StartsWithIC("LAYER") Then
                    i -= 1
                Else
                    ' Reads position and font from the label line. Position Above Right gives
                    ' "above right". Any font value keeps the layer out of shade pairing.
                    Dim labelparts As String() = lines(i).Split({" "c})

                    For j As Integer = 0 To labelparts.Count - 1
                        If labelparts(j).IsEqual("position") Then
                            j += 1
                            Dim tempposition As String = labelparts(j).ToLower()
                            If labelparts(j).IsEqual("above") Then tempposition = "above"
                            If labelparts(j).IsEqual("below") Then tempposition = "below"
                            If labelparts(j + 1).IsEqual("left") Then
                                j += 1
                                tempposition &= " left"
                            End If
                            If labelparts(j + 1).IsEqual("right") Then
                                j += 1
                                tempposition &= " right"
                            End If
                            currentLayer.position = tempposition
                        End If
                        If labelparts(j).IsEqual("font") Then
                            j += 1
                            currentLayer.font = labelparts(j)
                        End If
                    Next
                    ' Skips the line after the label line; the parallel, follow, auto and
                    ' duplicates values are then read from the line after that.
                    i += 1 'parallel...
                    i += 1 'Duplicates
                    lines(i) = lines(i).Trim
                    labelparts = lines(i).Split({" "c})

                    For j As Integer = 0 To labelparts.Count - 1
                        If labelparts(j).IsEqual("parallel") Then
                            j += 1
                            currentLayer.parallel = labelparts(j)
                        End If
                        If labelparts(j).IsEqual("follow") Then
                            j += 1
                            currentLayer.follow = labelparts(j)
                        End If
                        If labelparts(j).IsEqual("auto") Then
                            j += 1
                            currentLayer.auto = labelparts(j)
                        End If
                        If labelparts(j).IsEqual("duplicates") Then
                            j += 1
                            currentLayer.duplicates = labelparts(j)
                        End If
                    Next

                    ' The following line is taken as the visibility text, lowercased and with the
                    ' word "visibility" removed.
                    i += 1
                    lines(i) = lines(i).Trim
                    currentLayer.visibility = lines(i).ToLower.Replace("visibility", "").Trim
                End If
                mapLayers.Add(currentLayer)
            End If
        Next
        MapLayer = mapLayers
    End Sub
End Class
End Namespace
