' Reads a MapInfo workspace text file once, at construction, and keeps the legend window commands
' and the whole map section as one text in MapCommand, together with the map position and size,
' the coordinate-system settings, the added columns and the contents of a sibling docking file.
' Layer, legend and shade objects are built lazily from MapCommand the first time MapLayer,
' Legends or Shades is read. Each builder splits MapCommand into lines and walks them with an
' index that it also advances itself while consuming a block. Legends and Shades pair their
' entries with the ILayer list passed to the constructor by 1-based layer number, so that list
' must be given in the workspace's layer order. Shades also uses the parsed layers to decide which
' shades get a layer name and zoom range.
Imports System.IO
Imports CynoDor.Project.Contracts

Namespace MapInfo
''' <summary>
''' Dieser Parser ist für die Verarbeitung von Workspaces gedacht welche Legenden und ein oder mehrere Themenkarten enthalten.
''' </summary>
Public Class MiWorkspaceParser

#Region "Felder"

    ''' <summary>
    ''' Path given to the constructor; IsValid records whether the file existed at that moment, and
    ''' ParseWorkspace derives the .wox path from it.
    ''' </summary>
    Private _WorFileName As String

    ''' <summary>
    ''' OPEN TABLE lines not ending with HIDE INTERACTIVE, filled during parsing through the
    ''' property below, which creates the list on first use.
    ''' </summary>
    Private _openTableCommands As List(Of String)
    ''' <summary>
    ''' ADD COLUMN lines in file order; TempColumns derives its entries from these.
    ''' </summary>
    Private _addColumnCommands As List(Of String)

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Parsing runs before the constructor returns, so every string property is final afterwards; a
    ''' missing file leaves IsValid False and MapCommand, MapSize and MapSettings empty.
    ''' mapinfolayer may be omitted, but then reading Shades throws, and reading Legends fails as
    ''' soon as a SET LEGEND block indexes the missing list.
    ''' </summary>
    Public Sub New(workspaceFileName As String, Optional mapinfolayer As List(Of Contracts.Gis.IGisApplication.IMapper.ILayer) = Nothing)
        _WorFileName = workspaceFileName
        Layers = mapinfolayer
        IsValid = File.Exists(WorFileName)

        ' ParseWorkspace does nothing unless IsValid is True, so the existence test has to come
        ' first.
        ParseWorkspace()
    End Sub

#End Region

#Region "Eigenschaften"

    Private ReadOnly Property WorFileName As String
        Get
            Return _WorFileName
        End Get
    End Property

    Private ReadOnly Property OpenTableCommands As List(Of String)
        Get
            If _openTableCommands.IsNull Then
                _openTableCommands = New List(Of String)
            End If
            Return _openTableCommands
        End Get
    End Property

    Private ReadOnly Property AddColumnCommands As List(Of String)
        Get
            If _addColumnCommands.IsNull Then
                _addColumnCommands = New List(Of String)
            End If
            Return _addColumnCommands
        End Get
    End Property

    ''' <summary>
    ''' Newline-separated legend window commands followed by every line from MAP FROM to the end of
    ''' the file; it is the only input of CreateLayer, CreateLegend and CreateShades.
    ''' </summary>
    Public Property MapCommand As String = String.Empty
    ''' <summary>
    ''' The first POSITION line of the map section, one space, and the line after it when that
    ''' starts with WIDTH, e.g. Position (1,1) Units "cm" Width 10 Units "cm" Height 8 Units "cm".
    ''' </summary>
    Public Property MapSize As String = String.Empty
    ''' <summary>
    ''' Every line from the first COORDSYS line up to, but excluding, the next SET MAP line, each
    ''' followed by one space.
    ''' </summary>
    Public Property MapSettings As String = String.Empty
    ''' <summary>
    ''' Whole text of the .wox file beside the workspace, read as UTF-8; it stays Nothing when that
    ''' file does not exist.
    ''' </summary>
    Public Property DockingSettings As String

    Public Property IsValid As Boolean

    ''' <summary>
    ''' ILayer objects in workspace order; entry n - 1 is used for the layer or legend numbered n.
    ''' </summary>
    Private Property Layers As List(Of Contracts.Gis.IGisApplication.IMapper.ILayer)

    Private _mapLayer As List(Of Layer)
    ''' <summary>
    ''' Built by CreateLayer on the first read; assigning a list replaces the cache, and assigning
    ''' Nothing makes the next read parse MapCommand again.
    ''' </summary>
    Public Property MapLayer As List(Of Layer)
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

    Private _legends As List(Of Legend)
    ''' <summary>
    ''' Built by CreateLegend on the first read; assigning Nothing makes the next read parse again.
    ''' </summary>
    Public Property Legends As List(Of Legend)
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

    Private _shades As List(Of Shade)
    ''' <summary>
    ''' On the first read MapLayer is rebuilt before CreateShades runs, because CreateShades chooses
    ''' the shades to decorate from the parsed layers.
    ''' </summary>
    Public Property Shades As List(Of Shade)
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

    Private _tempColumns As List(Of TempColumn)
    ''' <summary>
    ''' Built once from the ADD COLUMN lines split at single spaces: token 2 without quotes is the
    ''' table, token 3 without ( is the column, so Add Column "Gemeinden" (Summe Integer) gives
    ''' table Gemeinden and column Summe. A command with fewer than four tokens makes the indexing
    ''' throw.
    ''' </summary>
    Public ReadOnly Property TempColumns As List(Of TempColumn)
        Get
            If _tempColumns Is Nothing Then
                _tempColumns = New List(Of TempColumn)
                For Each addColumn In AddColumnCommands
                    Dim currentvalues = addColumn.Split(" "c)
                    _tempColumns.Add(New TempColumn() With {.Name = currentvalues(3).Replace("(", ""), .TableName = currentvalues(2).Replace("""", "")})
                Next
            End If
            Return _tempColumns
        End Get
    End Property

#End Region

#Region "Enumerationen"

    ''' <summary>
    ''' Off is the zero value, so a layer whose block has no Display line keeps Off.
    ''' </summary>
    Enum Layerdisplaytype
        Off
        Graphic
        [Global]
        Value
    End Enum

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Reads the file in code page 1252 line by line, trimming each line and dispatching on its
    ''' start: lines beginning with ! are skipped, legend window commands go into the map text, OPEN
    ''' TABLE and ADD COLUMN lines go to their lists, and a MAP FROM line switches to copying
    ''' everything up to the end of the file.
    ''' </summary>
    Private Sub ParseWorkspace()
        If IsValid Then
            Dim ws As New System.Text.StringBuilder
            Dim mapSize As String = ""
            Dim mapSettings As String = ""
            Dim line As String
            Using sr As New StreamReader(WorFileName, System.Text.Encoding.GetEncoding(1252))
                line = sr.ReadLine
                While line IsNot Nothing
                    line = line.Trim
                    ' Set False when a branch has already read the line after its block, so that
                    ' line is dispatched next instead of being skipped.
                    Dim readnextLine = True
                    If line.StartsWithIC("!") Then
                        'Kommentar
                    ElseIf line.StartsWithIC("SET WINDOW LEGEND") Then

                        ws.AppendLine(line)
                        line = sr.ReadLine
                        ' Continuation lines are recognised by their leading space, so they are
                        ' tested untrimmed and kept with their indentation; the first line without
                        ' one ends the block and is dispatched by the outer loop.
                        While line.StartsWithIC(" ")
                            ws.AppendLine(line)
                            line = sr.ReadLine
                        End While
                        readnextLine = False
                    ElseIf line.StartsWithIC("OPEN WINDOW LEGEND") Then
                        ws.AppendLine(line)
                    ElseIf line.StartsWithIC("OPEN TABLE") Then
                        If Not line.EndsWithIC("HIDE INTERACTIVE") Then
                            OpenTableCommands _
                            .Add(line)
                        End If
                    ElseIf line.StartsWithIC("ADD COLUMN") Then
                        AddColumnCommands _
                        .Add(line)
                    ElseIf line.StartsWithIC("MAP FROM") Then

                        ' From MAP FROM on, every remaining line, this one included, is copied
                        ' trimmed into the map text; the loop ends only when the reader returns
                        ' Nothing, so the outer loop ends right after it.
                        While Not line Is Nothing
                            line = line.Trim
                            ' Only the first POSITION line counts, because mapSize is no longer
                            ' empty afterwards; the line read after it, WIDTH or not, is copied by
                            ' the shared append below.
                            If line.StartsWithIC("POSITION") AndAlso String.IsNullOrEmpty(mapSize) Then
                                mapSize = line & " "
                                ws.AppendLine(line)
                                line = sr.ReadLine
                                line = line.Trim
                                If line.StartsWithIC("WIDTH") Then
                                    mapSize &= line
                                End If
                            ElseIf line.StartsWithIC("COORDSYS") AndAlso String.IsNullOrEmpty(mapSettings) Then
                                ' Collects the coordinate-system block up to the SET MAP line or
                                ' the end of the file; the SET MAP line is then copied by the
                                ' append below but is not part of MapSettings.
                                While line.IsNotNull AndAlso Not line.StartsWithIC("SET MAP")
                                    mapSettings &= line & " "
                                    ws.AppendLine(line)
                                    line = sr.ReadLine
                                    line = line?.Trim
                                End While
                            End If
                            ' Each line reaching here, including the one that ended a POSITION or
                            ' COORDSYS block, enters the map text exactly once.
                            ws.AppendLine(line)
                            line = sr.ReadLine
                        End While

                    End If
                    If readnextLine Then
                        line = sr.ReadLine
                    End If
                End While
            End Using

            ' Only the extension of the file name is changed to ".wox".
            Dim path = IO.Path.ChangeExtension(WorFileName, ".wox")
            If IO.File.Exists(path) Then
                Using sr As New IO.StreamReader(path, System.Text.Encoding.UTF8)
                    Me.DockingSettings = sr.ReadToEnd
                End Using
            End If

            ' StringBuilder.AppendLine ends each line with Environment.NewLine, so on Windows the
            ' pieces later split at \n keep a trailing \r, which Trim removes and start-of-line
            ' tests do not see.
            Me.MapCommand = ws.ToString
            Me.MapSize = mapSize
            Me.MapSettings = mapSettings

        End If

    End Sub

    ''' <summary>
    ''' Builds one Shade per SHADE line of the first map section, then copies layer data onto some
    ''' of them. The For index line is also advanced inside the type branches, which VB permits, so
    ''' after a block the scan resumes behind the consumed lines; the default or # line that ended
    ''' the block is stepped over by the For increment.
    ''' </summary>
    Private Sub CreateShades()
        If Layers Is Nothing Then
            Throw New Exception($"Zum korrekten Ermitteln von Legenden/Layerbeziehnung ist es erforderlich das dem MIWorkspaceparser beim Erstellen die betroffenen ILayer Objekte übergeben werden.")
        End If
        Dim shadeList As New List(Of Shade)
        Dim shadesasstring = Text.RegularExpressions.Regex.Split(Me.MapCommand, "\n")
        ' counter records that one SET MAP line has been seen; the second SET MAP or the first SET
        ' LEGEND ends the scan, so shades of later map sections are not read.
        Dim counter = 0
        For line = 0 To shadesasstring.Count - 1

            If shadesasstring(line).StartsWithIC("SET MAP") Then
                If counter = 1 Then
                    Exit For
                Else
                    counter = 1
                End If
            End If

            If shadesasstring(line).StartsWithIC("SET LEGEND") Then
                Exit For
            End If

            If shadesasstring(line).StartsWithIC("SHADE") Then
                ' Tokens are split at single spaces: for shade 2 with Art ignore "" values, token
                ' 1 gives the id 2, token 3 the expression Art, and because token 4 is ignore the
                ' type comes from token 6, values.
                Dim shadecols = shadesasstring(line).Split(" "c)
                Dim shadeinfo = New Shade()
                shadeinfo.AppendLine(shadesasstring(line))
                shadeinfo.ShadeId = shadecols(1).Trim
                shadeinfo.ColumnExpression = shadecols(3).Trim
                shadeinfo.Type = shadecols(4).Trim

                If shadecols(4) = "ignore" Then
                    shadeinfo.Type = shadecols(6).Trim
                End If

                Dim shadeParts As New List(Of Shadepart)

                ' Each branch consumes lines up to the next one starting with default or #; a type
                ' not listed here collects no parts and consumes no lines.
                Select Case shadeinfo.Type

                    Case "values"
                        shadeinfo.ShadeDescription = shadeinfo.ColumnExpression
                        line += 1
                        While shadesasstring(line) IsNot Nothing AndAlso Not shadesasstring(line).Trim.StartsWithIC("default") AndAlso Not shadesasstring(line).Trim.StartsWithIC("#")
                            shadeinfo.AppendLine(shadesasstring(line))
                            Dim shadevalue = New Shadepart()
                            Dim progressedLine = shadesasstring(line).Trim
                            progressedLine = progressedLine.TrimEnd(" ,".ToCharArray)
                            ' A quoted value is the text between the first two quotes and the
                            ' style is the rest of the line, so "Wald" Brush (2,32768,16777215)
                            ' gives value Wald and style Brush (2,32768,16777215); an empty quoted
                            ' value produces no part.
                            If progressedLine.StartsWithIC("""") Then
                                shadevalue.ColumnValue = progressedLine.Split(""""c)(1)
                                If Not String.IsNullOrEmpty(shadevalue.ColumnValue) Then
                                    shadevalue.Style = progressedLine.Replace($"""{shadevalue.ColumnValue}""", "").Trim
                                    shadeParts.Add(shadevalue)
                                End If
                            Else
                                ' An unquoted value is the first token; TrimStart removes leading
                                ' characters that occur in that token and stops at the following
                                ' space, so 12 Brush (2,255,16777215) gives value 12 and style
                                ' Brush (2,255,16777215).
                                shadevalue.ColumnValue = progressedLine.Split(" "c)(0)
                                shadevalue.Style = progressedLine.TrimStart(shadevalue.ColumnValue.ToCharArray()).Trim

                                shadeParts.Add(shadevalue)
                            End If
                            ' The untrimmed line is searched for the exact double-spaced text, and
                            ' a match stores the single-spaced form.
                            If shadesasstring(line).Contains("style  replace  off") Then
                                shadeinfo.StyleReplace = "style replace off"
                            End If
                            line += 1
                        End While

                    Case "ranges"
                        shadeinfo.ShadeDescription = shadeinfo.ColumnExpression
                        line += 1
                        ' This scan covers only the lines of this shade, up to its default or #
                        ' line.
                        For lineInd = line To shadesasstring.Count - 1
                            If shadesasstring(lineInd).Trim.StartsWithIC("default") OrElse shadesasstring(lineInd).Trim.StartsWithIC("#") Then
                                Exit For
                            End If
                            If shadesasstring(lineInd).Contains("style  replace  off") Then
                                shadeinfo.StyleReplace = "style replace off"
                            End If
                        Next
                        While shadesasstring(line) IsNot Nothing AndAlso Not shadesasstring(line).Trim.StartsWithIC("default") AndAlso Not shadesasstring(line).Trim.StartsWithIC("#")
                            shadeinfo.AppendLine(shadesasstring(line))
                            Dim shadevalue = New Shadepart()
                            Dim progressedLine = shadesasstring(line).Trim
                            progressedLine = progressedLine.TrimEnd(" ,".ToCharArray)
                            ' The first two tokens form the range: for 0: 1000 Brush
                            ' (2,65280,16777215) the style is what remains after removing 0: 1000,
                            ' and the value then becomes 0 - 1000.
                            Dim shadeVals = progressedLine.Split(" "c)
                            shadevalue.ColumnValue = $"{shadeVals(0)} {shadeVals(1)}"
                            shadevalue.Style = progressedLine.Replace(shadevalue.ColumnValue, "").Trim
                            shadevalue.ColumnValue = shadevalue.ColumnValue.Replace(":", " -")
                            shadeParts.Add(shadevalue)
                            line += 1
                        End While

                    Case "bar"
                        shadeinfo.ShadeDescription = shadeinfo.ColumnExpression
                        line += 1
                        Dim notTypeLine = False
                        ' Lines before the first line starting with style go only into the shade
                        ' text; that style line is recorded but yields no part, and from the line
                        ' after it on each line, cut of trailing spaces and commas, becomes a part
                        ' holding only a style.
                        While shadesasstring(line) IsNot Nothing AndAlso Not shadesasstring(line).Trim.StartsWithIC("default") AndAlso Not shadesasstring(line).Trim.StartsWithIC("#")
                            shadeinfo.AppendLine(shadesasstring(line))
                            If shadesasstring(line).StartsWithIC("style") Then
                                notTypeLine = True
                                line += 1
                                shadeinfo.AppendLine(shadesasstring(line))
                            End If
                            If notTypeLine Then
                                Dim shadeVal = New Shadepart()
                                shadesasstring(line) = shadesasstring(line).TrimEnd(" ,".ToCharArray)
                                shadeVal.Style = shadesasstring(line).Trim
                                shadeParts.Add(shadeVal)
                            End If

                            line += 1
                        End While

                    ' Parsed the same way as bar.
                    Case "pie"
                        shadeinfo.ShadeDescription = shadeinfo.ColumnExpression
                        line += 1
                        Dim nextisStyle = False
                        While shadesasstring(line) IsNot Nothing AndAlso Not shadesasstring(line).Trim.StartsWithIC("default") AndAlso Not shadesasstring(line).Trim.StartsWithIC("#")

                            shadeinfo.AppendLine(shadesasstring(line))
                            If shadesasstring(line).StartsWithIC("style") Then
                                nextisStyle = True
                                line += 1
                                shadeinfo.AppendLine(shadesasstring(line))
                            End If
                            If nextisStyle Then
                                Dim shadeVal = New Shadepart()
                                shadesasstring(line) = shadesasstring(line).TrimEnd(" ,".ToCharArray)
                                shadeVal.Style = shadesasstring(line).Trim
                                shadeParts.Add(shadeVal)
                            End If
                            line += 1
                        End While
                End Select

                ' line now points at the default or # line that ended the block, or at the SHADE
                ' line itself for an unlisted type, and that line is checked as well.
                If shadesasstring(line).Contains("style  replace  off") Then
                    shadeinfo.StyleReplace = "style replace off"
                End If
                shadeinfo.ShadeParts = shadeParts
                shadeList.Add(shadeinfo)
            End If
        Next

        ' Only layers shown by value with no label font, Selectable off, no Inflect and no
        ' Transparency or Grayscale get layer data; a layer block without a Selectable line keeps
        ' an empty value and is excluded.
        For Each layerEntry In (From l In MapLayer Where l.Display = Layerdisplaytype.Value AndAlso String.IsNullOrEmpty(l.Font) AndAlso l.Selectable.ToLower = "off" AndAlso l.Inflect = False AndAlso String.IsNullOrEmpty(l.Transparency) AndAlso String.IsNullOrEmpty(l.Grayscale)) _
            .Select(Function(l) l) _
            .ToList.Reversed

            ' Shades are matched to layers by position: layer 3 updates shadeList(2) with data
            ' from Layers(2). Layer number 0 and numbers beyond the shade count are passed over.
            If layerEntry.LayerId - 1 < shadeList.Count AndAlso layerEntry.LayerId <> 0 Then
                Dim layer As Contracts.Gis.IGisApplication.IMapper.ILayer = Layers(layerEntry.LayerId - 1)
                Dim text = layer.Name
                ' Everything from the last ( on is dropped without trimming, so Gemeinden
                ' (Einwohner) becomes Gemeinden followed by one space.
                If text.Contains("(") Then
                    text = text.Remove(text.LastIndexOf("(", StringComparison.Ordinal))
                End If
                shadeList(layerEntry.LayerId - 1).LayerName = text
                shadeList(layerEntry.LayerId - 1).ShadeDisplay = layerEntry.Display
                shadeList(layerEntry.LayerId - 1).LayerId = layerEntry.LayerId

                ' Without a display range the zoom values keep their default of -1.
                If layer.DisplayWithinRange Then
                    shadeList(layerEntry.LayerId - 1).ZoomMax = layer.DisplayZoomMax
                    shadeList(layerEntry.LayerId - 1).ZoomMin = layer.DisplayZoomMin
                End If
            End If
        Next
        ' Assigning through the property fills the cache that the Shades getter returns.
        Me.Shades = shadeList
    End Sub

    ''' <summary>
    ''' Builds one Legend per SET LEGEND line by reading a fixed sequence of following lines: layer
    ''' number, display, shades, symbols, lines and count (second token each), title and subtitle
    ''' (all after the first space), ascending, an optional style size line, the ranges font line
    ''' (third token), then one range line each until a blank line, another SET LEGEND, CREATE
    ''' CARTOGRAPHIC LEGEND or SET WINDOW FRONTWINDOW.
    ''' </summary>
    Private Sub CreateLegend()
        Dim legendList As New List(Of Legend)

        Dim theme = Text.RegularExpressions.Regex.Split(Me.MapCommand, "\n")
        For line = 0 To theme.Count - 1
            If theme(line).StartsWithIC("SET LEGEND") Then
                Dim legendinfo = New Legend()
                legendinfo.AppendLine(theme(line))
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.LayerId = theme(line).Trim.Split(" "c)(1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.Display = theme(line).Trim.Split(" "c)(1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.Shades = theme(line).Trim.Split(" "c)(1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.Symbols = theme(line).Trim.Split(" "c)(1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.Lines = theme(line).Trim.Split(" "c)(1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.Count = theme(line).Trim.Split(" "c)(1)
                line += 1
                legendinfo.AppendLine(theme(line))
                ' Title keeps everything after its first space, quotes included: Title "Einwohner"
                ' Font ("Arial",0,9,0) gives "Einwohner" Font ("Arial",0,9,0).
                legendinfo.Title = theme(line).Trim
                Dim indexLegend = legendinfo.Title.IndexOf(" ", StringComparison.Ordinal)
                legendinfo.Title = legendinfo.Title.Remove(0, indexLegend + 1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.SubTitle = theme(line).Trim
                indexLegend = legendinfo.SubTitle.IndexOf(" ", StringComparison.Ordinal)
                legendinfo.SubTitle = legendinfo.SubTitle.Remove(0, indexLegend + 1)
                line += 1
                legendinfo.AppendLine(theme(line))
                legendinfo.Ascending = theme(line).Trim.Split(" "c)(1)
                ' The style size line is optional, so it is consumed only when the next line
                ' starts with it; otherwise that next line is read as the ranges font line.
                If theme(line + 1).StartsWithIC("style size") Then
                    line += 1
                    legendinfo.AppendLine(theme(line))
                    legendinfo.StyleSize = theme(line).Trim.Split(" "c)(2)
                End If
                line += 1
                legendinfo.AppendLine(theme(line))

                legendinfo.RangesFont = theme(line).Trim.Split(" "c)(2)

                ' LayerId is 1-based into Layers, so legend layer 1 uses Layers(0); an
                ' out-of-range number throws here.
                Dim layer = Me.Layers(CInt(legendinfo.LayerId) - 1)

                ' LegendName keeps the full layer name, while LayerName drops everything from the
                ' last (.
                legendinfo.LegendName = layer.Name
                Dim layerobjectname = layer.Name
                If layerobjectname.Contains("(") Then
                    layerobjectname = layerobjectname.Remove(layerobjectname.LastIndexOf("(", StringComparison.Ordinal))
                End If
                legendinfo.LayerName = layerobjectname

                Dim rangeList = New List(Of Range)()
                line += 1

                While theme(line) IsNot Nothing AndAlso Not String.IsNullOrEmpty(theme(line)) AndAlso Not theme(line).StartsWithIC("CREATE CARTOGRAPHIC LEGEND") AndAlso Not theme(line).StartsWithIC("SET WINDOW FRONTWINDOW") AndAlso Not theme(line).StartsWithIC("SET LEGEND")

                    legendinfo.AppendLine(theme(line))
                    Dim rangeinfo = New Range()
                    ' For range "Wohnen"  "Wohnbebauung" display on, the trailing comma is cut,
                    ' the split at display gives the text before it and on, and on sets Display to
                    ' True.
                    Dim ranges = Text.RegularExpressions.Regex.Split(theme(line).Trim.TrimEnd(" ,".ToCharArray), "display")
                    Select Case ranges(1).Trim
                        Case "off" : rangeinfo.Display = False
                        Case "on" : rangeinfo.Display = True
                    End Select

                    Dim displayValue = ranges(0).Trim

                    If displayValue.StartsWithIC("range") Then
                        Dim rangeIndex = displayValue.IndexOf("  ", StringComparison.Ordinal)
                        ' The value sits between range and the first double space: in range
                        ' "Wohnen"  "Wohnbebauung" that space is at index 14, so the substring
                        ' from 6 with length 8 is "Wohnen", stored as Wohnen, and Wohnbebauung
                        ' becomes DisplayValue.
                        Dim shadecolumnvalue = displayValue.Substring("range ".Length, rangeIndex - "range ".Length).TrimStart(""""c).TrimEnd(""""c)
                        rangeinfo.Shadecolumnvalue = shadecolumnvalue
                        displayValue = displayValue.Substring(rangeIndex)
                    End If

                    ' Lines not starting with range keep an empty Shadecolumnvalue and use the
                    ' whole text before display as DisplayValue.
                    rangeinfo.DisplayValue = displayValue.Trim.TrimStart(""""c).TrimEnd(""""c)

                    If Not rangeinfo.Shadecolumnvalue.IsEqual("default") Then
                        rangeList.Add(rangeinfo)
                    End If
                    line += 1

                    ' Stepping back one line makes the For increment land on the next SET LEGEND,
                    ' so that legend is parsed as well.
                    If theme(line).StartsWithIC("SET LEGEND") Then
                        line -= 1
                        Exit While
                    End If
                End While
                legendinfo.Ranges = rangeList
                ' Only the first range with an empty column value is removed; any further ones
                ' remain.
                If legendinfo.Ranges.Where(Function(l) String.IsNullOrEmpty(l.Shadecolumnvalue)).Count > 0 Then
                    legendinfo.Ranges.Remove(legendinfo.Ranges.Where(Function(l) String.IsNullOrEmpty(l.Shadecolumnvalue)).First)
                End If
                legendList.Add(legendinfo)
            End If
        Next
        Legends = legendList
    End Sub

    ''' <summary>
    ''' Builds one Layer per line starting with LAYER: the next line may give the display type, the
    ''' lines up to the next LABEL or LAYER line supply Inflect, Transparency, Grayscale and
    ''' Selectable, and a LABEL line is read with the line two below it for parallel, follow, auto
    ''' and duplicates and the one after that for visibility.
    ''' </summary>
    Private Sub CreateLayer()
        Dim layerList As New List(Of Layer)

        Dim theme = Text.RegularExpressions.Regex.Split(Me.MapCommand, "\n").ToList
        For line = 0 To theme.Count - 1
            If theme(line).StartsWithIC("LAYER") Then
                Dim layerinfo = New Layer()
                Dim lvalues = theme(line).Trim.Split(" "c)
                Dim lay = lvalues.Last
                ' The id is the last token of the LAYER line, e.g. 2 for Layer 2; a non-numeric
                ' token gives -1.
                If Not Integer.TryParse(lay, layerinfo.LayerId) Then
                    layerinfo.LayerId = -1
                End If
                line += 1
                Dim valuesLine = theme(line).Trim.Split(" "c)
                ' MapInfo writes the keywords capitalized (Display Value, Position Center): they are compared ignoring case.
                If valuesLine.Count > 0 AndAlso valuesLine(0).IsEqual("display", True) Then
                    Dim displayType = valuesLine(1)
                    Select Case True
                        Case displayType.IsEqual("global", True)
                            layerinfo.Display = Layerdisplaytype.Global
                            line += 1
                            layerinfo.GlobalStyle = theme(line).Trim
                            If String.IsNullOrEmpty(layerinfo.GlobalStyle) Then
                                Exit Select
                            End If
                            ' After lowercasing, leading g, l, o, b and a characters are trimmed
                            ' up to the space, so Global Brush (2,255,0) becomes brush (2,255,0).
                            layerinfo.GlobalStyle = layerinfo.GlobalStyle.ToLower.TrimStart("global".ToCharArray).Trim
                        Case displayType.IsEqual("value", True)
                            layerinfo.Display = Layerdisplaytype.Value
                        Case displayType.IsEqual("off", True)
                            layerinfo.Display = Layerdisplaytype.Off
                        ' Any other display keyword, such as Graphic, maps to Graphic; a block
                        ' whose first token is not display keeps Off.
                        Case Else
                            layerinfo.Display = Layerdisplaytype.Graphic

                    End Select
                End If
                While Not theme(line).StartsWithIC("LABEL") AndAlso Not theme(line).StartsWithIC("LAYER")
                    line += 1
                    ' Lines are inspected only while another line follows; Transparency, Grayscale
                    ' and Selectable are taken only from two-token lines such as Selectable off.
                    If theme.Count - 1 > line Then
                        If theme(line).StartsWithIC("INFLECT") Then
                            layerinfo.Inflect = True
                        End If

                        If theme(line).StartsWithIC("TRANSPARENCY") AndAlso theme(line).Trim.Split(" "c).Length = 2 Then
                            layerinfo.Transparency = theme(line).Trim.Split(" "c)(1)
                        End If

                        If theme(line).StartsWithIC("GRAYSCALE") AndAlso theme(line).Trim.Split(" "c).Length = 2 Then
                            layerinfo.Grayscale = theme(line).Trim.Split(" "c)(1)
                        End If

                        If theme(line).StartsWithIC("SELECTABLE") AndAlso theme(line).Trim.Split(" "c).Length = 2 Then
                            layerinfo.Selectable = theme(line).Trim.Split(" "c)(1)
                        End If
                    End If
                    ' Running past the last line ends the whole layer scan, so a layer with no
                    ' later LABEL or LAYER line is not added.
                    If line > theme.Count - 1 Then
                        Exit For
                    End If
                End While

                theme(line) = theme(line).Trim
                ' Another LAYER line means this layer has no label block; stepping back lets the
                ' For increment reach it.
                If theme(line).StartsWithIC("LAYER") Then
                    line -= 1
                Else
                    Dim lablineparts = theme(line).Split(" "c)

                    ' Position takes the next token lowercased plus a following left or right, so
                    ' Position Above Right gives above right; Font takes only the single token
                    ' after it.
                    For linePartcount = 0 To lablineparts.Count - 1
                        If lablineparts(linePartcount).IsEqual("position", True) Then
                            linePartcount += 1
                            Dim postype = lablineparts(linePartcount).ToLower
                            If lablineparts(linePartcount).IsEqual("above", True) Then
                                postype = "above"
                            End If
                            If lablineparts(linePartcount).IsEqual("below", True) Then
                                postype = "below"
                            End If

                            If lablineparts(linePartcount + 1).IsEqual("left", True) Then
                                linePartcount += 1
                                postype &= " left"
                            End If
                            If lablineparts(linePartcount + 1).IsEqual("right", True) Then
                                linePartcount += 1
                                postype &= " right"
                            End If

                            layerinfo.Position = postype
                        End If

                        If lablineparts(linePartcount).IsEqual("font", True) Then
                            linePartcount += 1
                            layerinfo.Font = lablineparts(linePartcount)
                        End If
                    Next
                    ' The line right after LABEL is skipped; the second one holds the parallel,
                    ' follow, auto and duplicates settings, each taken from the token after its
                    ' keyword.
                    line += 1

                    line += 1

                    theme(line) = theme(line).Trim
                    Dim compline = theme(line).Split(" "c)

                    For linePartcount = 0 To compline.Count - 1
                        If compline(linePartcount).IsEqual("parallel", True) Then
                            linePartcount += 1
                            layerinfo.Parallel = compline(linePartcount)
                        End If

                        If compline(linePartcount).IsEqual("follow", True) Then
                            linePartcount += 1
                            layerinfo.Follow = compline(linePartcount)
                        End If

                        If compline(linePartcount).IsEqual("auto", True) Then
                            linePartcount += 1
                            layerinfo.Auto = compline(linePartcount)
                        End If

                        If compline(linePartcount).IsEqual("duplicates", True) Then
                            linePartcount += 1
                            layerinfo.Duplicates = compline(linePartcount)
                        End If
                    Next

                    line += 1

                    theme(line) = theme(line).Trim
                    ' The next line is taken as the visibility line, lowercased with the word
                    ' visibility removed, so Visibility On gives on.
                    layerinfo.Visibility = theme(line).ToLower.Replace("visibility", "").Trim
                End If
                layerList.Add(layerinfo)

            End If
        Next
        ' Assigning through the property fills the cache that MapLayer returns.
        MapLayer = layerList
    End Sub

#End Region

#Region "Klassen"

    ''' <summary>
    ''' Settings of one LAYER block; string settings hold raw tokens and stay empty when absent.
    ''' </summary>
    Public Class Layer
        Public Property LayerId As Integer
        Public Property Display As Layerdisplaytype
        Public Property GlobalStyle As String = String.Empty
        Public Property Position As String = String.Empty
        Public Property Font As String = String.Empty
        Public Property Parallel As String = String.Empty
        Public Property Follow As String = String.Empty
        Public Property Auto As String = String.Empty
        Public Property Overlap As String = String.Empty
        Public Property Duplicates As String = String.Empty
        Public Property Offset As String = String.Empty
        Public Property Visibility As String = String.Empty
        Public Property Inflect As Boolean = False
        Public Property Selectable As String = String.Empty
        Public Property Transparency As String = String.Empty
        Public Property Grayscale As String = String.Empty

    End Class

    ''' <summary>
    ''' One SET LEGEND block: its header values as raw tokens, the resolved layer names, the ranges,
    ''' and the block's source lines in Text.
    ''' </summary>
    Public Class Legend
        Public Property LayerId As String = String.Empty
        Public Property LayerName As String = String.Empty
        Public Property LegendName As String = String.Empty
        Public Property Display As String = String.Empty
        Public Property Shades As String = String.Empty
        Public Property Symbols As String = String.Empty
        Public Property Lines As String = String.Empty
        Public Property Count As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property SubTitle As String = String.Empty
        Public Property Ascending As String = String.Empty
        Public Property RangesFont As String = String.Empty
        Public Property Ranges As List(Of Range)
        Public Property StyleSize As String = String.Empty

        Private _text As System.Text.StringBuilder
        Public ReadOnly Property Text As System.Text.StringBuilder
            Get
                If _text Is Nothing Then
                    _text = New System.Text.StringBuilder
                End If
                Return _text
            End Get
        End Property

        ''' <summary>
        ''' CR and LF characters are removed before appending, so the \r left on each split line
        ''' does not reach Text.
        ''' </summary>
        Public Sub AppendLine(value As String)
            Text.AppendLine(value.ReplaceWith("\n|\r", ""))
        End Sub
    End Class

    ''' <summary>
    ''' One legend entry: Shadecolumnvalue is the value named after range, DisplayValue the shown
    ''' text and Display the on or off flag.
    ''' </summary>
    Public Class Range
        Public Property DisplayValue As String = String.Empty
        Public Property Display As Boolean
        Public Property Shadecolumnvalue As String = String.Empty
    End Class

    Public Class TempColumn
        Public Property Name As String
        Public Property TableName As String
    End Class

    ''' <summary>
    ''' One SHADE block; LayerId, the zoom values, LayerName and ShadeDisplay keep their defaults
    ''' unless CreateShades matches the shade to a layer.
    ''' </summary>
    Public Class Shade
        Public Property ShadeId As String = String.Empty
        Public Property LayerId As Integer = -1
        Public Property ZoomMax As Double = -1
        Public Property ZoomMin As Double = -1
        Public Property ShadeDisplay As Layerdisplaytype = Layerdisplaytype.Value
        Public Property ColumnExpression As String = String.Empty
        Public Property Type As String = String.Empty
        Public Property LayerName As String = String.Empty
        Public Property ShadeDescription As String = String.Empty
        Public Property ShadeParts As List(Of Shadepart)
        Public Property StyleReplace As String = String.Empty

        Private _text As System.Text.StringBuilder
        Public ReadOnly Property Text As System.Text.StringBuilder
            Get
                If _text Is Nothing Then
                    _text = New System.Text.StringBuilder
                End If
                Return _text
            End Get
        End Property

        ''' <summary>
        ''' Lines are appended unchanged, so a trailing \r from the split stays in Text.
        ''' </summary>
        Public Sub AppendLine(value As String)
            Text.AppendLine(value)
        End Sub

    End Class

    Public Class Shadepart
        Public Property Label As String = String.Empty
        Public Property ColumnValue As String = String.Empty
        Public Property Style() As String
            Get
                Return _style
            End Get
            Set(ByVal value As String)
                ' A style in which BRUSH is found but PEN is not gets Pen (1,2,0) appended, so
                ' BRUSH (2,255,16777215) is stored as BRUSH (2,255,16777215) Pen (1,2,0).
                If value.ContainsIC("BRUSH") AndAlso Not value.ContainsIC("PEN") Then
                    value = value & " Pen (1,2,0)"
                End If
                _style = value
            End Set
        End Property
        Private _style As String = String.Empty
    End Class

    ''' <summary>
    ''' Wraps a Shade with its layer name as a content entity; Name and ToString combine layer name
    ''' and column expression, e.g. Gemeinden - Einwohner, so Shade must be set before either is
    ''' read.
    ''' </summary>
    Public Class ThemeShade
        Implements Interfaces.IContentEntity

        Public Property LayerName As String
        Public Property LayerNumberMI As Integer
        Public Property Shade As Shade
        Public Property Content As String Implements Interfaces.IContentEntity.Content
        Public ReadOnly Property Name As String Implements Interfaces.INamedEntity.Name
            Get
                Return $"{LayerName} - {Shade.ColumnExpression}"
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public ReadOnly Property Id As Guid Implements Interfaces.INamedEntity.Id
    End Class

#End Region

End Class
End Namespace
