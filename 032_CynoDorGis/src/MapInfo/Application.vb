' Wraps a running MapInfo session, reached through the MapInfo.Interop types and the shared Common
' helper, behind the GIS contract types for windows, tables, map windows, layers and group layers.
' Nearly every member builds a MapBasic statement or expression as a string and hands it to MiDo
' (run) or MiEval (evaluate), so the real state lives in MapInfo and is re-read on most accesses,
' with only a few lazily cached fields. The nested info classes keep a back-reference to this
' Application, which holds one cached instance each for the window, mapper and tables views and
' replaces it when a different number, id or name is asked for; MapperInfo likewise caches its
' last layer and group layer. The contract uses zero-based indices, which are turned into
' MapBasic's one-based numbers by adding one just before a command is built, and Window(-1) must
' be called to drop the cached window before a fresh walk over the window list.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.Geometry
Imports CynoDor.Contracts.Gis.IGisApplication
Imports CynoDor.Contracts.Gis.IGisApplication.IMapper
Imports CynoDor.Contracts.Gis.IGisApplication.IWindow
Imports CynoDor.Contracts.Projekt
Imports CynoDor.Extensions
Imports CynoDor.Project.Contracts
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports MapInfo.Interop

Namespace MapInfo
Partial Public Class Application
    Inherits BaseApplicationGis

    ''' <summary>
    ''' Created once per instance; MiDo, MiEval, Execute, ExecuteScalar, HandleQuotes and the raw
    ''' interop object in this class all go through this one Common object.
    ''' </summary>
    Private ReadOnly Property MiCommonGis() As Common = New Common

#Region "Generic"

    Public ReadOnly Property ApplicationPath() As String
        Get
            Return MiCommonGis.ApplicationPath
        End Get
    End Property

    Private _cynodorApplicationName As String

    ''' <summary>
    ''' Resolved on first use and cached: an application registered exactly as "Project" wins,
    ''' otherwise the first loaded application whose file name without extension passes
    ''' StartsWithIC("Project") is taken. When none matches the field stays Nothing, so the next
    ''' read scans the list again.
    ''' </summary>
    Private ReadOnly Property CynoDorApplicationName() As String
        Get
            If _cynodorApplicationName Is Nothing Then
                Dim miAppls As DMBApplications = Mi.MBApplications
                If CType(miAppls.Item("Project"), DMapBasicApplication) IsNot Nothing Then
                    _cynodorApplicationName = "Project"
                Else
                    For Each appl As DMapBasicApplication In miAppls
                        Dim appName As String = Path.GetFileNameWithoutExtension(appl.FullName)
                        If appName.StartsWithIC("Project") Then
                            _cynodorApplicationName = appName
                            Exit For
                        End If
                    Next
                End If
            End If
            Return _cynodorApplicationName
        End Get
    End Property

    ''' <summary>
    ''' Mirrors the MapBasic global named DisableWindowHandler inside the application found by
    ''' CynoDorApplicationName. Reading returns False when the application or global is missing or
    ''' anything throws; writing stores "T" or "F", which the getter turns back into a Boolean via
    ''' ToBool, and silently does nothing on any failure.
    ''' </summary>
    Public Overrides Property DisableWindowHandler() As Boolean
        Get
            Try
                Dim cynoDorAppl As DMapBasicApplication = Mi.MBApplications.Item(CynoDorApplicationName)

                If Not cynoDorAppl Is Nothing Then
                    Dim dwh As DMBGlobal = cynoDorAppl.MBGlobals.Item("DisableWindowHandler")
                    If Not dwh Is Nothing AndAlso dwh.Value.ToBool Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(value As Boolean)
            Try
                Dim cynoDorAppl As DMapBasicApplication = Mi.MBApplications.Item(CynoDorApplicationName)

                If Not cynoDorAppl Is Nothing Then
                    Dim dwh As DMBGlobal = cynoDorAppl.MBGlobals.Item("DisableWindowHandler")
                    If Not dwh Is Nothing Then
                        If value Then
                            dwh.Value = "T"
                        Else
                            dwh.Value = "F"
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overrides ReadOnly Property RunningApplications() As List(Of String)
        Get
            Return MiCommonGis.RunningApplications
        End Get
    End Property

#End Region

#Region "IWindows"

    Private _windowsInfo As WindowsInfo

    ''' <summary>
    ''' Window-list view handed out by Windows; the two front-window members are kept only to
    ''' satisfy the base class and throw when read.
    ''' </summary>
    Private Class WindowsInfo
        Inherits BaseWindowsInfo

        Public Sub New(gisApp As Application)
            _MiAppGis = gisApp
        End Sub

        Private ReadOnly Property MiAppGis() As Application

        <Obsolete>
        Public Overrides ReadOnly Property FrontMapWindowId() As Integer
            Get
                Throw New NotImplementedException("FrontMapWindowID")
            End Get
        End Property

        <Obsolete>
        Public Overrides ReadOnly Property FrontMapWindowName() As String
            Get
                Throw New NotImplementedException("FrontMapWindowName")
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' The count comes straight from MapBasic's NumWindows(), so it reflects windows
                ' opened or closed since the last call.
                Return CInt(MiAppGis.MiEval("NumWindows()", False))
            End Get
        End Property

        Public Overrides Sub SetMapCenter(x As String, y As String, zoom As Integer, unit As String)
            ' x and y are inserted unquoted as given, so they must already be MapBasic number
            ' text; only the unit is passed through HandleQuotes.
            MiAppGis.MiDo(String.Format("Set Map Center({0}, {1}) Zoom {2} Units {3}", x, y, zoom, MiAppGis.HandleQuotes(unit)))
        End Sub

    End Class

    ''' <summary>
    ''' Created once and reused; it holds no window data of its own, only the back-reference used
    ''' for every query.
    ''' </summary>
    Public Overrides ReadOnly Property Windows() As IWindows
        Get
            If _windowsInfo Is Nothing Then
                _windowsInfo = New WindowsInfo(Me)
            End If
            Return _windowsInfo
        End Get
    End Property

    ''' <summary>
    ''' Returns the id of the first map window whose close button is turned off, or Nothing when no
    ''' map window qualifies. Window(-1) clears the cached window first so the loop starts from
    ''' fresh data; each Window(idx) call then replaces that cache with the window at idx.
    ''' </summary>
    Public Overrides ReadOnly Property ProjektWindowId() As String
        Get
            Window(-1)
            For idx As Integer = 0 To Windows.Count - 1
                If Window(idx).Typ = IWindow.WindowTyp.Map AndAlso Not Window(idx).ShowCloseButton Then
                    Return Window(idx).Id
                End If
            Next
            Return Nothing
        End Get
    End Property

#Region "IWindow"

    Private _winInfo As WindowInfo

    ''' <summary>
    ''' One MapInfo window, identified either by its zero-based position in the window list or by
    ''' its MapInfo window id; most properties rebuild a WindowInfo(id, n) expression on each read,
    ''' so nothing but the id and number is cached.
    ''' </summary>
    Private Class WindowInfo
        Inherits BaseWindowInfo

        ''' <summary>
        ''' With no number given, _winNum is -1 and _winId stays Nothing, so the first use of Id
        ''' falls back to GetMapperWindowId and Num then looks up that id's position.
        ''' </summary>
        Public Sub New(gisApp As Application)
            _MiAppGis = gisApp
            _winNum = -1
        End Sub

        Public Sub New(winNum As Integer, gisApp As Application)
            _winNum = winNum
            _MiAppGis = gisApp
            ' Values below 100 are taken as a zero-based list position: for winNum 2 the
            ' expression becomes WindowInfo(3, 13), and the evaluated result is stored as the
            ' window id. Larger values are taken to already be an id, so _winNum is reset to -1
            ' and Num is computed later from that id.
            If winNum < 100 Then
                Dim kom As String = String.Format("WindowInfo({0}, {1})", Num + 1, 13)
                _winId = MiAppGis.MiEval(kom, False).ToString()
            Else
                _winId = CType(winNum, String)
                _winNum = -1
            End If
        End Sub

        Public Overrides ReadOnly Property Width() As Integer
            Get
                Dim kom As String = String.Format("WindowInfo({0}, {1})", Id, 4)
                ' Val turns non-numeric text into 0, so a failed evaluation yields a width of 0
                ' rather than an exception; Height below behaves the same way.
                Return CType(Val(MiAppGis.MiEval(kom, False)), Integer)
            End Get
        End Property

        Public Overrides ReadOnly Property Height() As Integer
            Get
                Dim kom As String = String.Format("WindowInfo({0}, {1})", Id, 5)
                Return CType(Val(MiAppGis.MiEval(kom, False)), Integer)
            End Get
        End Property

        ''' <summary>
        ''' Lazily filled from GetMapperWindowId when neither constructor set it; if there is still
        ''' no map window to fall back on, a WarningException is thrown instead of returning
        ''' Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property Id() As String
            Get
                If _winId Is Nothing Then
                    _winId = MiAppGis.GetMapperWindowId()
                End If
                If _winId Is Nothing Then
                    Throw New WarningException(Global.CynoDor.Resources.Resources.WRN_0109, 0)
                Else
                    Return _winId
                End If
            End Get
        End Property

        Public Overrides Property Name() As String
            Get
                Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 1), False)
            End Get
            Set(Value As String)
                ' An empty or null title is sent as the keyword default rather than as an empty
                ' quoted string.
                MiAppGis.MiDo(String.Format("Set Window {0} Title {1}", Id, If(Value.IsNotEmpty(), MiAppGis.HandleQuotes(Value), "default")))
            End Set
        End Property

        Public Overrides ReadOnly Property Table() As String
            Get
                Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 10), False)
            End Get
        End Property

        Private _winNum As Integer

        ''' <summary>
        ''' Computed once from Id when it is still -1; GetWinNum returns 0 both for the first window
        ''' and for an id it cannot find, so the two cases are not distinguishable here.
        ''' </summary>
        Public Overrides ReadOnly Property Num() As Integer
            Get
                If _winNum = -1 Then
                    _winNum = MiAppGis.GetWinNum(Id)
                End If
                Return _winNum
            End Get
        End Property

        Public Overrides ReadOnly Property Typ() As IWindow.WindowTyp
            Get
                ' A result that cannot be converted becomes 0, which, like any other code not
                ' listed below, falls into Case Else and throws NotImplementedException.
                Dim typ As Integer = MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 3), False).ConvertTo(Of Integer)(0)
                Select Case typ
                    Case 1 : Return IWindow.WindowTyp.Map
                    Case 2 : Return IWindow.WindowTyp.Browser
                    Case 3 : Return IWindow.WindowTyp.Layout
                    Case 4 : Return IWindow.WindowTyp.Graph
                    Case 19 : Return IWindow.WindowTyp.GuiCatalog
                    Case 25 : Return IWindow.WindowTyp.Help
                    Case 27 : Return IWindow.WindowTyp.Unknown
                    Case 28 : Return IWindow.WindowTyp.Map3D
                    Case 35 : Return IWindow.WindowTyp.Unknown
                    Case 36 : Return IWindow.WindowTyp.Legends
                    Case 1001 : Return IWindow.WindowTyp.GuiChart
                    Case 1002 : Return IWindow.WindowTyp.GuiCommand
                    Case 1003 : Return IWindow.WindowTyp.GuiDebug
                    Case 1007 : Return IWindow.WindowTyp.GuiErrorView
                    Case 1008 : Return IWindow.WindowTyp.GuiGridInspector
                    Case 1009 : Return IWindow.WindowTyp.Unknown
                    Case 1010 : Return IWindow.WindowTyp.Unknown
                    Case 1011 : Return IWindow.WindowTyp.GuiTimeSlider
                    Case Else : Throw New NotImplementedException("WinTyp " & typ.ToString.Highlight & " nicht implementiert.")
                End Select
            End Get
        End Property

        Public Overrides Property ShowCloseButton() As Boolean
            Get
                ' Evaluated with error messages on, unlike the other WindowInfo reads; the setter
                ' sends the same setting as On or Off.
                Return MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 16), True).ToBool
            End Get
            Set(Value As Boolean)
                MiAppGis.MiDo(String.Format("Set Window {0} SysMenuClose {1}", Id, Value.ToOnOff()))
            End Set
        End Property

        Public Overrides Function WindowState() As WinState
            Return CType(MiAppGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 9), True), WinState)
        End Function

        Private ReadOnly Property MiAppGis() As Application

        ''' <summary>
        ''' The picture type is inserted by its enum name, and the size clause in points is appended
        ''' only when both width and height are positive; otherwise MapInfo's own size is used.
        ''' </summary>
        Public Overrides Sub SaveAs(fileName As String, pWidth As Integer, pHeight As Integer, pTyp As IWindow.PicType)
            Dim kom As String = String.Format("Save Window {0} As ""{1}"" Type(""{2}"")", Id, fileName, pTyp)
            If pWidth > 0 AndAlso pHeight > 0 Then
                kom &= String.Format(" Width {0} pt Height {1} pt", pWidth, pHeight)
            End If

            MiAppGis.MiDo(kom)
        End Sub

        Public Overrides Sub Close()
            MiAppGis.MiDo(String.Format("Close Window {0}", Id))
        End Sub

        Public Overrides Sub SetAsFrontWindow()
            MiAppGis.MiDo(String.Format("Set Window {0} Front", Id))
        End Sub

        ''' <summary>
        ''' Produces a workspace file that recreates only this window: it saves the full workspace
        ''' with the window given a marker title, then rewrites the file keeping just the text from
        ''' the last "MAP FROM " line up to the marker title line, with the marker replaced by the
        ''' window's real title.
        ''' </summary>
        Public Overrides Sub SaveCloneWindow(fileName As String)
            Dim winNameSaved As String = Name
            ' Setting the title to empty sends default; if reading it back equals the original
            ' title, the window was already using the default title, so an empty string is
            ' remembered and restoring later sends default again.
            Name = ""
            If winNameSaved = Name Then
                winNameSaved = ""
            End If
            Name = "CynoDorCloneWindow"
            MiAppGis.MiDo(String.Format("Save Workspace As {0}", MiAppGis.HandleQuotes(fileName)))
            Name = winNameSaved

            Dim wsContent As New StringBuilder
            ' Read and written with code page 1252 so the rewritten file keeps the encoding it was
            ' read with.
            Using reader As New StreamReader(fileName, Encoding.GetEncoding(1252))
                Dim wholeLine As String = reader.ReadLine
                While wholeLine IsNot Nothing
                    ' Each "MAP FROM " line discards everything collected so far, so only the last
                    ' map block before the marker survives.
                    If wholeLine.Trim.StartsWithIC("MAP FROM ") Then
                        wsContent = New StringBuilder
                        wsContent.AppendLine(wholeLine)
                    Else
                        ' The marker is compared in upper case with the comparison flag set, then
                        ' the line is replaced and reading stops, so anything after the title line
                        ' is dropped.
                        If wholeLine.Trim.IsEqual(String.Format("Set Window FrontWindow() Title {0}", MiAppGis.HandleQuotes("CynoDorCloneWindow".ToUpper)), True) Then
                            wsContent.AppendLine(String.Format("Set Window FrontWindow() Title {0}", MiAppGis.HandleQuotes(Name)))
                            Exit While
                        Else
                            wsContent.AppendLine(wholeLine)
                        End If
                    End If
                    wholeLine = reader.ReadLine
                End While
            End Using
            File.WriteAllText(fileName, wsContent.ToString, Encoding.GetEncoding(1252))
        End Sub

        ''' <summary>
        ''' Translates the enum to the MapBasic keyword; Normal and Undock both become Floating, and
        ''' Autohidden and Hidden both become AutoHidden. A value not listed leaves the keyword
        ''' empty, which still sends "Set Window &lt;id&gt; " with nothing after it.
        ''' </summary>
        Public Overrides Sub SetWindowState(winstate As WinState)
            Dim state As String = ""
            Select Case winstate
                Case WinState.Normal : state = "Floating"
                Case WinState.Minimized : state = "Min"
                Case WinState.Maximized : state = "Max"
                Case WinState.Docked : state = "Docked"
                Case WinState.Tabbed : state = "Tabbed"
                Case WinState.Autohidden, WinState.Hidden : state = "AutoHidden"
                Case WinState.Undock : state = "Floating"
            End Select
            SetWindowState(state)
        End Sub

        Public Overrides Sub SetWindowState(state As String)
            MiAppGis.MiDo(String.Format("Set Window {0} {1}", Id, state))
        End Sub

    End Class

    ''' <summary>
    ''' Passing -1 clears the cache and returns Nothing. Otherwise the cached WindowInfo is reused
    ''' only when its zero-based Num equals winNum; a window built from an id of 100 or more reports
    ''' its list position as Num, so asking again by id creates a new object each time.
    ''' </summary>
    Public Overrides Function Window(winNum As Integer) As IWindow
        If winNum = -1 Then
            _winInfo = Nothing
        ElseIf _winInfo Is Nothing OrElse _winInfo.Num <> winNum Then
            _winInfo = New WindowInfo(winNum, Me)
        End If
        Return _winInfo
    End Function

#End Region

#End Region

#Region "ITables"

    Private _tblsInfo As TablesInfo

    ''' <summary>
    ''' Created on first access and reused; like the window view it only holds the back-reference.
    ''' </summary>
    Public Overrides ReadOnly Property Tables() As ITables
        Get
            If _tblsInfo Is Nothing Then
                _tblsInfo = New TablesInfo(Me)
            End If
            Return _tblsInfo
        End Get
    End Property

    Private Class TablesInfo
        Inherits BaseTablesInfo

        Private ReadOnly Property MiAppGis() As Application

        Public Sub New(dataGis As Application)
            _MiAppGis = dataGis
        End Sub

        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Integer.Parse throws when the evaluation returns non-numeric text, so a failed
                ' MapBasic call surfaces here as a FormatException.
                Return Integer.Parse(MiAppGis.MiEval("Numtables()", False))
            End Get
        End Property

        Public Overrides Function GetList() As List(Of String)
            Return GetList(True)
        End Function

        ''' <summary>
        ''' Walks tables 1 to Count by number, always skips the one named Selection (compared with
        ''' the flag set), and when includeTemporary is False also leaves out tables whose TableInfo
        ''' attribute 7 evaluates true. The second query uses the table name, not the number.
        ''' </summary>
        Public Overrides Function GetList(includeTemporary As Boolean) As List(Of String)
            Dim tableList As New List(Of String)
            For idx As Integer = 1 To Count
                Dim tblName As String = MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", idx, 1), True)
                If Not tblName.IsEqual("Selection", True) Then
                    If includeTemporary OrElse Not MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", tblName, 7), False).ToBool() Then
                        tableList.Add(tblName)
                    End If
                End If
            Next
            Return tableList
        End Function
    End Class

#End Region

#Region "IMapper"

    Private _maperInfo As MapperInfo

    Partial Friend Class MapperInfo
        Inherits BaseMapperInfo

        ''' <summary>
        ''' Built by name, _id stays 0, so Id throws NotImplementedException until a mapper is built
        ''' by number; Application.Map(id) catches exactly that case.
        ''' </summary>
        Public Sub New(gisApp As Application, name As String)
            MiApplicationGis = gisApp
            _name = name
        End Sub

        Public Sub New(gisApp As Application, id As Integer)
            MiApplicationGis = gisApp
            _id = id
        End Sub

        Private Property MiApplicationGis As Application

        Public Overrides ReadOnly Property DistanceUnitShortName() As String
            Get
                ' Evaluated each time; Zoom and SetDisplayRange use this same unit so their
                ' numbers match the map's own distance unit.
                Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 12), True)
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                ' Filled from the window title only when no name was given to the constructor,
                ' which needs a valid Id.
                If _name.IsNull() Then
                    _name = MiApplicationGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 1), True)
                End If
                Return _name
            End Get
        End Property

        Private _title As String
        ''' <summary>
        ''' The title is only remembered locally, never read back from MapInfo, so it is Nothing
        ''' until set; a Set command is sent only when the value actually changes, and an empty
        ''' value becomes the keyword default.
        ''' </summary>
        Public Overrides Property Title() As String
            Get
                Return _title
            End Get
            Set(Value As String)
                If _title <> Value Then
                    _title = Value
                    MiApplicationGis.MiDo(String.Format("Set Window {0} Title {1}", Id, If(Value.IsNotEmpty(), MiApplicationGis.HandleQuotes(Value), "default")))
                End If
            End Set
        End Property

        ''' <summary>
        ''' 0 means the mapper was built from a name only; throwing here is what Application.Map(id)
        ''' relies on to detect that and replace the cached instance.
        ''' </summary>
        Public Overrides ReadOnly Property Id() As Integer
            Get
                If _id = 0 Then
                    Throw New NotImplementedException("ID")
                Else
                    Return _id
                End If
            End Get
        End Property

        ''' <summary>
        ''' Stops at the first layer with a non-empty hotlink expression; each Layer(idx) call
        ''' builds a new LayerInfo and replaces the cached _layer.
        ''' </summary>
        Public Overrides ReadOnly Property HasHotLinks() As Boolean
            Get
                For idx As Integer = 0 To Layers.Count - 1
                    If Layer(idx).HotLink.Expression <> "" Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Layer list of one mapper; Count and Names query MapInfo every time and nothing is cached
        ''' across calls.
        ''' </summary>
        Private Class LayersInfo
            Inherits BaseLayersInfo

            Private _miAppGis As Application
            Private _mapperInfo As IMapper
            Private _names As List(Of String)

            Public Sub New(gisApp As Application, mapperInfo As IMapper)
                _miAppGis = gisApp
                _mapperInfo = mapperInfo
            End Sub

            Public Overrides ReadOnly Property Count() As Integer
                Get
                    ' Integer.Parse throws on a failed evaluation instead of returning 0, unlike
                    ' GroupLayersInfo.Count.
                    Return Integer.Parse(_miAppGis.MiEval(String.Format("MapperInfo({0},{1})", _mapperInfo.Id, 9), True))
                End Get
            End Property

            Public Overrides ReadOnly Property Mapper() As IMapper
                Get
                    Return _mapperInfo
                End Get
            End Property

            ''' <summary>
            ''' Fetches layer names in batches by joining several LayerInfo expressions with ";"
            ''' into one MapBasic expression, evaluating it once and splitting the result, which
            ''' saves a round trip per layer.
            ''' </summary>
            Public Overrides Function Names() As List(Of String)
                _names = New List(Of String)
                ' The doubled braces leave a {0} placeholder for the layer number, and the suffix
                ' joins the next expression with a literal ";".
                Dim kom As String = String.Format("LayerInfo({0},{{0}},{1}) & "";"" & ", _mapperInfo.Id, 1)
                Dim komFinal As String = ""
                Dim nr As Integer = 0
                For lyrId As Integer = 1 To Count
                    nr += 1
                    ' The flush happens before the current layer is appended, so the first batch
                    ' holds layers 1 to 3 and every later batch four: with 9 layers the batches
                    ' are 1-3, 4-7 and then 8-9 after the loop.
                    If nr = 4 Then
                        nr = 0
                        ' Drops the trailing concatenation suffix, which is exactly nine
                        ' characters, so the joined expression does not end in a dangling
                        ' operator.
                        komFinal = komFinal.Substring(0, komFinal.Length - 9)
                        Dim layerNames As String() = _miAppGis.MiEval(komFinal).Split(";"c)
                        For Each layerName As String In layerNames
                            _names.Add(layerName)
                        Next
                        komFinal = ""
                    End If
                    komFinal &= String.Format(kom, lyrId)
                Next
                ' Evaluates whatever is left after the loop; with zero layers nothing was appended
                ' and no call is made.
                If komFinal <> "" Then
                    komFinal = komFinal.Substring(0, komFinal.Length - 9)
                    Dim layerNames As String() = _miAppGis.MiEval(komFinal).Split(";"c)
                    For Each layerName As String In layerNames
                        _names.Add(layerName)
                    Next
                End If
                Return _names
            End Function

        End Class

        Private _layers As LayersInfo
        ''' <summary>
        ''' Created on first access and kept for the life of this mapper.
        ''' </summary>
        Public Overrides ReadOnly Property Layers() As ILayers
            Get
                If _layers.IsNull() Then
                    _layers = New LayersInfo(MiApplicationGis, Me)
                End If
                Return _layers
            End Get
        End Property

        ''' <summary>
        ''' One group layer in the map; most of the contract is not supported and throws, leaving
        ''' Name, Alias, Index, Layers and Visible as the working members.
        ''' </summary>
        Private Class GroupLayerInfo : Implements IGroupLayer

            Private _miAppGis As Application
            Private _Map As IMapper
            Private _index As Integer
            Private _name As String
            Private _layers As List(Of ILayer)

            Public Sub New(gisApp As Application, mapperInfo As IMapper)
                _miAppGis = gisApp
                _Map = mapperInfo
            End Sub

            Public Sub New(gisApp As Application, mapperInfo As IMapper, layerIndex As Integer)
                _miAppGis = gisApp
                _Map = mapperInfo
                _index = layerIndex
                _name = Nothing
            End Sub

            ''' <summary>
            ''' Index is resolved immediately from the name, which queries MapInfo once per group
            ''' layer in the constructor.
            ''' </summary>
            Public Sub New(gisApp As Application, mapperInfo As IMapper, layerName As String)
                _miAppGis = gisApp
                _Map = mapperInfo
                _name = layerName
                _index = Index()
            End Sub

            Public ReadOnly Property [Alias]() As String Implements IGroupLayer.Alias
                Get
                    Return Name
                End Get
            End Property

            Public Property DisplayWithinRange() As Boolean Implements IGroupLayer.DisplayWithinRange
                Get
                    Throw New NotImplementedException("DisplayWithinRange")
                End Get
                Set(Value As Boolean)
                    Throw New NotImplementedException("Set DisplayWithinRange")
                End Set
            End Property

            Public Property DisplayZoomMax() As Double Implements IGroupLayer.DisplayZoomMax
                Get
                    Throw New NotImplementedException("DisplayZoomMax")
                End Get
                Set(Value As Double)
                    Throw New NotImplementedException("Set DisplayZoomMax")
                End Set
            End Property

            Public Property DisplayZoomMin() As Double Implements IGroupLayer.DisplayZoomMin
                Get
                    Throw New NotImplementedException("DisplayZoomMin")
                End Get
                Set(Value As Double)
                    Throw New NotImplementedException("Set DisplayZoomMin")
                End Set
            End Property

            Public Property Enabled() As Boolean Implements IGroupLayer.Enabled
                Get
                    Throw New NotImplementedException("Enabled")
                End Get
                Set(Value As Boolean)
                    Throw New NotImplementedException("Set Enabled")
                End Set
            End Property

            ''' <summary>
            ''' Searches group layers 1 to Count for one whose name matches and stores the
            ''' zero-based position. When nothing matches, the previous _index is returned
            ''' unchanged, which is 0 for an object built by name.
            ''' </summary>
            Public Property Index() As Integer Implements IGroupLayer.Index
                Get
                    For idx As Integer = 1 To Map.GroupLayers.Count
                        Dim kom As String = String.Format("GroupLayerInfo({0}, {1}, {2})", Map.Id, idx, 1)
                        If _miAppGis.MiEval(kom, True) = Name Then
                            _index = idx - 1
                            Exit For
                        End If
                    Next
                    Return _index
                End Get
                Set(Value As Integer)
                    Throw New NotImplementedException("Set Index")
                End Set
            End Property

            ''' <summary>
            ''' MapBasic group layers are numbered from 1, so the stored zero-based index is shifted
            ''' by one for every query.
            ''' </summary>
            Private ReadOnly Property MiIndex() As Integer
                Get
                    Return _index + 1
                End Get
            End Property

            ''' <summary>
            ''' Builds a new list on every read by scanning all map layers and keeping those whose
            ''' GroupLayerId equals this group's one-based number; for group index 0 that is layers
            ''' reporting GroupLayerId 1.
            ''' </summary>
            Public ReadOnly Property Layers() As List(Of ILayer) Implements IGroupLayer.Layers
                Get
                    _layers = New List(Of ILayer)
                    For idx As Integer = 0 To Map.Layers.Count - 1
                        If Map.Layer(idx).GroupLayerId = MiIndex Then
                            _layers.Add(Map.Layer(idx))
                        End If
                    Next
                    Return _layers
                End Get
            End Property

            Public ReadOnly Property Map() As IMapper Implements IGroupLayer.Map
                Get
                    Return _Map
                End Get
            End Property

            ''' <summary>
            ''' Read from MapInfo only when no name is stored; the empty check means an empty name
            ''' given to the constructor is also looked up.
            ''' </summary>
            Public ReadOnly Property Name As String Implements IGroupLayer.Name
                Get
                    If StringExtensions.IsEmpty(_name) Then
                        Dim kom As String = String.Format("GroupLayerInfo({0}, {1}, {2})", Map.Id, MiIndex, 1)
                        _name = _miAppGis.MiEval(kom, True)
                    End If
                    Return _name
                End Get
            End Property

            Public Property Transparency() As Integer Implements IGroupLayer.Transparency
                Get
                    Throw New NotImplementedException("Get Transparency")
                End Get
                Set(Value As Integer)
                    Throw New NotImplementedException("Set Transparency")
                End Set
            End Property

            Public Property Visible As Boolean Implements IGroupLayer.Visible
                Get
                    ' Reads attribute 3 of the group layer on each access; setting visibility is
                    ' not supported and throws.
                    Dim kom As String = String.Format("GroupLayerInfo({0},{1},{2})", Map.Id, MiIndex, 3)
                    Return _miAppGis.MiEval(kom, True).ToBool()
                End Get
                Set(Value As Boolean)
                    Throw New NotImplementedException("Visible")
                End Set
            End Property
        End Class

        Private Class GroupLayersInfo
            Implements IMapper.IGroupLayers

            Public Sub New(gisApp As Application, mapperInfo As IMapper)
                _MiAppGis = gisApp
                _Mapper = mapperInfo
            End Sub

            Private ReadOnly Property MiAppGis() As Application

            ''' <summary>
            ''' Any failure, including a mapper without an Id or non-numeric output, is reported as
            ''' 0 group layers.
            ''' </summary>
            Public ReadOnly Property Count() As Integer Implements IGroupLayers.Count
                Get
                    Try
                        Return Integer.Parse(MiAppGis.MiEval(String.Format("MapperInfo({0},{1})", Mapper.Id, 29), True))
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            Public ReadOnly Property Mapper() As IMapper Implements IGroupLayers.Mapper

            ''' <summary>
            ''' Queries each group layer name in turn, one evaluation per group, in MapBasic's
            ''' numbering order.
            ''' </summary>
            Public Function Names() As List(Of String) Implements IGroupLayers.Names
                Dim carr As New List(Of String)
                For idx As Integer = 1 To Count
                    Dim kom As String = String.Format("GroupLayerInfo({0},{1},{2})", Mapper.Id, idx, 1)
                    carr.Add(MiAppGis.MiEval(kom, True))
                Next
                Return carr
            End Function
        End Class

        Private _groupLayers As GroupLayersInfo
        Public Overrides ReadOnly Property GroupLayers() As IGroupLayers
            Get
                If _groupLayers.IsNull() Then
                    _groupLayers = New GroupLayersInfo(MiApplicationGis, Me)
                End If
                Return _groupLayers
            End Get
        End Property

        Public Overrides ReadOnly Property CosmeticLayerName() As String
            Get
                ' Index -1 becomes MapBasic layer number 0 through MiIndex, so the name is read
                ' for that layer number.
                Return New LayerInfo(MiApplicationGis, Me, -1).Name
            End Get
        End Property

        ''' <summary>
        ''' The distance unit is switched to the map's own unit before attribute 1 is read, so the
        ''' returned number is in that unit; the text is parsed with the English culture because
        ''' MapBasic returns a point as decimal separator.
        ''' </summary>
        Public Overrides Property Zoom() As Double
            Get
                MiApplicationGis.Execute(String.Format("Set Distance Units MapperInfo({0}, {1})", Id, 12))
                Dim kom As String = String.Format("MapperInfo({0}, {1})", Id, 1)
                Return Double.Parse(MiApplicationGis.MiEval(kom, True), Globals.CultureInfoEn)
            End Get
            Set(Value As Double)
                Throw New NotImplementedException("Set_Zoom")
            End Set
        End Property


        Private _enhanced As Boolean
        Private _enhancedSet As Boolean
        ''' <summary>
        ''' Read from MapInfo once and then cached; the setter compares against the cached or
        ''' freshly loaded value and only sends the command when the value changes.
        ''' </summary>
        Public Overrides Property Enhanced() As Boolean
            Get
                If Not _enhancedSet Then
                    _enhanced = MiApplicationGis.MiEval(String.Format("WindowInfo({0}, {1})", Id, 45), True).ToBool
                    _enhancedSet = True
                End If
                Return _enhanced
            End Get
            Set(Value As Boolean)
                If Enhanced <> Value Then
                    _enhanced = Value
                    MiApplicationGis.MiDo(String.Format("Set Window {0} Enhanced {1}", Id, Value.ToOnOff()))
                End If
            End Set
        End Property

        Public Overrides WriteOnly Property Redraw() As Boolean
            Set(Value As Boolean)
                MiApplicationGis.MiDo(String.Format("Set Map Window {0} Redraw {1}", Id, Value.ToOnOff()))
            End Set
        End Property

        Public Overrides ReadOnly Property EditableLayerIndex() As Integer
            Get
                Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 10), True).ConvertTo(Of Integer)(0)
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSysEpsgCode() As Integer
            Get
                ' Converts the map's coordinate system clause to an EPSG code inside MapBasic; any
                ' result that cannot be converted becomes -1.
                Return MiApplicationGis.MiEval(String.Format("CoordSysStringToEPSG(MapperInfo({0}, {1}))", Id, 17), True).ConvertTo(Of Integer)(-1)
            End Get
        End Property

        Public Overrides ReadOnly Property CoordSys() As String
            Get
                Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 17), True)
            End Get
        End Property

        Public Overrides ReadOnly Property Scale() As Double
            Get
                ' Falls back to 0 when the scale cannot be converted, parsing with the English
                ' culture.
                Return MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 2), True).ConvertTo(Of Double)(0, Globals.CultureInfoEn)
            End Get
        End Property

        ''' <summary>
        ''' MinX to MaxY read the map's extent without first setting the coordinate system, unlike
        ''' CenterX and CenterY, so the numbers are in whatever system the session currently uses.
        ''' </summary>
        Public ReadOnly Property MinX() As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 5), True), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MinY() As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 6), True), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MaxX() As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 7), True), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property MaxY() As Double
            Get
                Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 8), True), Globals.CultureInfoEn)
            End Get
        End Property

        ''' <summary>
        ''' Each read performs four separate evaluations; HasVisibleObjects reads this repeatedly
        ''' inside its loop.
        ''' </summary>
        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return New Rectangle With {.X1 = MinX, .Y1 = MinY, .X2 = MaxX, .Y2 = MaxY}
            End Get
        End Property

        Public ReadOnly Property CenterX() As Double
            Get
                ' Setting the session coordinate system to the map's own makes the center
                ' coordinate come back in the map's system rather than the session's current one.
                MiApplicationGis.MiDo(String.Format("Set {0}", CoordSys))
                Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 3), True), Globals.CultureInfoEn)
            End Get
        End Property

        Public ReadOnly Property CenterY() As Double
            Get
                MiApplicationGis.MiDo(String.Format("Set {0}", CoordSys))
                Return Double.Parse(MiApplicationGis.MiEval(String.Format("MapperInfo({0}, {1})", Id, 4), True), Globals.CultureInfoEn)
            End Get
        End Property

        Public Overrides Property Center() As Point
            Get
                Return New Point With {.X = CenterX, .Y = CenterY}
            End Get
            Set(Value As Point)
                Throw New NotImplementedException("Center")
            End Set
        End Property

        Private _layer As LayerInfo
        ''' <summary>
        ''' Reuses the cached layer while its name matches, so repeated calls for the same name
        ''' avoid a new lookup; any other name replaces it.
        ''' </summary>
        Public Overrides Function Layer(pName As String) As ILayer
            If _layer.IsNull OrElse _layer.Name <> pName Then
                _layer = New LayerInfo(MiApplicationGis, Me, pName)
            End If
            Return _layer
        End Function

        Public Overrides Function Layer(index As Integer) As ILayer
            ' Always builds a new LayerInfo for the index, replacing whatever layer was cached.
            _layer = New LayerInfo(MiApplicationGis, Me, index)
            Return _layer
        End Function

        Private _groupLayer As GroupLayerInfo
        Public Overrides Function GroupLayer(pName As String) As IGroupLayer
            If _groupLayer.IsNull OrElse _groupLayer.Name <> pName Then
                _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, pName)
            End If
            Return _groupLayer
        End Function

        ''' <summary>
        ''' The cached group layer is reused when its Index, which may trigger a name search, equals
        ''' the requested index.
        ''' </summary>
        Public Overrides Function GroupLayer(index As Integer) As IGroupLayer
            If _groupLayer.IsNull OrElse _groupLayer.Index <> index Then
                _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, index)
            End If
            Return _groupLayer
        End Function


        ''' <summary>
        ''' Collects every theme layer whose display is Off into one comma-separated list of quoted
        ''' names and removes them with a single command; nothing is sent when no layer qualifies.
        ''' </summary>
        Public Overrides Sub RemoveHiddenLayers()
            Dim kom As String = ""
            For i = 0 To Layers.Count - 1
                If Layer(i).Typ = ILayer.LayerTyp.Theme AndAlso Layer(i).Display = ILayer.DisplayTyp.Off Then
                    If kom = "" Then
                        kom = MiApplicationGis.HandleQuotes(Layer(i).Name)
                    Else
                        kom &= "," & MiApplicationGis.HandleQuotes(Layer(i).Name)
                    End If
                End If
            Next
            If kom <> "" Then
                MiApplicationGis.MiDo(String.Format("Remove Map Window {0} Layer {1}", Id, kom))
            End If
        End Sub

        ''' <summary>
        ''' When _id is 0 (mapper built by name) the Window clause is left out; otherwise the map
        ''' window is named explicitly. Layers are quoted with plain double quotes, not
        ''' HandleQuotes.
        ''' </summary>
        Public Overrides Sub AddLayers(layerNameList As List(Of String))
            Dim sb As String
            If _id = 0 Then
                sb = "Add Map Layer "
            Else
                sb = String.Format("Add Map Window {0} Layer ", Id)
            End If
            For Each layerName As String In layerNameList
                sb &= String.Format("{0}{1}{2},", Chr(34), layerName, Chr(34))
            Next

            ' An empty list leaves no trailing comma, so no command is executed at all.
            If sb.EndsWith(",") Then
                sb = sb.TrimEnd(",".ToCharArray())
                MiApplicationGis.Execute(sb)
            End If
        End Sub

        Public Overrides Sub AddLayer(layerName As String, newIndex As Integer)
            Dim command As String
            If _id = 0 Then
                command = "Add Map Layer "
            Else
                command = String.Format("Add Map Window {0} Layer ", Id)
            End If
            command &= """" & layerName & """"
            MiApplicationGis.Execute(command, True)
            ' The code treats the just-added layer as sitting at index 0 and moves it to newIndex
            ' through the LayerInfo Index setter, which issues a Set Map Order command.
            Dim layer As New LayerInfo(MiApplicationGis, Me, 0)
            layer.Index = newIndex
        End Sub

        Public Overrides Sub AddLayer(layerName As String, newIndex As Integer, mapBasicString As String)
            Dim command As String
            Dim command2 As String
            If _id = 0 Then
                command = "Add Map Layer "
                command2 = "Set Map Layer "
            Else
                command = String.Format("Add Map Window {0} Layer ", Id)
                command2 = String.Format("Set Map Window {0} Layer ", Id)
            End If
            command &= String.Format("{0}{1}{2} ", Chr(34), layerName, Chr(34))
            If Not String.IsNullOrEmpty(mapBasicString) Then
                ' The optional clause is appended to the same command string, so the Add and Set
                ' Map Layer statements run in one Execute call, for example Add Map Window 5 Layer
                ' "Roads" Set Map Window 5 Layer "Roads" followed by the clause.
                command &= String.Format("{0}{1}{2}{3} {4}", command2, Chr(34), layerName, Chr(34), mapBasicString)
            End If
            MiApplicationGis.Execute(command, True)
            Dim layer As New LayerInfo(MiApplicationGis, Me, 0)
            layer.Index = newIndex
        End Sub

        Public Overrides Sub RemoveLayers(layerName As String)
            Dim command As String
            If _id = 0 Then
                command = "Remove Map Layer "
            Else
                command = String.Format("Remove Map Window {0} Layer ", Id)
            End If
            command &= MiApplicationGis.HandleQuotes(layerName)
            MiApplicationGis.Execute(command, True)
        End Sub

        Public Overrides Sub RemoveLayers(layerId As Integer)
            Dim command As String
            If _id = 0 Then
                command = "Remove Map Layer "
            Else
                command = String.Format("Remove Map Window {0} Layer ", Id)
            End If
            ' Converts the zero-based index to MapBasic's one-based layer number: index 0 removes
            ' layer 1.
            command &= layerId + 1
            MiApplicationGis.Execute(command, True)
        End Sub

        Public Overrides Sub RemoveLayers(layerNameList As List(Of String))
            ' A null or empty list returns before any command is built.
            If layerNameList Is Nothing OrElse layerNameList.Count = 0 Then Exit Sub
            Dim komm As String
            If _id = 0 Then
                komm = "Remove Map Layer "
            Else
                komm = String.Format("Remove Map Window {0} Layer ", Id)
            End If

            For Each layerName As String In layerNameList
                komm &= String.Format("{0},", MiApplicationGis.HandleQuotes(layerName))
            Next
            If komm.EndsWith(",") Then
                komm = komm.TrimEnd(",".ToCharArray())
                MiApplicationGis.Execute(komm, True)
            End If
        End Sub

        Public Overrides Sub ZoomAll()
            MiApplicationGis.Execute(String.Format("Set Map Window {0} Zoom Entire", Id), True)
        End Sub

        Public Overrides Sub NextView()
        End Sub

        Public Overrides Sub BackView()
        End Sub

        ''' <summary>
        ''' Returns True as soon as any layer's table extent overlaps the current map extent. The
        ''' map's Bounds property is re-evaluated on each access, while each layer's bounds are
        ''' cached on its LayerInfo.
        ''' </summary>
        Public Overrides Function HasVisibleObjects() As Boolean
            Dim lyr As ILayer
            For idx = 0 To Layers.Count - 1
                lyr = Layer(idx)
                Try
                    ' A layer counts when its extent overlaps the map bounds with a positive
                    ' area, so touching only at the border does not count. A layer whose bounds
                    ' cannot be read is skipped.
                    If lyr.Bounds.X1 < Bounds.X2 AndAlso lyr.Bounds.X2 > Bounds.X1 AndAlso
                       lyr.Bounds.Y1 < Bounds.Y2 AndAlso lyr.Bounds.Y2 > Bounds.Y1 Then
                        Return True
                    End If
                    If lyr.Bounds.X2 > Bounds.X1 AndAlso lyr.Bounds.X2 < Bounds.X2 AndAlso
                       lyr.Bounds.Y1 > Bounds.Y1 AndAlso lyr.Bounds.Y1 < Bounds.Y2 Then
                        Return True
                    End If
                    If lyr.Bounds.X2 > Bounds.X1 AndAlso lyr.Bounds.X2 < Bounds.X2 AndAlso
                       lyr.Bounds.Y2 > Bounds.Y1 AndAlso lyr.Bounds.Y2 < Bounds.Y2 Then
                        Return True
                    End If
                    If lyr.Bounds.X1 > Bounds.X1 AndAlso lyr.Bounds.X1 < Bounds.X2 AndAlso
                       lyr.Bounds.Y2 > Bounds.Y1 AndAlso lyr.Bounds.Y2 < Bounds.Y2 Then
                        Return True
                    End If
                Catch
                End Try
            Next
            Return False
        End Function

        ''' <summary>
        ''' Each entry is its own LayerInfo built by index, and afterwards _layer holds the last
        ''' one.
        ''' </summary>
        Public Function GetLayers() As List(Of ILayer)
            Dim layerList As New List(Of ILayer)
            For idx As Integer = 0 To Layers.Count - 1
                layerList.Add(Layer(idx))
            Next
            Return layerList
        End Function

        ''' <summary>
        ''' One layer of a map, addressed by zero-based index or by name; almost every property
        ''' composes a LayerInfo(map, number, attribute) expression through GetLayerInfoKom, so
        ''' values are read live and only the name, index, bounds and hotlink wrapper are cached.
        ''' </summary>
        Private Class LayerInfo
            Inherits BaseLayerInfo

            Public Sub New(gisApp As Application, mapperInfo As IMapper)
                _MiAppGis = gisApp
                _MapperInfo = mapperInfo
            End Sub

            Public Sub New(gisApp As Application, mapperInfo As IMapper, layerIndex As Integer)
                _MiAppGis = gisApp
                _MapperInfo = mapperInfo
                _index = layerIndex
                _name = Nothing
            End Sub

            Public Sub New(gisApp As Application, mapperInfo As IMapper, layerName As String)
                _MiAppGis = gisApp
                _MapperInfo = mapperInfo
                _name = layerName
                ' -2 marks an index not yet resolved; the Index getter fills it in from the name
                ' on first use.
                _index = -2
            End Sub

            Public Overrides ReadOnly Property Map() As IMapper
                Get
                    Return MapperInfo
                End Get
            End Property

            Public Overrides Property Index() As Integer
                Get
                    ' Searches layers 1 to Count for a matching name and stores the zero-based
                    ' position; if no layer matches, _index stays -2 and MiIndex becomes -1.
                    If _index = -2 Then
                        For idx As Integer = 1 To Map.Layers.Count
                            If MiAppGis.MiEval(String.Format("LayerInfo({0}, {1}, {2})", Map.Id, idx, 1), True) = Name Then
                                _index = idx - 1
                                Exit For
                            End If
                        Next
                    End If

                    Return _index
                End Get
                Set(ByVal value As Integer)
                    ' Moves this layer by sending a Set Map Order list that covers layers 1 up to
                    ' the larger of the old and new numbers; layers below that range keep their
                    ' places because they are not listed.
                    If Index <> value Then
                        Dim idxOld As Integer = MiIndex
                        Dim idxNew As Integer = value + 1
                        Dim idxMax As Integer
                        Dim idxMin As Integer
                        If idxOld > idxNew Then
                            idxMin = idxNew
                            idxMax = idxOld
                        Else
                            idxMin = idxOld
                            idxMax = idxNew
                        End If

                        ' Old layer 2 to index 3 (new 4) lists 1, skips 2, lists 3, then at 4 adds
                        ' "4,2": Set Map Order 1,3,4,2. Old 4 to index 1 (new 2) lists 1, adds
                        ' "4,2" at 2, lists 3 and skips 4: Set Map Order 1,4,2,3. In both cases
                        ' the moved layer lands on the new number.
                        Dim kom As String = "Set Map Order "
                        For idx = 1 To Math.Max(idxNew, idxOld)
                            If idx = idxNew Then
                                kom &= String.Format("{0},{1},", idxMax, idxMin)
                            ElseIf idx <> idxOld Then
                                kom &= String.Format("{0},", idx)
                            End If
                        Next

                        kom = kom.Trim
                        If kom.EndsWith(",") Then
                            kom = kom.Substring(0, kom.Length - 1)
                        End If

                        ' _index is updated only after the command is sent, so later MiIndex
                        ' values use the new position.
                        MiAppGis.MiDo(kom, True)
                        _index = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Converts the zero-based index to the MapBasic layer number, resolving a by-name
            ''' layer first through Index.
            ''' </summary>
            Private ReadOnly Property MiIndex() As Integer
                Get
                    Return Index + 1
                End Get
            End Property

            Public Overrides ReadOnly Property Name() As String
                Get
                    ' Fetched once and cached; a layer built by name keeps the given name without
                    ' a query.
                    If _name Is Nothing Then
                        _name = GetLayerInfoEval(1)
                    End If

                    Return _name
                End Get
            End Property

            Public Overrides ReadOnly Property [Alias]() As String
                Get
                    Return Name
                End Get
            End Property

            Public Overrides Property Selectable() As Boolean
                Get
                    Return GetLayerInfoEvalBool(3)
                End Get
                Set(value As Boolean)
                    SetMapLayerOnOff("Selectable", value)
                End Set
            End Property

            Public Overrides ReadOnly Property Display() As ILayer.DisplayTyp
                Get
                    ' Codes other than 0 to 3, including a result that cannot be converted, are
                    ' reported as Off.
                    Dim disp As Integer = GetLayerInfoEval(9).ConvertTo(Of Integer)(0)
                    Select Case disp
                        Case 0 : Return ILayer.DisplayTyp.Off
                        Case 1 : Return ILayer.DisplayTyp.Graphic
                        Case 2 : Return ILayer.DisplayTyp.Global
                        Case 3 : Return ILayer.DisplayTyp.SeamlessExtension
                        Case Else : Return ILayer.DisplayTyp.Off
                    End Select
                End Get
            End Property

            Public Overrides Property ShowLineDirection() As Boolean
                Get
                    Return GetLayerInfoEvalBool(21)
                End Get
                Set(value As Boolean)
                    SetMapLayerOnOff("Arrows", value)
                End Set
            End Property

            Public Overrides ReadOnly Property Typ() As ILayer.LayerTyp
                Get
                    ' Codes outside 0 to 6, and unconvertible results, fall back to Table.
                    Dim typ As Integer = GetLayerInfoEval(24).ConvertTo(Of Integer)(0)
                    Select Case typ
                        Case 0 : Return ILayer.LayerTyp.Table
                        Case 1 : Return ILayer.LayerTyp.Cosmetic
                        Case 2 : Return ILayer.LayerTyp.Image
                        Case 3 : Return ILayer.LayerTyp.Theme
                        Case 4 : Return ILayer.LayerTyp.Wms
                        Case 5 : Return ILayer.LayerTyp.Grid
                        Case 6 : Return ILayer.LayerTyp.Sql
                        Case Else : Return ILayer.LayerTyp.Table
                    End Select
                End Get
            End Property

            Public Overrides ReadOnly Property BackgroundTransparent() As Boolean
                Get
                    ' True when the brush clause has exactly one comma: "Brush (5, 255)" splits
                    ' into 2 parts, while "Brush (5, 255, 16777215)" splits into 3.
                    If OverLoadBrush.Split(CChar(",")).Length = 2 Then
                        Return True
                    Else
                        Return False
                    End If
                End Get
            End Property

            Public Overrides ReadOnly Property Path() As String
                Get
                    Return GetLayerInfoEval(8)
                End Get
            End Property

            Private _hotLinkInfo As HotLinkInfo
            Public Overrides ReadOnly Property HotLink() As ILayer.HotLinkInfo
                Get
                    If _hotLinkInfo.IsNull Then
                        _hotLinkInfo = New HotLinkInfo(Me)
                    End If
                    Return _hotLinkInfo
                End Get
            End Property

            Private Class HotLinkInfo
                Inherits ILayer.HotLinkInfo

                Private _lyrInfo As LayerInfo

                Public Sub New(lyrInfo As LayerInfo)
                    _lyrInfo = lyrInfo
                End Sub

                Public Overrides ReadOnly Property Expression() As String
                    Get
                        ' Read live on each access through the owning layer's map id and layer
                        ' number.
                        Return _lyrInfo.MiAppGis.MiEval(String.Format("LayerInfo({0}, {1}, {2})", _lyrInfo.Map.Id, _lyrInfo.MiIndex, 34), True)
                    End Get
                End Property
            End Class

            Public Overrides Property Enabled() As Boolean
                Get
                    ' A visible layer counts as enabled unless a display range is switched on, in
                    ' which case the current map zoom must lie strictly between the minimum and
                    ' maximum.
                    If Visible Then
                        If Not DisplayWithinRange Then
                            Return True
                        ElseIf DisplayZoomMin < Map.Zoom AndAlso Map.Zoom < DisplayZoomMax Then
                            Return True
                        End If
                    End If

                    Return False
                End Get
                Set(value As Boolean)
                End Set
            End Property

            Public Overrides Property Visible() As Boolean
                Get
                    ' Relies on Display mapping code 0 and every unknown code to Off.
                    Return Display <> 0
                End Get
                Set(Value As Boolean)
                    SetMapLayer("Display", If(Value, "Graphic", "Off"))
                End Set
            End Property

            Public Overrides Property Editable() As Boolean
                Get
                    Return GetLayerInfoEvalBool(2)
                End Get
                Set(value As Boolean)
                    SetMapLayerOnOff("Editable", value)
                End Set
            End Property

            Public Overrides Property ShowCentroids() As Boolean
                Get
                    Return GetLayerInfoEvalBool(23)
                End Get
                Set(value As Boolean)
                    SetMapLayerOnOff("Centroids", value)
                End Set
            End Property

            Public Overrides Property ShowNodes() As Boolean
                Get
                    Return GetLayerInfoEvalBool(22)
                End Get
                Set(value As Boolean)
                    SetMapLayerOnOff("Nodes", value)
                End Set
            End Property

            Public Overrides Property DisplayWithinRange() As Boolean
                Get
                    Return GetLayerInfoEvalBool(4)
                End Get
                Set(ByVal value As Boolean)
                    ' The three range setters each re-read the other two current values from
                    ' MapInfo and send all three together, because the Zoom clause always needs
                    ' min, max and the on/off flag.
                    SetDisplayRange(DisplayZoomMin, DisplayZoomMax, value)
                End Set
            End Property

            Public Overrides Property DisplayZoomMax() As Double
                Get
                    Return Double.Parse(GetLayerInfoEval(6), Globals.CultureInfoEn)
                End Get
                Set(value As Double)
                    SetDisplayRange(DisplayZoomMin, value, DisplayWithinRange)
                End Set
            End Property

            Public Overrides Property DisplayZoomMin() As Double
                Get
                    Return Double.Parse(GetLayerInfoEval(5), Globals.CultureInfoEn)
                End Get
                Set(value As Double)
                    SetDisplayRange(value, DisplayZoomMax, DisplayWithinRange)
                End Set
            End Property

            Private Sub SetDisplayRange(zoomMin As Double, zoommax As Double, enable As Boolean)
                ' Numbers are written with the invariant culture so a decimal point is used
                ' whatever the thread culture, and the unit is the map's own distance unit.
                Dim kom As String = String.Format("Set Map Window {0} Layer {1} Zoom ( {2},{3}) Units ", Map.Id, MiIndex, zoomMin.ToString("G", Globalization.CultureInfo.InvariantCulture), zoommax.ToString("G", System.Globalization.CultureInfo.InvariantCulture))
                kom &= String.Format("{0} {1}", MiAppGis.HandleQuotes(Map.DistanceUnitShortName), enable.ToOnOff())
                MiAppGis.MiDo(kom, True)
            End Sub

            Public Overrides Property Transparency() As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(40))
                End Get
                Set(value As Integer)
                    ' Redraw is turned off around the translucency change within one command
                    ' string, so the map repaints once.
                    MiAppGis.MiDo(String.Format("Set Map ReDraw off Set Map window {0} Layer {1} Translucency {2} Set Map ReDraw on", Map.Id, MiIndex, value), True)
                End Set
            End Property

            Private _bounds As Rectangle
            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    ' Computed once per LayerInfo: the session coordinate system is first set to
                    ' the table's own, so the four TableInfo extents come back in that system; any
                    ' parse failure throws, which HasVisibleObjects catches.
                    If _bounds.IsNull Then
                        MiAppGis.MiDo(String.Format("SET {0}", CoordSys))
                        _bounds = New Rectangle With {
                        .X1 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", MiAppGis.HandleQuotes(Name), 20), False), Globals.CultureInfoEn),
                        .Y1 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", MiAppGis.HandleQuotes(Name), 21), False), Globals.CultureInfoEn),
                        .X2 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", MiAppGis.HandleQuotes(Name), 22), False), Globals.CultureInfoEn),
                        .Y2 = Double.Parse(MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", MiAppGis.HandleQuotes(Name), 23), False), Globals.CultureInfoEn)
                       }
                    End If
                    Return _bounds
                End Get
            End Property

            Private ReadOnly Property CoordSys() As String
                Get
                    Return MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", MiAppGis.HandleQuotes(Name), 29), True)
                End Get
            End Property

            Public Overrides Property Labeled() As Boolean
                Get
                    Return GetLayerInfoEvalBool(28)
                End Get
                Set(value As Boolean)
                    SetMapLayerOnOff("Label Auto", value)
                End Set
            End Property

            Public Overrides Property LabelExpression() As String
                Get
                    Return GetLayerInfoEval(15)
                End Get
                Set(value As String)
                    ' Unlike the other setters this one addresses the layer by its name instead of
                    ' its number, and the expression is inserted verbatim.
                    MiAppGis.MiDo(String.Format("Set Map Window {0} Layer {1} Label With {2}", Map.Id, Name, value), True)
                End Set
            End Property

            Public Overrides ReadOnly Property [ReadOnly]() As Boolean
                Get
                    ' Cosmetic layers are writable, table layers take the table's own read-only
                    ' flag, image, theme and WMS layers are always read-only, and any other type
                    ' reports False.
                    Select Case Typ
                        Case ILayer.LayerTyp.Cosmetic : Return False
                        Case ILayer.LayerTyp.Table : Return MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", MiAppGis.HandleQuotes(Name), 6), True).ToBool()
                        Case ILayer.LayerTyp.Image, ILayer.LayerTyp.Theme, ILayer.LayerTyp.Wms
                            Return True
                        Case Else : Return False
                    End Select

                End Get
            End Property


            Public Overrides ReadOnly Property GroupLayerId() As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(43))
                End Get
            End Property

            Public Overrides ReadOnly Property Style() As String
                Get
                    ' Builds a MapBasic layer-settings clause only for table, image and grid
                    ' layers; every other type yields an empty string.
                    If Typ <> ILayer.LayerTyp.Table AndAlso Typ <> ILayer.LayerTyp.Image AndAlso Typ <> ILayer.LayerTyp.Grid Then
                        Return ""
                    Else
                        ' The distance unit is set to meters before reading the zoom range,
                        ' matching the Units clause written next, so the numbers and the unit
                        ' agree.
                        MiAppGis.MiDo(String.Format("Set Distance Units {0}", MiAppGis.HandleQuotes("m")))
                        ' Zoom bounds are written with two decimals, so a range of 0 to 5000
                        ' becomes Zoom (0.00,5000.00) followed by the quoted unit and the on/off
                        ' flag.
                        Dim kom As String = String.Format("Zoom ({0},{1}) Units {2} {3} ", ConvertDblToString(DisplayZoomMin), ConvertDblToString(DisplayZoomMax), MiAppGis.HandleQuotes("m"), DisplayWithinRange.ToOnOff())
                        Select Case Display
                            Case ILayer.DisplayTyp.Off : kom &= "Display Off "
                            Case ILayer.DisplayTyp.Graphic : kom &= "Display Graphic "
                            Case ILayer.DisplayTyp.Global : kom &= "Display Global "
                        End Select
                        ' Image layers get only their alpha value; table and grid layers get the
                        ' selectable, editable and style settings, and only table layers also get
                        ' the label settings.
                        If Typ = ILayer.LayerTyp.Image Then
                            kom &= String.Format(" Alpha {0}", LayerAlpha)
                        Else
                            AddParameterForNotImageLayer(kom)
                            If Typ = ILayer.LayerTyp.Table Then
                                AddParameterForNormalLayer(kom)
                            End If
                        End If
                        Return kom
                    End If
                End Get
            End Property

            Private ReadOnly Property LayerAlpha() As Integer
                Get
                    Return GetLayerInfoEval(39).ConvertToInt(0)
                End Get
            End Property

            Private ReadOnly Property OverLoadLine() As String
                Get
                    Return GetLayerInfoEval(10)
                End Get
            End Property

            Private ReadOnly Property OverLoadPen() As String
                Get
                    Return GetLayerInfoEval(11)
                End Get
            End Property

            Private ReadOnly Property OverLoadBrush() As String
                Get
                    Return GetLayerInfoEval(12)
                End Get
            End Property

            Private ReadOnly Property OverLoadSymbol() As String
                Get
                    Return GetLayerInfoEval(13)
                End Get
            End Property

            Private ReadOnly Property OverLoadFont() As String
                Get
                    Return GetLayerInfoEval(14)
                End Get
            End Property

            Private ReadOnly Property LableLineType() As LableLineTypes
                Get
                    ' A value that cannot be converted becomes -1 before the cast to the enum.
                    Return CType(GetLayerInfoEval(16).ConvertToInt(-1), LableLineTypes)
                End Get
            End Property

            Private ReadOnly Property LableLinePosition() As LableLinePositions
                Get
                    Return CType(GetLayerInfoEval(20).ConvertToInt(-1), LableLinePositions)
                End Get
            End Property

            Private ReadOnly Property LableLineParallel() As Boolean
                Get
                    Return GetLayerInfoEvalBool(19)
                End Get
            End Property

            Private ReadOnly Property LableVisibility() As LabelVisibility
                Get
                    ' Byte.Parse throws on empty or out-of-range text, so a failed evaluation here
                    ' aborts the whole Style string.
                    Return CType(Byte.Parse(GetLayerInfoEval(25)), LabelVisibility)
                End Get
            End Property

            Private ReadOnly Property LableZoomMin() As Double
                Get
                    Return Double.Parse(GetLayerInfoEval(26), Globals.CultureInfoEn)
                End Get
            End Property

            Private ReadOnly Property LableZoomMax() As Double
                Get
                    Return Double.Parse(GetLayerInfoEval(27), Globals.CultureInfoEn)
                End Get
            End Property

            Private ReadOnly Property MaxLable() As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(32))
                End Get
            End Property

            Private ReadOnly Property LabelOrientation() As LabelOrientations
                Get
                    Return CType(Integer.Parse(GetLayerInfoEval(38)), LabelOrientations)
                End Get
            End Property

            Private ReadOnly Property LabelAlpha() As Integer
                Get
                    Return Integer.Parse(GetLayerInfoEval(41))
                End Get
            End Property

            Private ReadOnly Property MiAppGis() As Application

            Private ReadOnly Property MapperInfo() As IMapper

            Private Function ConvertDblToString(value As Double) As String
                ' Format F with the English culture gives two decimal places and a point
                ' separator.
                Return value.ToString("F", Globals.CultureInfoEn)
            End Function

            Private Sub AddParameterForNotImageLayer(ByRef kom As String)
                kom &= String.Format(" Selectable {0}", Selectable.ToOnOff())
                kom &= String.Format(" Editable {0}", Editable.ToOnOff())

                Dim overloadLine1 As String = OverLoadLine
                ' The first four characters of the line override clause are cut off before the "
                ' Global Line " prefix is added, so the clause text must be at least four
                ' characters long.
                kom &= String.Format(" Global Line {0}", Right(overloadLine1, overloadLine1.Length - 4))
                kom &= String.Format(" Global {0}", OverLoadPen)

                Dim overloadBrush1 As String = OverLoadBrush.Trim
                ' For brushes other than patterns 1 and 2, a trailing ", 16777215)" argument is
                ' dropped: "Brush (5, 255, 16777215)" becomes "Brush (5, 255)".
                If Left(overloadBrush1, 9) <> "Brush (1," AndAlso Left(overloadBrush1, 9) <> "Brush (2," AndAlso Right(overloadBrush1, 11) = ", 16777215)" Then
                    overloadBrush1 = Left(overloadBrush1, overloadBrush1.Length - 11) & ")"
                End If
                kom &= String.Format(" Global {0}", overloadBrush1)
                kom &= String.Format(" Global {0}", OverLoadSymbol)
                kom &= String.Format(" Global {0}", OverLoadFont)
                kom &= String.Format(" Arrows {0}", ShowLineDirection.ToOnOff())
                kom &= String.Format(" Nodes {0}", ShowNodes.ToOnOff())
                kom &= String.Format(" Centroids {0}", ShowCentroids.ToOnOff())
            End Sub

            Private Sub AddParameterForNormalLayer(ByRef kom As String)
                kom &= String.Format(" Label Position Line {0}", LableLineType)
                Dim posText As String
                Select Case LableLinePosition
                    Case LableLinePositions.AboveLeft : posText = "Above Left"
                    Case LableLinePositions.AboveRight : posText = "Above Right"
                    Case LableLinePositions.BelowLeft : posText = "Below Left"
                    Case LableLinePositions.BelowRight : posText = "Below Right"
                    ' Positions without a two-word keyword are written by their enum name.
                    Case Else : posText = LableLinePosition.ToString
                End Select
                kom &= String.Format(" Position {0}", posText)

                kom &= String.Format(" Parallel {0}", LableLineParallel.ToOnOff())

                kom &= String.Format(" Auto {0}", Labeled.ToOnOff())

                ' Off and On are written as keywords, while the zoom-dependent case writes the
                ' label zoom range with two decimals.
                kom &= " Visibility "
                Select Case LableVisibility
                    Case LabelVisibility.VisibilityOff : kom &= " Off "
                    Case LabelVisibility.VisibilityOn : kom &= " On "
                    Case LabelVisibility.VisibilityZoom : kom &= String.Format(" ZOOM ({0},{1})", ConvertDblToString(LableZoomMin), ConvertDblToString(LableZoomMax))
                End Select

                Dim maxLabel As Integer = Me.MaxLable
                kom &= " MAX "
                ' When the maximum equals Integer.MaxValue the number is omitted, leaving a bare
                ' MAX keyword.
                If maxLabel <> Integer.MaxValue Then
                    kom &= maxLabel
                End If

                If LabelOrientation = LabelOrientations.Curved Then
                    kom &= " Follow Path "
                End If

                kom &= String.Format(" LabelAlpha {0}", LabelAlpha)
                kom &= String.Format(" Alpha {0}", LayerAlpha)
            End Sub

            Public Overrides Sub Remove()
                ' Passes the zero-based Index; RemoveLayers adds one to get the MapBasic layer
                ' number.
                Map.RemoveLayers(Index)
            End Sub

            Public Overrides Sub ZoomEntire()
                ' Redraw is switched off and on around the zoom within one command, so the map
                ' repaints once.
                MiAppGis.MiDo(String.Format("Set Map ReDraw off Set Map window {0} Zoom Entire Layer {1} Set Map ReDraw on", Map.Id, MiIndex), True)
            End Sub

            ''' <summary>
            ''' Every attribute getter goes through this, so each read re-resolves MiIndex and
            ''' queries MapInfo again.
            ''' </summary>
            Private Function GetLayerInfoKom(attribute As Integer) As String
                Return String.Format("LayerInfo({0}, {1}, {2})", Map.Id, MiIndex, attribute)
            End Function

            Private Function GetLayerInfoEval(attribute As Integer) As String
                Return MiAppGis.MiEval(GetLayerInfoKom(attribute), True)
            End Function

            ''' <summary>
            ''' The evaluated text is turned into a Boolean by the ToBool extension.
            ''' </summary>
            Private Function GetLayerInfoEvalBool(attribute As Integer) As Boolean
                Return GetLayerInfoEval(attribute).ToString().ToBool()
            End Function

            Private Sub SetMapLayerOnOff(param As String, state As Boolean)
                SetMapLayer(param, state.ToOnOff)
            End Sub

            ''' <summary>
            ''' This command names the window, as SetDisplayRange and ZoomEntire do.
            ''' </summary>
            Private Sub SetMapLayer(param As String, val As String)
                MiAppGis.MiDo(String.Format("Set Map Window {0} Layer {1} {2} {3}", Map.Id, MiIndex, param, val), True)
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Reuses the cached mapper only when its Id matches; a mapper built by name throws
    ''' NotImplementedException from Id, which is caught and answered by building one for the given
    ''' number.
    ''' </summary>
    Public Overrides Function Map(id As Integer) As IMapper
        If _maperInfo Is Nothing Then
            _maperInfo = New MapperInfo(Me, id)
        Else
            Try
                If _maperInfo.Id <> id Then
                    _maperInfo = New MapperInfo(Me, id)
                End If
            Catch ex As NotImplementedException
                _maperInfo = New MapperInfo(Me, id)
            End Try
        End If
        Return _maperInfo
    End Function

    Public Overrides Function Map(mapperName As String) As IMapper
        ' Reuses the cached mapper only when its Name equals mapperName, which may read the window
        ' title from MapInfo.
        If _maperInfo Is Nothing OrElse _maperInfo.Name <> mapperName Then
            _maperInfo = New MapperInfo(Me, mapperName)
        End If
        Return _maperInfo
    End Function

    ''' <summary>
    ''' Only when no mapper is cached does this look up the front map; FrontMapAlias text that is
    ''' not a positive integer leaves the result Nothing.
    ''' </summary>
    Public Overrides Function CurrentMap() As IMapper
        If _maperInfo Is Nothing Then
            Dim id As Integer = 0
            Integer.TryParse(FrontMapAlias(), id)
            If id > 0 Then
                Map(id)
            End If
        End If

        Return _maperInfo
    End Function

    Private _currentMapAlias As String

    ''' <summary>
    ''' The getter caches the current mapper's Id as text on first use; once set to an empty string
    ''' it stays empty, because only Nothing triggers recomputation.
    ''' </summary>
    Public Overrides Property CurrentMapAlias() As String
        Get
            If _currentMapAlias Is Nothing AndAlso CurrentMap() IsNot Nothing Then
                _currentMapAlias = CurrentMap.Id.ToString
            End If
            Return _currentMapAlias
        End Get
        Set(Value As String)
            ' A new non-empty value selects that map by number, so it must parse as an integer; an
            ' empty value drops the cached mapper so CurrentMap looks up the front map again.
            If _currentMapAlias <> Value Then
                _currentMapAlias = Value
                If Not String.IsNullOrEmpty(Value) Then
                    Map(Integer.Parse(Value))
                End If
            End If
            If String.IsNullOrEmpty(Value) Then
                _maperInfo = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Prefers the front window when it is a map; otherwise returns the id of the first map window
    ''' in window-list order, or Nothing when there is none. Window(-1) clears the cached window
    ''' before the scan.
    ''' </summary>
    Public Overrides Function FrontMapAlias() As String
        Dim mapperId As String = Nothing
        If FrontWindowIsMap(mapperId) Then
            Return mapperId
        Else
            Dim anzahlWindows As Integer = Windows.Count()
            If anzahlWindows > 0 Then
                Window(-1)
                For iDn As Integer = 0 To anzahlWindows - 1
                    Dim win As IWindow = Window(iDn)
                    If win.Typ = IWindow.WindowTyp.Map Then
                        Return win.Id
                    End If
                Next
            End If
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The window text is inserted verbatim, so callers pass either an empty string or a full
    ''' clause such as the "Window &lt;id&gt;" built in ShowSelection.
    ''' </summary>
    Public Sub SetMapRedrawOnOff(state As Boolean, Optional window As String = "")
        Execute(String.Format("Set Map {0} Redraw {1}", window, state.ToOnOff()), False)
    End Sub

    Public Sub SetProgressbarsOnOff(state As Boolean)
        Execute(String.Format("Set Progressbars {0}", state.ToOnOff()), False)
    End Sub

    Public Sub SetEventProcessingOnOff(state As Boolean)
        Execute(String.Format("Set Event Processing {0}", state.ToOnOff()), False)
    End Sub

    ''' <summary>
    ''' Zooms a map to the current selection and enforces a minimum zoom width in meters. Redraw is
    ''' turned off while it works and turned back on in the Finally block, which also closes the
    ''' query tables, even when an InfoException is thrown for an empty or unmappable selection.
    ''' </summary>
    Public Overrides Function ShowSelection(mapId As String, minZoom As Double) As Boolean
        Dim faktor As String = "0"
        Const tempTable As String = "tmpShowSelection"
        Dim returnSelection As Boolean
        Dim tmpExportFile As String = Path.Combine(Global.CynoDor.Project.Contracts.Globals.Info.TempPath, String.Format("{0}.TAB", tempTable))
        Dim winCmd As String = If(mapId.IsNotEmpty(), String.Format("Window {0}", mapId), "")
        Try
            Dim selTbl As String = MiEval(String.Format("SelectionInfo({0})", 1))
            Dim elemente As Integer = CInt(MiEval(String.Format("SelectionInfo({0})", 3)))
            If elemente < 1 Then
                Throw New InfoException("Keine Auswahl gefunden!", 0)
            End If
            Dim kom As String = String.Format("TableInfo({0}, {1})", selTbl, 5)
            If Not MiEval(kom).ToBool() Then
                Throw New InfoException("Die Auswahl ist nicht kartierbar!", 0)
            End If

            SetMapRedrawOnOff(False, winCmd)

            ' A selection from a table whose name starts with cosmetic is first committed to a
            ' native table file in the temp folder and reopened under a fixed name, so the layer
            ' added next draws from that file-backed table.
            If Left(LCase(selTbl), 8) = "cosmetic" Then
                MiDo(String.Format("Close Table {0}", tempTable))
                returnSelection = True

                kom = String.Format("Commit Table {0} As {1} Type Native ", "Selection", HandleQuotes(tmpExportFile))
                kom += String.Format("Open Table {0} As {1} ", HandleQuotes(tmpExportFile), tempTable)
                kom += String.Format("Select * from {0} ", tempTable)
                MiDo(kom)
            End If

            ' The selection is added as the top layer only to zoom to its extent; afterwards
            ' either the temporary table is closed or the added layer 1 is removed again.
            MiDo(String.Format("Add Map {0} Layer selection Set Map Zoom Entire Layer 1", winCmd))
            If returnSelection Then
                MiDo(String.Format("Close Table {0}", tempTable))
            Else
                MiDo(String.Format("remove map {0} layer 1", winCmd))
            End If

            If String.IsNullOrEmpty(mapId) Then mapId = GetMapperWindowId()

            ' Only a real map window supplies the current zoom, read in meters after the distance
            ' unit is set; otherwise faktor stays "0" and no minimum zoom is applied.
            If Not String.IsNullOrEmpty(mapId) AndAlso mapId <> "0" AndAlso Window(CInt(mapId)).Typ = IWindow.WindowTyp.Map Then
                MiDo(String.Format("Set Distance Units {0} ", HandleQuotes("m")))
                faktor = MiEval(String.Format("MapperInfo({0}, {1})", mapId, 1))
                MiDo(String.Format("Set Window {0} FRONT", mapId), False)
            End If

            ' A single selected point has no extent, so the zoom is forced to 1, which drives it
            ' below the minimum below.
            If elemente = 1 AndAlso MiEval("selection.obj", False) = "Point" Then
                faktor = "1"
            End If

            Dim mapFaktor As Double = Double.Parse(faktor, Globals.CultureInfoEn)
            If mapFaktor > 0 Then
                ' When minZoom is below 1 a default is derived from the current zoom z: under 20
                ' it is 60, from 20 to under 490 it is 20 * sqrt(z - 20) + 60, so z = 120 gives
                ' 260, and 490 or more gives 1.
                If minZoom < 1 Then
                    If mapFaktor < 20.0 Then
                        minZoom = 60
                    ElseIf mapFaktor < 490.0 Then
                        minZoom = 20 * (mapFaktor - 20) ^ 0.5 + 60
                    Else
                        minZoom = 1
                    End If
                End If

                If mapFaktor < minZoom Then
                    ' Zooms out to minZoom only when the current zoom is smaller; the comma
                    ' replacement keeps a point as decimal separator in cultures that write a
                    ' comma.
                    MiDo(String.Format("Set Map {0} Zoom {1} Units {2}", winCmd, minZoom.ToString.Replace(",", "."), HandleQuotes("m")))
                End If
            End If

            Return True
        Finally
            SetMapRedrawOnOff(True, winCmd)
            CloseQueryTab()
        End Try
    End Function

    Public Overrides Function ShowSelection(mapId As String) As Boolean
        ' With 1 as the minimum, the default formula is skipped and the map is zoomed out only
        ' when its zoom width is below 1.
        Return ShowSelection(mapId, 1)
    End Function

    Public Overrides Sub ShowMinus()
        Dim winId As String = GetMapperWindowId()
        If Not winId.IsNull() Then
            ' Doubles the current zoom width inside MapBasic, zooming out; ShowPlus halves it.
            ' Nothing happens when no map window is found.
            MiDo(String.Format("set map window {0} zoom (mapperinfo({1}, {2}) * 2) Update window {3}", winId, winId, 1, winId))
        End If
    End Sub

    Public Overrides Sub ShowPlus()
        Dim winId As String = GetMapperWindowId()
        If Not winId.IsNull() Then
            MiDo(String.Format("set map window {0} zoom (mapperinfo({1}, {2}) / 2) Update window {3}", winId, winId, 1, winId))
        End If
    End Sub

    Public Overrides Sub RunMenuCommand(cmdId As Integer)
        ' 0 is ignored and sends nothing.
        If cmdId <> 0 Then
            MiCommonGis.Execute(String.Format("Run menu command {0}", cmdId))
        End If
    End Sub

    Public Function WindowHandle() As IntPtr
        ' The window handle is read as text from MapBasic and must parse as an Integer.
        Dim winHandle As String = MiEval(String.Format("SystemInfo({0})", 9))
        Return New IntPtr(Integer.Parse(winHandle))
    End Function

    ''' <summary>
    ''' Returns the front window's id when it is a map, else the first window in the list whose type
    ''' code is "1", the same code Typ maps to Map; Nothing when there is no map window.
    ''' </summary>
    Public Function GetMapperWindowId() As String
        Dim mapperId As String = Nothing
        If FrontWindowIsMap(mapperId) Then
            Return mapperId
        Else
            For i = 1 To Windows.Count
                mapperId = MiEval(String.Format("WindowID({0})", i))
                If MiEval(String.Format("windowinfo({0}, {1})", mapperId, 3)) = "1" Then
                    Return mapperId
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the zero-based position of the window with this id, or 0 when the id is not found.
    ''' </summary>
    Public Function GetWinNum(winId As String) As Integer
        For i = 1 To Windows.Count
            If MiEval(String.Format("WindowID({0})", i)) = winId Then
                Return i - 1
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' The out parameter is set only for a map; "0" from FrontWindow() means there is no front
    ''' window at all.
    ''' </summary>
    Private Function FrontWindowIsMap(ByRef mapperId As String) As Boolean
        mapperId = Nothing
        Dim frontWindow As String = MiEval("FrontWindow()")
        If frontWindow <> "0" AndAlso MiEval(String.Format("windowinfo(FrontWindow(), {0})", 3)) = "1" Then
            mapperId = frontWindow
            Return True
        End If

        Return False
    End Function

#End Region

#Region "IApplication"

    Public Overrides Sub BrowseTables(lstTables As List(Of String))
        For Each tbl As String In lstTables
            ' Table names are inserted unquoted, so each must already be valid MapBasic table
            ' syntax.
            MiDo(String.Format("browse * from {0}", tbl))
        Next
    End Sub

    Public Sub ExportWorkspace(fileName As String)
        MiDo(String.Format("Save Workspace As {0}", HandleQuotes(fileName)))
    End Sub

    Public Function GetGlobalDisplayUnit() As String
        Return MiEval(String.Format("SessionInfo({0})", 2))
    End Function

    Public Function GetGlobalPaperUnit() As String
        Return MiEval(String.Format("SessionInfo({0})", 4))
    End Function

    ''' <summary>
    ''' Builds, for each distinct theme in a map, a MapBasic script that recreates the theme and its
    ''' legend from the exported workspace text. A window id of -1 means the front map; if that
    ''' cannot be found, the id becomes 0 and Nothing is returned.
    ''' </summary>
    Public Function GetThemeShades(Optional windowId As Integer = -1) As IEnumerable(Of MiWorkspaceParser.ThemeShade)
        If windowId = -1 Then
            windowId = CInt(FrontMapAlias())
        End If
        If windowId <= 0 Then
            Return Nothing
        End If
        Dim usedLayer As New List(Of String)
        Dim themeShades As New List(Of MiWorkspaceParser.ThemeShade)
        Dim mapper As IMapper = Map(windowId)
        Dim commandlist As String = MiWorkspaceExporter.ExportWorkspace(Me, windowId, True)
        Dim mapinfoLayers = MiWorkspaceExporter.GetMapinfoLayers(Me, windowId)
        Dim workspaceParser As New MiWorkspaceParser(commandlist, mapinfoLayers)
        For i As Integer = 0 To mapper.Layers.Count - 1
            Dim layer As ILayer = mapper.Layer(i)
            If layer.Typ = ILayer.LayerTyp.Theme Then
                Dim themeName As String = layer.Name
                ' The theme's base name is everything before the last opening parenthesis, so
                ' "Roads(1)" becomes "Roads"; a name without a parenthesis makes Remove throw.
                Dim pos = themeName.LastIndexOf("(", StringComparison.Ordinal)
                themeName = themeName.Remove(pos)
                If usedLayer.Contains(themeName) Then Continue For

                usedLayer.Add(themeName)
                For Each shade As MiWorkspaceParser.Shade In (From s As MiWorkspaceParser.Shade In workspaceParser.Shades Where s.LayerName.IsEqual(themeName, True) Select s)
                    Dim tmpShade As String = shade.Text.ToString()
                    ' Replaces the second space-separated word of the shade command with the theme
                    ' name: for "shade 3 with x", posFirstSpace is 6 and posLastSpace 7, giving
                    ' "shade " + name + " with x".
                    Dim posFirstSpace As Integer = tmpShade.IndexOf(" ", StringComparison.Ordinal) + 1
                    Dim posLastSpace As Integer = tmpShade.Remove(0, posFirstSpace).IndexOf(" ", StringComparison.Ordinal) + posFirstSpace
                    Dim themeCommand As String = tmpShade.Substring(0, posFirstSpace) & themeName & tmpShade.Remove(0, posLastSpace)
                    Dim legendCommand As String = String.Empty
                    Dim curLayerId = shade.LayerId
                    ' The legend for the same layer id is rewritten to refer to layer prev, so it
                    ' attaches to the layer the theme command just created.
                    Dim legend As MiWorkspaceParser.Legend = (From l As MiWorkspaceParser.Legend In workspaceParser.Legends Where l.LayerId = curLayerId.ToString() Select l).FirstOrDefault()
                    If legend IsNot Nothing Then
                        legendCommand = legend.Text.ToString
                        Dim legendId As String = String.Format("layer {0}", legend.LayerId)
                        legendCommand = legendCommand.Replace(legendId, "layer prev")
                    End If
                    ' Each part is separated by blank lines, and the script always ends with a
                    ' command that opens the legend window.
                    Dim command As String = String.Concat(themeCommand, Environment.NewLine, Environment.NewLine)
                    If Not String.IsNullOrEmpty(shade.StyleReplace) Then
                        command &= String.Concat(shade.StyleReplace, Environment.NewLine, Environment.NewLine)
                    End If
                    command &= String.Concat(legendCommand, Environment.NewLine, Environment.NewLine)
                    command &= "Open Window Legend"
                    Dim themeShade As New MiWorkspaceParser.ThemeShade() With {.Shade = shade, .LayerName = themeName, .Content = command}
                    themeShades.Add(themeShade)
                Next
            End If
        Next
        Return themeShades
    End Function

    Public Overloads Function StartApplication(appFileName As String, Optional showErrMsg As Boolean = True, Optional modeCurrent As Boolean = False) As Boolean
        ' With modeCurrent the application is started in current mode; the file name is quoted
        ' through HandleQuotes.
        Return MiCommonGis.Execute(String.Format("Run Application {0}{1}", HandleQuotes(appFileName), IIf(modeCurrent, " mode current", "")), showErrMsg)
    End Function

    Public Overloads Function EndApplication(appName As String, Optional showErrMsg As Boolean = True) As Boolean
        ' The .mbx extension is added when missing before the name is quoted.
        Return MiCommonGis.Execute(String.Format("Terminate Application {0}", HandleQuotes(appName.EnsureEndsWith(".mbx"))), showErrMsg)
    End Function

    Public Sub SetWorkspaceWarning(value As Boolean)
        MiDo(String.Format("Set Workspace Warning {0}", value.ToOnOff))
    End Sub

    Public Sub Print(message As String, Optional category As String = Nothing, Optional addTimeStamp As Boolean = False)
        ' The category and the optional timestamp are highlighted and placed before the message,
        ' with the timestamp first.
        Dim msgText As String = If(String.IsNullOrEmpty(category), message, String.Format("{0} {1}", category.Highlight, message))
        If addTimeStamp Then msgText = String.Format("{0} {1}", DateTime.Now.ToString("HH:mm:ss.fff").Highlight(), msgText)
        ' Embedded double quotes are doubled so the text stays one MapBasic string literal: He
        ' said "hi" becomes He said ""hi"".
        MiDo(String.Format("Print ""{0}""", msgText.Replace("""", """""")), False)
    End Sub

    Public Sub PrintDebug(message As String, Optional category As String = Nothing)
    End Sub

    Public Function GetLastException(cmd As String, ex As Exception) As Exception
        Return MiCommonGis.GetLastException(cmd, ex)
    End Function

    ''' <summary>
    ''' Every statement in this class that is run rather than evaluated ends up here or in Execute;
    ''' showMsg controls whether Common reports errors.
    ''' </summary>
    Public Function MiDo(kom As String, Optional showMsg As Boolean = True) As Boolean
        Return MiCommonGis.MiDo(kom, showMsg)
    End Function

    ''' <summary>
    ''' Expression results always come back as text, which is why callers parse numbers with the
    ''' English culture or convert through ToBool and ConvertTo.
    ''' </summary>
    Public Function MiEval(kom As String, Optional showErrMsg As Boolean = True) As String
        Return MiCommonGis.MiEval(kom, showErrMsg)
    End Function

    Friend Sub CloseQueryTab()
        MiCommonGis.CloseQueryTab()
    End Sub

    ''' <summary>
    ''' Gives direct access to the interop object, used here only to reach the loaded MapBasic
    ''' applications and their globals.
    ''' </summary>
    Private Function Mi() As MapInfoApplication
        Return MiCommonGis.GetMI
    End Function


    Public Overrides Function Execute(command As String, Optional showErrMsg As Boolean = True) As Boolean
        Return MiCommonGis.Execute(command, showErrMsg)
    End Function

    Public Overrides Function ExecuteScalar(command As String, Optional showErrMsg As Boolean = True) As String
        Return MiCommonGis.ExecuteScalar(command, showErrMsg)
    End Function

    Public Overrides Function HandleQuotes(val As String) As String
        Return MiCommonGis.HandleQuotes(val)
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return MiCommonGis.Name
        End Get
    End Property

    Public Overrides ReadOnly Property Version() As String
        Get
            Return MiCommonGis.Version
        End Get
    End Property

    Public Overrides ReadOnly Property FullVersion() As String
        Get
            Return MiCommonGis.FullVersion
        End Get
    End Property

    Public Overrides ReadOnly Property GisType() As IGis.GisType
        Get
            Return IGis.GisType.MapInfo
        End Get
    End Property

    Public Overrides Sub SetDistanceUnit(unit As String)
        MiCommonGis.SetDistanceUnit(unit)
    End Sub

    Public Sub SetTableBounds(tblName As String)
        MiCommonGis.SetTableBounds(tblName)
    End Sub

#End Region

End Class
End Namespace
