' Connects a running MapInfo Pro session to the CynoDor GIS contracts by turning each request into
' MapBasic command or expression text and sending it through one shared Common wrapper.
' Application keeps one lazily built helper of each kind (window list, current window, tables,
' current mapper) and hands itself to the nested WindowInfo, WindowsInfo, MapperInfo, LayerInfo,
' GroupLayerInfo and TablesInfo objects. Those objects keep little state of their own and mostly
' re-evaluate MapBasic functions such as WindowInfo, MapperInfo or LayerInfo on each access.
' Positions are zero-based on the .NET side and become MapBasic's one-based numbers by adding one.
' Menus and button pads are not created here: their create statements are written into globals of
' a loaded MapBasic application.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.Geometry
' (VB imports no interface: its nested types the file uses are imported by alias)
Imports IMapper = CynoDor.Contracts.Gis.IGisApplication.IMapper
Imports ITables = CynoDor.Contracts.Gis.IGisApplication.ITables
Imports IWindow = CynoDor.Contracts.Gis.IGisApplication.IWindow
Imports IWindows = CynoDor.Contracts.Gis.IGisApplication.IWindows
Imports MenuItem = CynoDor.Contracts.Gis.IGisApplication.MenuItem
Imports MenuItemTyp = CynoDor.Contracts.Gis.IGisApplication.MenuItemTyp
Imports IGroupLayer = CynoDor.Contracts.Gis.IGisApplication.IMapper.IGroupLayer
Imports IGroupLayers = CynoDor.Contracts.Gis.IGisApplication.IMapper.IGroupLayers
Imports ILayer = CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayer
Imports ILayers = CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayers
Imports CynoDor.Extensions
Imports CynoDor.Interop.MI17
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Settings

Namespace MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis
        ''' <summary>
        ''' Alias of the map window last reported or set through CurrentMapAlias. Nothing means the
        ''' getter works it out again from CurrentMap on its next read.
        ''' </summary>
        Private _currentMapAlias As String

        ' Fields and constructors as Application.2.vb / Application.vb held them (those copies stay out of the build).
        Private _cynodorApplicationName As String
        ''' <summary>
        ''' One cached instance each, built on first use by Windows, Window, Tables and Map.
        ''' Window(-1) and the CurrentMapAlias setter are the places in this class that drop a
        ''' cached helper; _windowsInfo and _tblsInfo are never replaced.
        ''' </summary>
        Private _windowsInfo As WindowsInfo
        Private _winInfo As WindowInfo
        Private _tblsInfo As TablesInfo
        Private _maperInfo As MapperInfo
        ''' <summary>
        ''' Every MiDo, MiEval, Execute and MI call made by this class and its nested classes ends
        ''' in this Common instance. Only the constructors assign it.
        ''' </summary>
        Private _MiCommonGis As Common

        ''' <summary>
        ''' Builds Common with its parameterless constructor. The helper objects are not created
        ''' here but on first use.
        ''' </summary>
        Public Sub New()
            _MiCommonGis = New Common
        End Sub

        ''' <summary>
        ''' In-process MapInfo Pro (031): every call below goes through the Common wrapper over it.
        ''' </summary>
        Public Sub New(ByVal mapInfoApplication As Global.MapInfo.Types.IMapInfoPro)
            _MiCommonGis = New Common(mapInfoApplication)
        End Sub

        Public ReadOnly Property ApplicationPath As String
            Get
                Return MiCommonGis.ApplicationPath
            End Get
        End Property

        ''' <summary>
        ''' Prefers a loaded MapBasic application named exactly CynoDorName. Otherwise it takes the
        ''' first one whose file name starts with it. The result is cached only when found, so a
        ''' miss is looked up again on the next access.
        ''' </summary>
        Private ReadOnly Property CynoDorApplicationName As String
            Get
                If _cynodorApplicationName Is Nothing Then
                    Dim mbApplications As DMBApplications = MI.MBApplications
                    Dim app As DMapBasicApplication = mbApplications.Item(CynoDorName)
                    If app IsNot Nothing Then
                        _cynodorApplicationName = CynoDorName
                    Else
                        For Each item As DMapBasicApplication In mbApplications
                            ' Compares the file name without folder and extension. The first
                            ' application whose name starts with CynoDorName wins, and that
                            ' shortened name is what gets cached.
                            Dim name = Path.GetFileNameWithoutExtension(item.FullName)
                            If name.StartsWithIC(CynoDorName) Then
                                _cynodorApplicationName = name
                                Exit For
                            End If
                        Next
                    End If
                End If
                Return _cynodorApplicationName
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the MapBasic global DisableWindowHandler of the application found
        ''' through CynoDorApplicationName. The getter gives False when the application or the
        ''' global is missing or when any call throws. In the same cases the setter does nothing,
        ''' and it writes only the texts T or F.
        ''' </summary>
        Public Overrides Property DisableWindowHandler As Boolean
            Get
                Try
                    Dim mbApplications As DMBApplications = MI.MBApplications
                    Dim app As DMapBasicApplication = mbApplications.Item(CynoDorApplicationName)
                    If app IsNot Nothing Then
                        Dim mbGlobals As DMBGlobals = app.MBGlobals
                        Dim globalItem As DMBGlobal = mbGlobals.Item("DisableWindowHandler")
                        If globalItem IsNot Nothing Then
                            Return globalItem.Value.ToBool 'nur T= true oder F= false möglich
                        End If
                    End If
                    Return False
                Catch ex As Exception
                    Return False
                End Try
            End Get
            Set(value As Boolean)
                Try
                    Dim mbApplications As DMBApplications = MI.MBApplications
                    Dim app As DMapBasicApplication = mbApplications.Item(CynoDorApplicationName)
                    If app IsNot Nothing Then
                        Dim mbGlobals As DMBGlobals = app.MBGlobals
                        Dim globalItem As DMBGlobal = mbGlobals.Item("DisableWindowHandler")
                        If globalItem IsNot Nothing Then
                            If value Then
                                globalItem.Value = "T"
                            Else
                                globalItem.Value = "F"
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property

        ''' <summary>
        ''' Built once and reused. Count evaluates NumWindows() on every read, so the cached object
        ''' does not go stale when windows open or close.
        ''' </summary>
        Public Overrides ReadOnly Property Windows As IWindows
            Get
                If _windowsInfo Is Nothing Then
                    _windowsInfo = New WindowsInfo(Me)
                End If
                Return _windowsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property RunningApplications As List(Of String)
            Get
                Return MiCommonGis.RunningApplications
            End Get
        End Property

        ''' <summary>
        ''' Returns the id of the first map window, in window-list order, whose ShowCloseButton
        ''' reads False. Returns Nothing when no window qualifies.
        ''' </summary>
        Public Overrides ReadOnly Property ProjektWindowId As String

            Get
                ' Clears the cached WindowInfo so that Window(0) below is rebuilt from the current
                ' window list and does not reuse an instance left over from an earlier call with
                ' the same index.
                Call Window(-1)
                For i = 0 To Windows.Count - 1
                    ' Window(i) is called up to three times per pass and the cache in Window
                    ' returns the same instance each time. Id is cached inside it, but Typ and
                    ' ShowCloseButton each evaluate MapBasic again.
                    If Window(i).Typ = IWindow.WindowTyp.Kartenfenster AndAlso Window(i).ShowCloseButton = False Then
                        'kartenfenster ohne sys -menu bzw close knopf
                        Return Window(i).Id
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reports whatever Common recorded for its last command; this class keeps no error state
        ''' itself.
        ''' </summary>
        Public ReadOnly Property LastErrorCode As Integer
            Get
                Return MiCommonGis.LastErrorCode
            End Get
        End Property

        Public ReadOnly Property LastErrorMessage As String
            Get
                Return MiCommonGis.LastErrorMessage
            End Get
        End Property

        Public Overrides ReadOnly Property Tables As ITables
            Get
                If _tblsInfo Is Nothing Then
                    _tblsInfo = New TablesInfo(Me)
                End If
                Return _tblsInfo
            End Get
        End Property

        ''' <summary>
        ''' Returns a WindowInfo for a zero-based list index, or for a window id when the number is
        ''' 100 or more (see the WindowInfo constructor). The single cached instance is reused while
        ''' its Num matches. Passing -1 clears the cache and returns Nothing, which callers use to
        ''' force fresh lookups.
        ''' </summary>
        Public Overrides Function Window(winNum As Integer) As IWindow

            If winNum = -1 Then
                _winInfo = Nothing
            Else
                ' For an instance built from an id, Num is resolved through GetWinNum. Asking for
                ' the same window by its list index later therefore also hits the cache.
                If _winInfo Is Nothing OrElse _winInfo.Num <> winNum Then
                    _winInfo = New WindowInfo(winNum, Me)
                End If
            End If
            Return _winInfo
        End Function

        Public Overrides Function Map(id As Integer) As IMapper
            ' _id, not Id: a mapper cached by name has id 0 and its Id throws.
            If _maperInfo Is Nothing OrElse _maperInfo._id <> id Then
                ' Each mismatch replaces the one cached mapper. Switching back and forth between
                ' two ids rebuilds a MapperInfo, with empty Layers, Enhanced and Title caches, on
                ' every switch.
                _maperInfo = New MapperInfo(Me, id)
            End If
            Return _maperInfo
        End Function

        Public Overrides Function Map(mapperName As String) As IMapper
            ' Compares by Name, which for an id-built mapper evaluates the window title. A mapper
            ' built here from a name has id 0, so its members that go through Id throw
            ' NotImplementedException.
            If _maperInfo Is Nothing OrElse _maperInfo.Name <> mapperName Then
                _maperInfo = New MapperInfo(Me, mapperName)
            End If
            Return _maperInfo
        End Function

        ''' <summary>
        ''' Builds a mapper only when none is cached, from the id text given by FrontMapAlias. Once
        ''' a mapper is cached it is returned as it is, even if another map window has since come to
        ''' the front.
        ''' </summary>
        Public Overrides Function CurrentMap() As IMapper
            If _maperInfo Is Nothing Then
                Dim mapAliasId As Integer = 0
                ' A Nothing or non-numeric alias leaves mapAliasId at 0. No mapper is built then,
                ' and the method returns Nothing.
                Int32.TryParse(FrontMapAlias(), mapAliasId)
                If mapAliasId > 0 Then
                    Map(mapAliasId)
                End If
            End If
            Return _maperInfo
        End Function

        Public Overrides Property CurrentMapAlias As String
            Get
                ' Stays Nothing when no map window exists, since CurrentMap then returns Nothing.
                If _currentMapAlias Is Nothing AndAlso CurrentMap() IsNot Nothing Then
                    _currentMapAlias = CurrentMap.Id.ToString
                End If

                Return _currentMapAlias
            End Get
            Set(value As String)
                ' A non-empty value must be an integer window id. Setting "12" builds the mapper
                ' for window 12; non-numeric text makes Integer.Parse throw after _currentMapAlias
                ' has already taken the new text. Setting "" or Nothing clears both the alias and
                ' the cached mapper, so CurrentMap searches for a front map window again.
                If _currentMapAlias <> value Then
                    _currentMapAlias = value
                    If Not String.IsNullOrEmpty(value) Then
                        Map(Integer.Parse(value))
                    End If
                End If
                If String.IsNullOrEmpty(value) Then
                    _maperInfo = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Prefers the front window when it is a map window. Otherwise it returns the id of the
        ''' first window, in list order, whose Typ is Kartenfenster, or Nothing. Unlike
        ''' GetMapperWindowId, the fallback goes through WindowInfo.Typ, which throws
        ''' NotImplementedException for a type code missing from its table.
        ''' </summary>
        Public Overrides Function FrontMapAlias() As String
            Dim mapperId As String = Nothing
            If FrontWindowIsMap(mapperId) Then
                Return mapperId
            End If

            Dim windowsCount = Windows.Count
            If windowsCount > 0 Then
                ' Resets the window cache so each Window(i) below is built fresh from the current
                ' list.
                Call Window(-1)
                For i = 0 To windowsCount - 1
                    Dim win = Window(i)
                    If win.Typ = IWindow.WindowTyp.Kartenfenster Then
                        Return win.Id
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Zooms a map window to the current MapBasic selection. The selection is added as a
        ''' temporary layer, the map zooms to that layer's extent, the layer is taken away again,
        ''' and the zoom is then raised to at least minZoom. Returns True or throws; InfoException
        ''' signals an empty or non-mappable selection.
        ''' </summary>
        Public Overrides Function ShowSelection(mapId As String, minZoom As Double) As Boolean
            ' Lower zoom bounds that apply only when the caller passes minZoom below
            ' MIN_TAB_SCALE; the branch near the end shows how they combine.
            Const MIN_TAB_SCALE_UNTIL_20 As Double = 60
            Const MIN_TAB_SCALE_UNTIL_490 As Double = 20
            Const MIN_TAB_SCALE As Double = 1
            Dim scale As String = "0"
            ' The same temp path and the alias tmpShowSelection are used on every call, so each
            ' call with a cosmetic selection writes to the same file.
            Dim tempSelectionTabDataName As String = Path.Combine(Globals.Info.TempPath, "tmpShowSelection.TAB")
            ' Optional window clause: mapId 7 gives "Window 7", and an empty mapId gives an empty
            ' clause, so the map commands below are then sent without a window.
            Dim mId As String = If(mapId.IsNotEmpty, $"Window {mapId}", "")
            Try
                ' The code takes SelectionInfo attribute 1 as the source table name and attribute
                ' 3 as the record count. The count text is converted implicitly to Integer, so
                ' non-numeric text throws here.
                Dim tabName = MiEval($"SelectionInfo({1})")
                Dim numRecs As Integer = MiEval($"SelectionInfo({3})")

                If numRecs < 1 Then
                    Throw New InfoException("Keine Auswahl gefunden!")
                End If

                ' TableInfo attribute 5 is read as a true/false flag. A false value aborts before
                ' redraw is switched off, but the Finally block still runs.
                Dim tabInfo = $"TableInfo({tabName}, {5})"
                Dim isMapable = MiEval(tabInfo).ToBool
                If Not isMapable Then
                    Throw New InfoException("Die Auswahl ist nicht kartierbar!")
                End If

                ' Redraw stays off while the temporary layer is added and removed. The Finally
                ' block turns it back on whichever way the method is left, including the
                ' InfoException paths above.
                MiDo($"set map {mId} redraw off")
                Dim isTemporaryTable = False
                'opjektauswahl zoom falsch berechnet
                If (LCase(Left(tabName, 8)) = "cosmetic") Then
                    MiDo($"Close Table {"tmpShowSelection"}")
                    isTemporaryTable = True
                    Dim cmd = $"Commit Table {"Selection"} As {HandleQuotes(tempSelectionTabDataName)} "
                    cmd += $"Open Table {HandleQuotes(tempSelectionTabDataName)} As {"tmpShowSelection"} "
                    cmd += $"Select * from {"tmpShowSelection"} "
                    MiDo(cmd)
                End If

                ' Adds the selection as layer 1 and zooms to its whole extent in one command.
                ' Afterwards the reopened temp table is closed, or layer 1 is removed directly.
                MiDo($"Add Map {mId} Layer selection Set Map Zoom Entire Layer 1")
                If isTemporaryTable Then
                    MiDo($"Close Table {"tmpShowSelection"}")
                Else
                    MiDo($"remove map {mId} layer 1")
                End If

                ' From here a concrete window id is needed, so an empty mapId falls back to the
                ' front or first map window. mId was built earlier and is not changed, so the
                ' Finally block still uses the same window clause as the commands above.
                If String.IsNullOrEmpty(mapId) Then
                    mapId = GetMapperWindowId()
                End If
                If Not String.IsNullOrEmpty(mapId) AndAlso mapId <> "0" Then
                    ' Window(mapId) converts the id text to Integer. Ids of 100 or more are
                    ' handled by WindowInfo as window ids, not as list positions.
                    If Window(mapId).Typ = IWindow.WindowTyp.Kartenfenster Then
                        ' Distance units are set to metres before the value is read, so it matches
                        ' the Units "m" clause used when zooming below.
                        MiDo($"Set Distance Units {HandleQuotes("m")} ")
                        ' Reads MapperInfo attribute 1, the same attribute the mapper's Zoom
                        ' property reads, as English-formatted text. When no map window is found
                        ' the text stays "0", which skips the minimum-zoom step.
                        scale = MI.Eval($"MapperInfo({mapId}, {1})")

                        MiDo($"Set Window {mapId} FRONT", False)
                    End If
                End If

                'objektauswahl zoom
                If numRecs = 1 AndAlso MiEval("selection.obj", False) = "Point" Then
                    scale = "1"
                End If

                ' Parsed with Globals.CultureInfoEn, as every MapBasic number in this file is.
                Dim actScale As Double = Double.Parse(scale, Globals.CultureInfoEn)
                If actScale > 0 Then
                    ' Only a caller value below 1 triggers the derived minimum. Examples: zoom 10
                    ' gives minimum 60, so the map is set to 60; zoom 120 gives 20 * sqrt(100) +
                    ' 60 = 260; zoom 500 gives minimum 1 and nothing changes. At zoom 20 both
                    ' formulas give 60, so the minimum has no jump there. The one-argument
                    ' overload passes exactly 1, so it re-zooms only when the current zoom is
                    ' below 1.
                    If minZoom < MIN_TAB_SCALE Then
                        If actScale < 20 Then
                            minZoom = MIN_TAB_SCALE_UNTIL_20
                        ElseIf actScale < 490 Then
                            minZoom = MIN_TAB_SCALE_UNTIL_490 * Math.Pow(actScale - 20, 0.5) + 60
                        Else
                            minZoom = MIN_TAB_SCALE
                        End If
                    End If
                    If actScale < minZoom Then
                        ' minZoom is formatted with the current culture and then has commas turned
                        ' into dots, so a comma-decimal locale still produces a dot-separated
                        ' number in the command.
                        MI.Do($"Set Map {mId} Zoom {minZoom.ToString.Replace(",", ".")} Units {HandleQuotes("m")}")
                    End If
                End If
                Return True
            Finally
                ' Both cleanup calls pass showMsg False. Redraw is restored and the query table
                ' closed even when the selection was empty or not mappable.
                MiDo($"Set Map {mId} Redraw ON", False)

                CloseQueryTab()
            End Try
        End Function

        Public Overrides Function ShowSelection(mapId As String) As Boolean
            ' Passes minZoom 1, which is not below MIN_TAB_SCALE, so the derived minimum of the
            ' main overload never applies here.
            Return ShowSelection(mapId, 1)
        End Function

        Public Overrides Sub ShowMinus()
            ' Doubles the zoom value of the front or first map window and redraws it, all in one
            ' command. The arithmetic is done inside MapBasic, so no number formatting happens on
            ' the .NET side. Does nothing when there is no map window.
            Dim mapperId = GetMapperWindowId()
            If mapperId.IsNull Then
                Return
            End If
            MiDo($"set map window {mapperId} zoom (mapperinfo({mapperId}, 1) * 2) Update window {mapperId}")
        End Sub

        Public Overrides Sub ShowPlus()
            ' Same as ShowMinus but halves the zoom value of the front or first map window.
            Dim mapperId = GetMapperWindowId()
            If mapperId.IsNull Then
                Return
            End If
            MiDo($"set map window {mapperId} zoom (mapperinfo({mapperId}, 1) / 2) Update window {mapperId}")
        End Sub

        ''' <summary>
        ''' Turns the sub-items of the first menuList entry into one create menu statement named
        ''' rootMenu, after first trying to build the button pad. The statement goes into the
        ''' MenuString global of the loaded MapBasic application called rootMenu. Nothing is
        ''' executed here. A non-Nothing menuList needs at least one entry. If the application or
        ''' the global is missing, the text is dropped but True is still returned.
        ''' </summary>
        Public Overrides Function InitMenu(rootMenu As String, menuList As List(Of MenuItem)) As Boolean
            If menuList Is Nothing Then
                Return True
            End If

            Dim sb = New StringBuilder
            sb.AppendFormat("create menu ""{0}"" as ", rootMenu)
            AddSubMenuItems(menuList(0).SubItems, sb)
            ' Removes the comma that AddSubMenuItems leaves after the last entry. This runs
            ' outside the Try, so a statement without any comma (no entries) makes Remove throw
            ' for index -1.
            sb.Remove(sb.ToString.LastIndexOf(","), 1)
            ' Button-pad errors are swallowed so the menu text is still stored.
            Try
                InitToolStrip(rootMenu, menuList)
            Catch ex As Exception
            End Try

            Try
                Dim mbApplications As DMBApplications = MI.MBApplications
                Dim app As DMapBasicApplication = mbApplications.Item(rootMenu)
                If app IsNot Nothing Then
                    Dim mbGlobals As DMBGlobals = app.MBGlobals
                    Dim globalItem As DMBGlobal = mbGlobals.Item("MenuString")
                    If globalItem IsNot Nothing Then
                        globalItem.Value = sb.ToString
                    End If
                End If
                Return True
            Catch ex As Exception
                ' After logging, the function ends without Return, so it yields False.
                Globals.Info.Protocol.Write(ex)
            End Try
        End Function

        ''' <summary>
        ''' Appends one entry per sub-item to sb, each ending in a comma. An item with SubItems gets
        ''' its own create menu statement, built by recursion and inserted at the start of sb, so a
        ''' submenu is always defined before the statement that uses it. Example: root R with item A
        ''' holding Dialog item x with id 5 gives create menu "A" as "x" id 5 Calling RunDevMenu
        ''' create menu "R" as "A" as "A", and InitMenu then removes the last comma.
        ''' </summary>
        Private Sub AddSubMenuItems(subItems As List(Of MenuItem), ByRef sb As StringBuilder)
            If subItems Is Nothing OrElse subItems.Count = 0 Then
                Return
            End If

            For Each subItem In subItems
                ' A SubItems list that is empty but not Nothing also takes this submenu path.
                If subItem.SubItems IsNot Nothing Then
                    Dim sbSub = New StringBuilder()
                    sbSub.AppendFormat("create menu ""{0}"" as ", subItem.Name)
                    AddSubMenuItems(subItem.SubItems, sbSub)
                    sbSub.Remove(sbSub.ToString.LastIndexOf(","), 1)
                    sb.AppendFormat("""{0}"" as ""{0}"",", subItem.Name)
                    'über-dir-meldung wegen: aufruf modul in calling
                    sb.Insert(0, $"{sbSub.ToString} ")
                Else
                    ' Separator items (Linie) get neither name nor id, because GetMenuItemCall
                    ' supplies their whole text. An Id of 0 means no id clause is written.
                    If subItem.Typ <> MenuItemTyp.Linie Then
                        sb.AppendFormat("""{0}"" ", subItem.Name)
                        If subItem.Id <> 0 Then
                            sb.AppendFormat("id {0} ", subItem.Id)
                        End If
                    End If

                    sb.Append($"{GetMenuItemCall(subItem)},")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Maps the item type to the end of its menu entry: a Calling clause naming a MapBasic
        ''' handler, the quoted (- text for a separator line, or an empty string for any other type,
        ''' which leaves that entry without a handler.
        ''' </summary>
        Private Function GetMenuItemCall(item As MenuItem) As String
            Dim result = ""
            Select Case item.Typ
                Case MenuItemTyp.Dialog, MenuItemTyp.Modul
                    result = "Calling RunDevMenu"
                Case MenuItemTyp.Makro

                    result = "Calling RunDevMakro"
                Case MenuItemTyp.StaticLabelSelection
                    result = "Calling StaticLabelSelection"
                Case MenuItemTyp.StaticLabelWindow
                    result = "Calling StaticLabelWindow"
                Case MenuItemTyp.StaticLabelSettings
                    result = "Calling StaticLabelSettings"
                Case MenuItemTyp.Linie
                    result = """(-"""
            End Select
            Return result
        End Function

        Public Overrides Sub RunMenuCommand(cmdId As Integer)
            ' Id 0 is ignored. Any other id is passed to Common.Execute as a Run Menu Command
            ' statement.
            If cmdId <> 0 Then
                MiCommonGis.Execute($"Run menu command id {cmdId}")
            End If
        End Sub

        ''' <summary>
        ''' Builds a create buttonpad statement named padName from the sub-items of the first
        ''' menuList entry and stores it in the BtnString global of the MapBasic application with
        ''' that name. Buttons are separated by spaces, so no trailing comma has to be removed. An
        ''' exception ends the function without Return, so it yields False, which InitMenu ignores.
        ''' </summary>
        Private Function InitToolStrip(padName As String, menuList As List(Of MenuItem)) As Boolean
            If menuList Is Nothing Then
                Return True
            End If

            Dim sb = New StringBuilder
            sb.AppendFormat("create buttonpad ""{0}"" as ", padName)
            For Each item In menuList(0).SubItems
                AddToolButton(item, sb)
            Next

            Try
                Dim mbApplications As DMBApplications = MI.MBApplications
                Dim app As DMapBasicApplication = mbApplications.Item(padName)
                If app IsNot Nothing Then
                    Dim mbGlobals As DMBGlobals = app.MBGlobals
                    Dim globalItem As DMBGlobal = mbGlobals.Item("BtnString")
                    If globalItem IsNot Nothing Then
                        globalItem.Value = sb.ToString
                    End If
                End If
                Return True
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Writes a pushbutton only for an item with a positive IconId and a non-empty IconDll.
        ''' Other items write nothing themselves, but their sub-items are still walked, so nested
        ''' menu items become buttons on one flat pad. Example: Id 12, IconId 3, IconDll icons.dll
        ''' and ToolTip Open give pushbutton ID 12 icon 3 File "icons.dll" helpmsg "Open\nOpen"
        ''' calling RunDevBtnPad.
        ''' </summary>
        Private Sub AddToolButton(item As MenuItem, ByRef sb As StringBuilder)
            If item.IconId > 0 AndAlso Not item.IconDll = "" Then
                sb.Append("pushbutton ")
                If item.Id > 0 Then
                    sb.AppendFormat("ID {0} ", item.Id)
                End If
                sb.AppendFormat("icon {0} File ""{1}"" ", item.IconId, item.IconDll)
                ' VB strings have no escape sequences, so \n is passed on as two literal
                ' characters, with the tooltip text on both sides of it.
                If Not item.ToolTip = "" Then sb.AppendFormat("helpmsg ""{0}\n{0}"" ", item.ToolTip)
                sb.Append("calling RunDevBtnPad ")
            End If

            If item.SubItems IsNot Nothing AndAlso item.SubItems.Count > 0 Then
                For Each subItem In item.SubItems
                    AddToolButton(subItem, sb)
                Next
            End If
        End Sub

        Public Function WindowHandle() As IntPtr
            ' The SystemInfo(9) text is parsed as a 32-bit Integer, so non-numeric text makes
            ' Integer.Parse throw.
            Dim result = MiEval("SystemInfo(9)")
            Dim hWnd As IntPtr = New IntPtr(Integer.Parse(result))
            Return hWnd
        End Function

        ''' <summary>
        ''' Returns the front window's id when it is a map window. Otherwise it returns the first id
        ''' from WindowID(1..n) whose WindowInfo attribute 3 equals "1", the code that
        ''' WindowInfo.Typ maps to Kartenfenster, or else Nothing. It reads the raw attribute, so
        ''' unknown window types never throw here.
        ''' </summary>
        Public Function GetMapperWindowId() As String
            Dim mapperWinId As String = Nothing
            Dim front As Boolean = FrontWindowIsMap(mapperWinId)
            If front Then
                Return mapperWinId
            End If

            Dim res As String
            Dim numw = Windows.Count
            For i = 1 To numw
                mapperWinId = MiEval($"WindowID({i})")
                res = MiEval($"windowinfo({mapperWinId}, {3})")
                If res = "1" Then
                    Return mapperWinId
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Turns a window id back into a zero-based list position by comparing WindowID(i) for i =
        ''' 1..n; an id found at WindowID(3) gives 2. A missing id also gives 0, the same as the
        ''' first window, so callers cannot tell the two apart.
        ''' </summary>
        Public Function GetWinNum(winId As String) As Integer
            Dim win As String
            Dim numw = Windows.Count
            For i = 1 To numw
                win = MiEval($"WindowID({i})")
                If win = winId Then
                    Return i - 1
                End If
            Next
            Return 0
        End Function

        Private Function FrontWindowIsMap(ByRef mapperId As String) As Boolean
            ' mapperId is reset first, so a False result always leaves it Nothing. The front
            ' window must exist, which the code reads as any id other than "0", and its WindowInfo
            ' attribute 3 must be "1".
            mapperId = Nothing
            Dim frontWindowId = MiEval("FrontWindow()")
            If frontWindowId <> "0" Then
                If MiEval($"windowinfo(FrontWindow(), {3})") = "1" Then
                    mapperId = frontWindowId
                    Return True
                End If
            End If
            Return False
        End Function

        Public Overrides Sub BrowseTables(lstTables As List(Of String))
            For Each tblName In lstTables
                ' Opens one browser per table. Names are inserted unquoted, so each must be a
                ' plain MapBasic table alias.
                MiDo("browse * from " & tblName)
            Next
        End Sub

        Public Function ExportWorkspace(fName As String, windowId As Integer) As Boolean
            ' Saves a workspace holding only window windowId and also names it as the default
            ' window. Returns True once MI.Do returns.
            MI.Do($"Save MWS Window ({windowId}) DEFAULT {windowId} AS {HandleQuotes(fName)}")
            Return True
        End Function

        Public Sub ExportWorkspace(fName As String)
            MI.Do($"Save Workspace As {HandleQuotes(fName)}")
        End Sub

#Region "Infos von Applikation"

        Public Function GetGlobalDisplayUnit() As String
            ' Both unit getters return the SessionInfo text as MapBasic gives it, with no
            ' conversion.
            Return MI.Eval($"SessionInfo({2})")
        End Function

        Public Function GetGlobalPaperUnit() As String
            Return MI.Eval($"SessionInfo({4})")
        End Function

#End Region

        Public Function GetLastException(cmd As String, ex As Exception) As Exception
            ' The wrappers from here down pass straight through to Common: MiDo runs a command,
            ' and MiEval evaluates an expression and returns its text. The overloads with a
            ' Boolean only forward the message flag.
            Return MiCommonGis.GetLastException(cmd, ex)
        End Function

        Public Function MiDo(kom As String) As Boolean
            Return MiCommonGis.MiDo(kom)
        End Function

        Public Function MiDo(kom As String, showMsg As Boolean) As Boolean
            Return MiCommonGis.MiDo(kom, showMsg)
        End Function

        Public Function MiEval(kom As String) As String
            Return MiCommonGis.MiEval(kom)
        End Function

        Public Function MiEval(kom As String, showErrMsg As Boolean) As String
            Return MiCommonGis.MiEval(kom, showErrMsg)
        End Function

        Public Sub CloseQueryTab()
            MiCommonGis.CloseQueryTab()
        End Sub

        Private Function MI() As MapInfoApplication
            ' Direct access to the MapInfo application object held by Common. It is used where
            ' code calls Do or Eval itself instead of going through MiDo or MiEval.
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

        Public Overrides ReadOnly Property Name As String
            Get
                Return MiCommonGis.Name
            End Get
        End Property

        Public Overrides ReadOnly Property Version As String
            Get
                Return MiCommonGis.Version
            End Get
        End Property

        Public Overrides ReadOnly Property FullVersion As String
            Get
                Return MiCommonGis.FullVersion
            End Get
        End Property

        Public Overrides ReadOnly Property GisType As IGis.GisType
            Get
                Return IGis.GisType.MapInfo
            End Get
        End Property

        Private ReadOnly Property MiCommonGis As Common
            Get
                Return _MiCommonGis
            End Get
        End Property

        Public Overrides Sub SetDistanceUnit(unit As String)
            Call MiCommonGis.SetDistanceUnit("m")
        End Sub

        Public Sub SetTableBounds(tblName As String)
            MiCommonGis.SetTableBounds(tblName)
        End Sub

        Private Class WindowInfo
            Inherits BaseWindowInfo
            ''' <summary>
            ''' A window is known by its id text (_winId) and its zero-based list position (_winNum,
            ''' -1 while unknown). Either one may be filled later from the other: Id falls back to
            ''' the front or first map window, and Num to GetWinNum.
            ''' </summary>
            Private _winId As String
            Private _winNum As Integer

            Private ReadOnly Property MiAppGis As Application

            ''' <summary>
            ''' Aktuell geladenenes Window.
            ''' </summary>
            Public Sub New(gisApp As Application)
                MiAppGis = gisApp
                ' No id yet, so Id later binds to whichever map window is front or first at its
                ' first read.
                _winNum = -1
            End Sub

            ''' <summary>
            ''' Window mit Index winNum laden.
            ''' </summary>
            ''' <param name="winNum"></param>
            Public Sub New(winNum As Integer, gisApp As Application)
                _winNum = winNum
                MiAppGis = gisApp
                ' Values below 100 are list positions, so winNum 2 evaluates WindowInfo(3, 13) to
                ' obtain the id. Larger values are taken as the window id itself, and the position
                ' stays unknown until Num is read.
                If winNum < 100 Then
                    ' Num returns _winNum here because it was just set, so no lookup runs inside
                    ' the constructor.
                    Dim kom As String = $"WindowInfo({Num + 1}, {13})"
                    _winId = MiAppGis.MiEval(kom, False).ToString()
                Else
                    _winId = winNum
                    _winNum = -1
                End If
            End Sub

            Public Overrides ReadOnly Property Width As Integer
                Get
                    Dim kom As String = $"WindowInfo({Id}, {4})"
                    ' Val gives 0 for text that does not start with a number, so Width and Height
                    ' return 0 instead of throwing.
                    Return Val(MiAppGis.MiEval(kom, False))
                End Get
            End Property

            Public Overrides ReadOnly Property Height As Integer
                Get
                    Dim kom As String = $"WindowInfo({Id}, {5})"
                    Return Val(MiAppGis.MiEval(kom, False))
                End Get
            End Property

            Public Overrides ReadOnly Property Id As String
                Get
                    ' Resolved once and then cached. Throws WarningException when the instance has
                    ' no id and no map window exists.
                    If _winId Is Nothing Then
                        _winId = MiAppGis.GetMapperWindowId
                    End If
                    If _winId Is Nothing Then
                        Throw New CynoDor.Shared.Error.WarningException(CynoDor.Resources.Resources.WRN_0109)
                    End If
                    Return _winId
                End Get
            End Property

            Public Overrides Property Name As String
                Get
                    Dim kom As String = $"WindowInfo({Id}, {1})"
                    Return MiAppGis.MiEval(kom, False)
                End Get
                Set
                    ' An empty value sends the keyword default instead of a quoted title.
                    ' SaveCloneWindow relies on this to find out whether the window had a default
                    ' title.
                    MiAppGis.MiDo($"Set Window {Id} Title {If(value.IsNotEmpty, MiAppGis.HandleQuotes(value), "default")}")
                End Set
            End Property

            Public Overrides ReadOnly Property Table As String
                Get
                    Dim kom As String = $"WindowInfo({Id}, {10})"
                    Return MiAppGis.MiEval(kom, False)
                End Get
            End Property

            Public Overrides ReadOnly Property Num As Integer
                Get
                    ' For id-built instances the position is computed once by scanning WindowID.
                    ' GetWinNum's not-found result of 0 is cached as well.
                    If _winNum = -1 Then
                        Dim gis = Id
                        _winNum = MiAppGis.GetWinNum(gis)
                    End If
                    Return _winNum
                End Get
            End Property

            Public Overrides ReadOnly Property Typ As IWindow.WindowTyp
                Get
                    ' Maps WindowInfo attribute 3 onto WindowTyp. Several codes (27, 35, 1009 and
                    ' 1010) all become Kartenlayoutfenster. Any code not listed throws
                    ' NotImplementedException with the code highlighted.
                    Dim kom As String = $"WindowInfo({Id}, {3})"
                    Dim resMiInfo As Integer = MiAppGis.MiEval(kom, False).ConvertTo(Of Integer)(0)
                    Select Case resMiInfo
                        Case 1
                            Return IWindow.WindowTyp.Kartenfenster
                        Case 2
                            Return IWindow.WindowTyp.Browserfenster
                        Case 3
                            Return IWindow.WindowTyp.Grafikfenster
                        Case 4
                            Return IWindow.WindowTyp.Ausdruckfenster
                        Case 19
                            Return IWindow.WindowTyp.Statistikfenster
                        Case 25
                            Return IWindow.WindowTyp.Legendefenster
                        Case 27
                            Return IWindow.WindowTyp.Kartenlayoutfenster
                        Case 28
                            Return IWindow.WindowTyp.Diagrammfenster
                        Case 35
                            Return IWindow.WindowTyp.Kartenlayoutfenster 'grid
                        Case 36
                            Return IWindow.WindowTyp.Vektorkartenfenster
                        Case 1001
                            Return IWindow.WindowTyp.BitmapKartenfenster
                        Case 1002
                            Return IWindow.WindowTyp.WMS_Layer
                        Case 1003
                            Return IWindow.WindowTyp.GML_Layer
                        Case 1007
                            Return IWindow.WindowTyp.Datenbank_Layer
                        Case 1008
                            Return IWindow.WindowTyp.UrlBasicMap
                        Case 1009
                            Return IWindow.WindowTyp.Kartenlayoutfenster
                        Case 1010
                            Return IWindow.WindowTyp.Kartenlayoutfenster 'image
                        Case 1011
                            Return IWindow.WindowTyp.WFS_Layer
                        Case Else
                            Throw New NotImplementedException($"WinTyp {resMiInfo.ToString.Highlight()} nicht implementiert.")
                    End Select
                End Get
            End Property

            ''' <summary>
            ''' INFO: nur gültig für Browserfenster.
            ''' </summary>
            Public Overrides Property ShowCloseButton As Boolean
                Get
                    Return MiAppGis.MiEval($"WindowInfo({Id}, {16})").ToBool
                End Get
                Set(value As Boolean)
                    MiAppGis.MiDo($"Set Window {Id} SysMenuClose {If(value, "On", "Off")}")
                End Set
            End Property

            Public Overrides Sub SaveAs(fileName As String, pWidth As Integer, pHeight As Integer, pTyp As IWindow.PicType)
                ' The file name goes inside double quotes as it is, and the picture type is the
                ' enum member's text. The width and height clause, in points, is added only when
                ' both are positive.
                Dim kom As String = $"Save Window {Id} As ""{fileName}"" Type(""{pTyp}"")"
                If pWidth > 0 AndAlso pHeight > 0 Then
                    kom += $" Width {pWidth} pt Height {pHeight} pt"
                End If
                MiAppGis.MI().Do(kom)
            End Sub

            Public Overrides Sub Close()
                MiAppGis.MiDo($"Close Window {Id}")
            End Sub

            ''' <summary>
            ''' Setzt das Fenster in den Vordergrund
            ''' </summary>
            Public Overrides Sub SetAsFrontWindow()
                MiAppGis.MiDo($"Set Window {Id} Front")
            End Sub

            ''' <summary>
            ''' Klont das CynoDor Kartenfenster und speichert es als Workspace.
            ''' WICHTIG: CynoDor Kartenfenster muss als Front Window aktiviert sein.
            ''' </summary>
            Public Overrides Sub SaveCloneWindow(fileName As String)
                ' Detects a default title. Name = "" sets the title to default; if reading it back
                ' equals the old title, the window already had the default. winName then becomes
                ' "", so the restore below sets default again instead of fixing the generated text
                ' as the title.
                Dim winName = Name
                Name = ""
                If winName = Name Then
                    winName = ""
                End If 'kein vorgabestring --> default aus oberfläche

                ' A fixed marker title identifies this window's block inside the saved workspace
                ' file.
                Name = "CynoDorCloneWindow"
                Dim kom As String = $"Save Workspace As {MiAppGis.HandleQuotes(fileName)}"
                MiAppGis.MiDo(kom)

                ' The original title is restored right after saving, so Name inside the loop below
                ' is the window's real title again.
                Name = winName
                Dim sb As New StringBuilder
                ' Rewrites the file in place, reading and writing with code page 1252. Each MAP
                ' FROM line starts the kept text over, so the last one wins. Lines are kept up to
                ' the marker title line, which is replaced by one setting the real title, and
                ' everything after it is dropped. If no MAP FROM line occurs, the kept text starts
                ' at the first line of the file.
                Using reader As New StreamReader(fileName, Encoding.GetEncoding(1252))
                    Dim line = reader.ReadLine
                    Do While line IsNot Nothing
                        'ab dieser zeile geht es
                        If line.Trim.StartsWithIC("MAP FROM ") Then
                            sb = New StringBuilder
                            sb.AppendLine(line)
                        Else
                            'end
                            Dim compareLine = $"Set Window FrontWindow() Title {MiAppGis.HandleQuotes("CynoDorCloneWindow".ToUpper())}"
                            If line.Trim.IsEqual(compareLine, True) Then
                                sb.AppendLine($"Set Window FrontWindow() Title {MiAppGis.HandleQuotes(Name)}")
                                Exit Do
                            Else
                                sb.AppendLine(line)
                            End If
                        End If
                        line = reader.ReadLine
                    Loop
                End Using
                File.WriteAllText(fileName, sb.ToString, Encoding.GetEncoding(1252))
            End Sub
        End Class

        ''' <summary>
        ''' fensterinfo. ruft direkt die mapbasics eval methode auf.
        ''' </summary>
        Private Class WindowsInfo
            Inherits BaseWindowsInfo

            Private ReadOnly Property MIAppGis As Application

            Public Sub New(gisApp As Application)
                MIAppGis = gisApp
            End Sub

            <Obsolete>
            Public Overrides ReadOnly Property FrontMapWindowId As Integer
                Get
                    Throw New NotImplementedException("FrontMapWindowID")
                End Get
            End Property

            <Obsolete>
            Public Overrides ReadOnly Property FrontMapWindowName As String
                Get
                    Throw New NotImplementedException("FrontMapWindowName")
                End Get
            End Property

            Public Overrides ReadOnly Property Count As Integer
                Get
                    ' The NumWindows() text is converted to Integer implicitly by the return.
                    Return MIAppGis.MiEval("NumWindows()", False)
                End Get
            End Property

            Public Overrides Sub SetMapCenter(x As String, y As String, zoom As Integer, unit As String)
                ' Sent without a window clause. x and y are inserted as given, so they must
                ' already use a dot as decimal separator.
                MIAppGis.MiDo($"Set Map Center({x}, {y}) Zoom {zoom} Units {MIAppGis.HandleQuotes(unit)}")
            End Sub
        End Class

        ''' <summary>
        ''' kartenfensterinfo. ruft direkt die mapbasics eval methode auf.
        ''' </summary>
        Partial Public Class MapperInfo
            Inherits BaseMapperInfo
            ''' <summary>
            ''' _enhanced is valid only once _enhancedSet is True. The other fields cache one layer,
            ''' one group layer and the two collections, and _title remembers only what was set
            ''' through Title.
            ''' </summary>
            Private _enhanced As Boolean
            Private _enhancedSet As Boolean
            Private _groupLayer As GroupLayerInfo
            Private _groupLayers As IGroupLayers
            Private _layer As LayerInfo
            Private _layers As ILayers
            Private _title As String

            ' Label enums as 031 (LayerInfo.vb) holds them.
            Private Enum LableLineTypes As Byte
                [Simple] = 0
                Fancy = 1
                [ASIS] = 2
            End Enum
            Private Enum LableLinePositions As Byte
                AboveLeft = 0
                AboveCenter = 1
                AboveRight = 2
                CenteredLeft = 3
                [Centered] = 4
                CenteredRight = 5
                BelowLeft = 6
                BelowCenter = 7
                BelowRight = 8
            End Enum

            ''' <summary>
            ''' LabelVisibility and LabelOrientations are only compared and never printed; their
            ''' numbers must match what LayerInfo attributes 25 and 38 return.
            ''' </summary>
            Private Enum LabelVisibility As Byte
                VisibilityOff = 0
                VisibilityOn = 1
                VisibilityZoom = 2
            End Enum

            Private Enum LabelOrientations As Byte
                Curved = 2
                Straight = 0
                BestAuto = 1
            End Enum

            Private _name As String
            ''' <summary>
            ''' 0 marks a mapper built from a name. AddLayers and the RemoveLayers overloads read
            ''' this field directly and then leave out the window clause.
            ''' </summary>
            Friend _id As Integer

            Public Sub New(gisApp As Application, name As String)
                MiApplicationGis = gisApp
                _name = name
            End Sub

            Public Sub New(gisApp As Application, id As Integer)
                MiApplicationGis = gisApp
                _id = id
            End Sub

            Private Property MiApplicationGis As Application

            Public Overrides ReadOnly Property DistanceUnitShortName As String
                Get
                    Return MiApplicationGis.MiEval($"MapperInfo({Id}, {12})")
                End Get
            End Property

            Public Overrides ReadOnly Property Name As String

                Get
                    ' Fetched once from the window title and then kept, so a later rename of the
                    ' window is not seen here.
                    If _name.IsNull() Then
                        _name = MiApplicationGis.MiEval($"WindowInfo({Id}, {1})")
                    End If
                    Return _name
                End Get
            End Property
            Public Overrides Property Title As String

                Get
                    ' Returns only a value set earlier through this property. It does not read the
                    ' window, so a fresh mapper gives Nothing.
                    Return _title
                End Get
                Set
                    ' The command is sent only when the text differs from the cached value.
                    If _title <> value Then
                        _title = value
                        MiApplicationGis.MiDo($"Set Window {Id} Title {If(value.IsNotEmpty, MiApplicationGis.HandleQuotes(value), "default")}")
                    End If
                End Set
            End Property
            Public Overrides ReadOnly Property Id As Integer

                Get
                    If _id = 0 Then
                        Throw New NotImplementedException("ID")
                    End If
                    Return _id
                End Get
            End Property

            Public Overrides ReadOnly Property HasHotLinks As Boolean
                Get
                    ' Builds a new LayerInfo for each index and evaluates its hotlink expression.
                    ' The first non-empty expression ends the scan with True.
                    For i = 0 To Layers.Count - 1
                        If Layer(i).HotLink.Expression <> "" Then
                            Return True
                        End If
                    Next
                    Return False
                End Get
            End Property

            Public Overrides ReadOnly Property Layers As ILayers
                Get
                    ' Built once per mapper. A new MapperInfo from Application.Map brings a new
                    ' collection.
                    If _layers.IsNull Then
                        _layers = New LayersInfo(MiApplicationGis, Me)
                    End If
                    Return _layers
                End Get
            End Property

            Public Overrides ReadOnly Property GroupLayers As IGroupLayers
                Get
                    If _groupLayers.IsNull Then
                        _groupLayers = New GroupLayersInfo(MiApplicationGis, Me)
                    End If
                    Return _groupLayers
                End Get
            End Property

            Public Overrides ReadOnly Property CosmeticLayerName As String
                Get
                    ' Index -1 becomes MapBasic layer number 0, because MiIndex adds one, and the
                    ' name of that layer is returned. A new LayerInfo is built on every read.
                    Return New LayerInfo(MiApplicationGis, Me, -1).Name
                End Get
            End Property

            Public Overrides Property Zoom As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {1})"), Globals.CultureInfoEn)
                End Get
                Set
                    Throw New NotImplementedException("Set_Zoom")
                End Set
            End Property

            Public Overrides Property Enhanced As Boolean
                Get
                    ' The first read caches WindowInfo attribute 45 as Boolean, and later reads
                    ' reuse it, so a change made outside this object is not seen. The setter
                    ' compares against the getter, reading once if needed, and updates the cache
                    ' before sending the command.
                    If Not _enhancedSet Then
                        _enhanced = MiApplicationGis.MI.Eval($"WindowInfo({Id}, {45})").ToBool()
                        _enhancedSet = True
                    End If
                    Return _enhanced
                End Get
                Set
                    If Enhanced <> value Then
                        _enhanced = value
                        MiApplicationGis.MI.Do($"Set Window {Id} Enhanced {If(value, "On", "Off")}")
                    End If
                End Set
            End Property

            Public Overrides WriteOnly Property Redraw As Boolean
                Set
                    MiApplicationGis.MI.Do($"Set Map Window {Id} Redraw {If(value, "On", "Off")}")
                End Set
            End Property

            ''' <summary>
            ''' editierbarer LayerIndex
            ''' </summary>
            Public Overrides ReadOnly Property EditableLayerIndex As Integer
                Get
                    Return MiApplicationGis.MiEval($"MapperInfo({Id}, {10})").ConvertTo(Of Integer)(0)
                End Get
            End Property


            ''' <summary>
            ''' Projektion in EpsgCode
            ''' </summary>

            Public Overrides ReadOnly Property CoordSysEpsgCode As Integer
                Get
                    ' The EPSG conversion happens inside a single MapBasic expression on the
                    ' window's attribute 17 text, so only one call is made.
                    Return MiApplicationGis.MiEval($"CoordSysStringToEPSG(MapperInfo({Id}, {17}))").ConvertTo(Of Integer)(-1)
                End Get
            End Property

            ''' <summary>
            ''' Projektion als Text mit alle parameter
            ''' </summary>

            Public Overrides ReadOnly Property CoordSys As String
                Get
                    Return MiApplicationGis.MiEval($"MapperInfo({Id}, {17})")
                End Get
            End Property

            Public Overrides ReadOnly Property Scale As Double
                Get
                    Return MiApplicationGis.MiEval($"MapperInfo({Id}, {2})").ConvertTo(Of Double)(0, Globals.CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MinX As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {5})"), Globals.CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MinY As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {6})"), Globals.CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MaxX As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {7})"), Globals.CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property MaxY As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {8})"), Globals.CultureInfoEn)
                End Get
            End Property

            ''' <summary>
            ''' Each bound reads its own MapperInfo attribute, so every read of Bounds makes four
            ''' MapBasic calls.
            ''' </summary>
            Public ReadOnly Property Bounds As Rectangle
                Get
                    Return New Rectangle() With {.X1 = MinX, .Y1 = MinY, .X2 = MaxX, .Y2 = MaxY}
                End Get
            End Property

            Public ReadOnly Property CenterX As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {3})"), Globals.CultureInfoEn)
                End Get
            End Property

            Public ReadOnly Property CenterY As Double
                Get
                    Return Double.Parse(MiApplicationGis.MiEval($"MapperInfo({Id}, {4})"), Globals.CultureInfoEn)
                End Get
            End Property

            Public Overrides Property Center As Point
                Get
                    Return New Point() With {.X = CenterX, .Y = CenterY}
                End Get
                Set
                    Throw New NotImplementedException("Center")
                End Set
            End Property

            Public Overrides Function Layer(pName As String) As ILayer
                ' Caches one LayerInfo by name, and a different name replaces it. Reading Name on
                ' a layer cached by index may itself evaluate MapBasic.
                If _layer.IsNull OrElse _layer.Name <> pName Then
                    _layer = New LayerInfo(MiApplicationGis, Me, pName)
                End If
                Return _layer
            End Function

            Public Overrides Function Layer(index As Integer) As ILayer
                ' Always builds a new LayerInfo and replaces the cache. Loops over Layer(i)
                ' therefore create one object per call and keep nothing across indices.
                _layer = New LayerInfo(MiApplicationGis, Me, index)
                Return _layer
            End Function

            Public Overrides Function GroupLayer(pName As String) As IGroupLayer
                If _groupLayer.IsNull OrElse _groupLayer.Name <> pName Then
                    _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, pName)
                End If
                Return _groupLayer
            End Function

            Public Overrides Function GroupLayer(index As Integer) As IGroupLayer
                ' Index on the cached group layer runs its name scan before this comparison.
                If _groupLayer.IsNull OrElse _groupLayer.Index <> index Then
                    _groupLayer = New GroupLayerInfo(MiApplicationGis, Me, index)
                End If
                Return _groupLayer
            End Function

            ''' <summary>
            ''' Entfernt alle Layer die ausgeschalten dargestellt werden aus dem Kartenfenster
            ''' </summary>
            Public Overrides Sub RemoveHiddenLayers()

                ' Collects only vector layers that are switched off. Their names go quoted and
                ' comma-separated into one Remove command.
                Dim lnames = ""
                ' Layer(i) is called again for each check, so each vector layer costs several new
                ' LayerInfo objects and MapBasic evaluations.
                For i = 0 To Layers.Count - 1
                    If Layer(i).Typ = ILayer.LayerTyp.VektorLayer Then
                        If Layer(i).Display = ILayer.DisplayTyp.Aus Then
                            If lnames = "" Then
                                lnames = MiApplicationGis.HandleQuotes(Layer(i).Name)
                            Else
                                lnames &= "," & MiApplicationGis.HandleQuotes(Layer(i).Name)
                            End If
                        End If
                    End If
                Next

                If lnames <> "" Then
                    MiApplicationGis.MI.Do($"Remove Map Window {Id} Layer {lnames}")
                End If
            End Sub

            ''' <summary>
            ''' Fügt Layers ins Kartenfenster ein. Die Position wird angehängt.
            ''' </summary>
            ''' <param name="layerNameList"></param>
            Public Overrides Sub AddLayers(layerNameList As List(Of String))
                ' Names are wrapped in plain double quotes, not through HandleQuotes, and joined
                ' with commas. For ["A", "B"] on window 7 the command is Add Map Window 7 Layer
                ' "A","B". An empty list leaves no trailing comma, so nothing is executed.
                Dim kom As String
                If _id = 0 Then
                    kom = "Add Map Layer "
                Else
                    kom = "Add Map Window " & Id & " Layer "
                End If

                For Each item In layerNameList
                    kom &= """" & item & ""","
                Next

                If kom.EndsWith(",") Then
                    kom = kom.TrimEnd(",".ToCharArray)
                    MiApplicationGis.Execute(kom)
                End If
            End Sub

            ''' <summary>
            ''' fügt den layer an die angegebene position ins Kartenfenster ein
            ''' </summary>
            ''' <param name="layerName"></param>
            ''' <param name="newIndex"></param>
            Public Overrides Sub AddLayer(layerName As String, newIndex As Integer)
                ' Adds the layer, then moves it from position 0 to newIndex through
                ' LayerInfo.Index, which relies on the new layer being MapBasic layer 1. For
                ' newIndex 0 no order command is sent, because the Index setter skips an unchanged
                ' value.
                Dim kom As String
                If Me.Id = 0 Then
                    kom = "Add Map Layer "
                Else
                    kom = "Add Map Window " & Id & " Layer "
                End If

                kom &= """" & layerName & """"
                MiApplicationGis.Execute(kom)
                Dim layer As New LayerInfo(Me.MiApplicationGis, Me, 0)
                layer.Index = newIndex
            End Sub

            ''' <summary>
            ''' Like the two-argument overload, but a non-empty mapBasicString is appended to the
            ''' same command as a Set Map ... Layer clause, so adding and configuring go to Execute
            ''' as one text. Example on window 7: layer Roads and string Display Off give Add Map
            ''' Window 7 Layer "Roads" Set Map Window 7 Layer "Roads" Display Off.
            ''' </summary>
            Public Overrides Sub AddLayer(layerName As String, newIndex As Integer, mapBasicString As String)
                Dim kom As String
                Dim setKom As String
                If Me.Id = 0 Then
                    kom = "Add Map Layer "
                    setKom = "Set Map Layer "
                Else
                    kom = "Add Map Window " & Id & " Layer "
                    setKom = $"Set Map Window {Id} Layer "
                End If

                kom &= """" & layerName & """ "
                If Not String.IsNullOrEmpty(mapBasicString) Then
                    kom &= $"{setKom}""{layerName}"" {mapBasicString}"
                End If

                MiApplicationGis.Execute(kom)
                Dim layer As New LayerInfo(Me.MiApplicationGis, Me, 0)
                layer.Index = newIndex
            End Sub

            Public Overrides Sub RemoveLayers(layerName As String)
                Dim kom As String
                If _id = 0 Then
                    kom = "Remove Map Layer "
                Else
                    kom = $"Remove Map Window {Id} Layer "
                End If

                ' The single name goes through HandleQuotes, unlike AddLayers, which quotes names
                ' by hand.
                kom &= MiApplicationGis.HandleQuotes(layerName)
                MiApplicationGis.Execute(kom)

            End Sub

            Public Overrides Sub RemoveLayers(layerId As Integer)
                Dim kom As String
                If _id = 0 Then
                    kom = "Remove Map Layer "
                Else
                    kom = $"Remove Map Window {Id} Layer "
                End If

                ' layerId is zero-based, and adding 1 gives the MapBasic layer number: 0 on window
                ' 7 becomes Remove Map Window 7 Layer 1.
                kom &= layerId + 1
                MiApplicationGis.Execute(kom)

            End Sub

            Public Overrides Sub RemoveLayers(layerNameList As List(Of String))
                ' Nothing or an empty list sends no command.
                If layerNameList Is Nothing OrElse layerNameList.Count = 0 Then
                    Return
                End If

                Dim kom As String
                If _id = 0 Then
                    kom = "Remove Map Layer "
                Else
                    kom = $"Remove Map Window {Id} Layer "
                End If

                For Each item In layerNameList
                    ' Each name goes through HandleQuotes. The trailing comma is trimmed before
                    ' the single command is executed.
                    kom &= MiApplicationGis.HandleQuotes(item) & ","
                Next

                If kom.EndsWith(",") Then
                    kom = kom.TrimEnd(",".ToCharArray)
                    MiApplicationGis.Execute(kom)
                End If
            End Sub

            Public Overrides Sub ZoomAll()
                MiApplicationGis.Execute($"Set Map Window {Id} Zoom Entire")
            End Sub

            Public Overrides Sub NextView()
            End Sub

            Public Overrides Sub BackView()
            End Sub

            Public Overrides Function HasVisibleObjects() As Boolean

                ' Gives True when a layer's table bounds overlap the map bounds. Bounds that only
                ' touch at an edge do not count. Layers whose bounds cannot be read are skipped.
                For i = 0 To Layers.Count - 1
                    ' Each pass reads Me.Bounds up to four times, and every read costs four
                    ' MapperInfo evaluations.
                    With Me.Layer(i)

                        Try
                            If .Bounds.X1 < Me.Bounds.X2 AndAlso .Bounds.X2 > Me.Bounds.X1 AndAlso
                               .Bounds.Y1 < Me.Bounds.Y2 AndAlso .Bounds.Y2 > Me.Bounds.Y1 Then
                                Return True
                            End If
                        Catch ex As Exception
                        End Try
                    End With
                Next
                Return False
            End Function

            ''' <summary>
            ''' Returns a snapshot list with one new LayerInfo per current layer. Layers added or
            ''' removed later are not reflected in the list, though each object still reads MapBasic
            ''' for its properties.
            ''' </summary>
            Public Function GetLayers() As List(Of ILayer)
                Dim layerList As New List(Of ILayer)
                For i = 0 To Me.Layers.Count - 1
                    layerList.Add(Me.Layer(i))
                Next
                Return layerList
            End Function

            Private Class LayersInfo
                Inherits BaseLayersInfo

                Private ReadOnly _miAppGis As Application
                Private ReadOnly _mapperInfo As IMapper
                Private _names As List(Of String)

                Public Sub New(gisApp As Application, mapperInfo As IMapper)
                    _miAppGis = gisApp
                    _mapperInfo = mapperInfo
                End Sub

                Public Overrides ReadOnly Property Count As Integer
                    Get
                        ' Re-evaluated on every read. Parsed with Integer.Parse, so text that is
                        ' not a number throws here, unlike GroupLayersInfo.Count.
                        Return Integer.Parse(_miAppGis.MI.Eval($"MapperInfo({_mapperInfo.Id},{9})"))
                    End Get
                End Property

                Public Overrides ReadOnly Property Mapper As IMapper
                    Get
                        Return _mapperInfo
                    End Get
                End Property

                ''' <summary>
                ''' Collects layer names with few MapBasic calls: several LayerInfo expressions are
                ''' joined with &amp; ";" &amp; into one expression, and the result is split at
                ''' semicolons. The first batch holds three layers and later batches four. With 5
                ''' layers, layers 1 to 3 are evaluated when i reaches 4, and layers 4 and 5 after
                ''' the loop. Substring cuts off the nine-character joiner after the last
                ''' expression.
                ''' </summary>
                Public Overrides Function Names() As List(Of String)
                    _names = New List(Of String)
                    ' The LayerSubInfo member is concatenated as its numeric value, and {0} is
                    ' filled later with the one-based layer number.
                    Dim kom = "LayerInfo(" & _mapperInfo.Id & ",{0}," & ILayer.LayerSubInfo.LayerName & ") & "";"" & "
                    Dim komAll As String = ""
                    Dim layerCount = 0
                    ' The For bound reads Count once, at loop start.
                    For i = 1 To Count
                        layerCount += 1
                        If layerCount = 4 Then
                            layerCount = 0
                            'letztes ; eliminieren
                            komAll = komAll.Substring(0, komAll.Length - 9)
                            Dim parts = _miAppGis.MiEval(komAll).Split(";"c)
                            For Each item In parts
                                _names.Add(item)
                            Next
                            komAll = ""
                        End If
                        komAll &= String.Format(kom, i)
                    Next

                    If komAll <> "" Then
                        'letztes ; eliminieren
                        komAll = komAll.Substring(0, komAll.Length - 9)
                        Dim parts = _miAppGis.MiEval(komAll).Split(";"c)
                        For Each item In parts
                            _names.Add(item)
                        Next
                    End If

                    Return _names
                End Function
            End Class

            Private Class GroupLayerInfo
                Implements IGroupLayer

                ''' <summary>
                ''' A group layer is known by its zero-based index and its name, and MiIndex adds
                ''' one for MapBasic. When built from a name, the index is found by a scan; when
                ''' built from an index, the name is read on demand.
                ''' </summary>
                Private ReadOnly _miAppGis As Application
                Private ReadOnly _Map As IMapper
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

                Public Sub New(gisApp As Application, mapperInfo As IMapper, layerName As String)
                    _miAppGis = gisApp
                    _Map = mapperInfo
                    _name = layerName
                    ' Runs the name scan of Index. If no group matches, _index keeps its default
                    ' of 0.
                    _index = Index
                End Sub

                Public ReadOnly Property [Alias] As String Implements IGroupLayer.[Alias]
                    Get
                        Return Name
                    End Get
                End Property

                Public Property DisplayWithinRange As Boolean Implements IGroupLayer.DisplayWithinRange
                    Get
                        Throw New NotImplementedException("DisplayWithinRange")
                    End Get
                    Set
                        Throw New NotImplementedException("Set DisplayWithinRange")
                    End Set
                End Property

                Public Property DisplayZoomMax As Double Implements IGroupLayer.DisplayZoomMax
                    Get
                        Throw New NotImplementedException("DisplayZoomMax")
                    End Get
                    Set
                        Throw New NotImplementedException("Set DisplayZoomMax")
                    End Set
                End Property

                Public Property DisplayZoomMin As Double Implements IGroupLayer.DisplayZoomMin
                    Get
                        Throw New NotImplementedException("DisplayZoomMin")
                    End Get
                    Set
                        Throw New NotImplementedException("Set DisplayZoomMin")
                    End Set
                End Property

                Public Property Enabled As Boolean Implements IGroupLayer.Enabled
                    Get
                        Throw New NotImplementedException("Enabled")
                    End Get
                    Set
                        Throw New NotImplementedException("Set Enabled")
                    End Set
                End Property

                Public Property Index As Integer Implements IGroupLayer.Index
                    Get
                        ' Scans group numbers 1..Count for a GroupLayerInfo attribute 1 equal to
                        ' Name and stores the zero-based match. With no match the previous _index
                        ' is kept. The scan runs on every read.
                        For i = 1 To Map.GroupLayers.Count
                            Dim grpName = _miAppGis.MiEval($"GroupLayerInfo({Map.Id}, {i}, {1})")
                            If grpName = Me.Name Then
                                _index = i - 1
                                Exit For
                            End If
                        Next
                        Return _index
                    End Get
                    Set
                        Throw New NotImplementedException("Set Index")
                    End Set
                End Property

                ''' <summary>
                ''' mapbasic index = index + 1
                ''' </summary>
                Private ReadOnly Property MiIndex As Integer
                    Get
                        Return _index + 1
                    End Get
                End Property

                Public ReadOnly Property Layers As List(Of ILayer) Implements IGroupLayer.Layers
                    Get
                        ' Rebuilt on every read. A map layer belongs to the group when its
                        ' GroupLayerId equals MiIndex, so group index 0 collects the layers that
                        ' report 1.
                        _layers = New List(Of ILayer)
                        For i = 0 To Map.Layers.Count - 1
                            If Map.Layer(i).GroupLayerId = Me.MiIndex Then _layers.Add(Map.Layer(i))
                        Next
                        Return _layers
                    End Get
                End Property

                Public ReadOnly Property Map As IMapper Implements IGroupLayer.Map
                    Get
                        Return _Map
                    End Get
                End Property

                Public ReadOnly Property Name As String Implements IGroupLayer.Name
                    Get
                        ' An empty or missing name is read from MapBasic through MiIndex. Once
                        ' set, it is not refreshed.
                        If _name.IsEmpty Then _name = _miAppGis.MI.Eval($"GroupLayerInfo({Map.Id}, {MiIndex}, {1})")
                        Return _name
                    End Get
                End Property

                Public Property Transparency As Integer Implements IGroupLayer.Transparency
                    Get
                        Throw New NotImplementedException("Get Transparency")
                    End Get
                    Set
                        Throw New NotImplementedException("Set Transparency")
                    End Set
                End Property

                Public Property Visible As Boolean Implements IGroupLayer.Visible
                    Get
                        ' Evaluated on every read, with no caching.
                        Return _miAppGis.MI().Eval($"GroupLayerInfo({Map.Id},{MiIndex},{3})").ToBool
                    End Get
                    Set
                        Throw New NotImplementedException("Visible")
                    End Set
                End Property
            End Class

            Private Class GroupLayersInfo
                Implements IGroupLayers

                Private ReadOnly _miAppGis As Application
                Private ReadOnly _mapperInfo As IMapper

                Public Sub New(gisApp As Application, mapperInfo As IMapper)
                    _miAppGis = gisApp
                    _mapperInfo = mapperInfo
                End Sub

                Public ReadOnly Property Count As Integer Implements IGroupLayers.Count
                    Get
                        ' Any failure counts as 0 groups, so Names and the group-layer scans then
                        ' do nothing.
                        Try
                            Return Integer.Parse(_miAppGis.MI.Eval($"MapperInfo({_mapperInfo.Id},{29})"))
                        Catch ex As Exception
                            Return 0
                        End Try
                    End Get
                End Property

                Public ReadOnly Property Mapper As IMapper Implements IGroupLayers.Mapper
                    Get
                        Return _mapperInfo
                    End Get
                End Property

                Public Function Names() As List(Of String) Implements IGroupLayers.Names
                    Dim _names As New List(Of String)

                    For i = 1 To Me.Count
                        ' One MapBasic call per group, using one-based group numbers.
                        _names.Add(_miAppGis.MI.Eval($"GroupLayerInfo({_mapperInfo.Id},{i},{1})"))
                    Next
                    Return _names
                End Function
            End Class

            ''' <summary>
            ''' Layerinfo
            ''' </summary>
            Private Class LayerInfo
                Inherits BaseMapperInfo.BaseLayerInfo

                ''' <summary>
                ''' _index is the zero-based position: -2 means only the name is known so far, and
                ''' -1 addresses MapBasic layer 0. _bounds and _hotLinkInfo are filled at most once
                ''' per instance.
                ''' </summary>
                Private _index As Integer
                Private _name As String
                Private _hotLinkInfo As HotLinkInfo
                Private _bounds As Rectangle

                Public Sub New(gisApp As Application, mapper As IMapper)
                    MiAppGis = gisApp
                    MapperInfo = mapper
                End Sub

                Public Sub New(gisApp As Application, mapper As IMapper, layerIndex As Integer)
                    MiAppGis = gisApp
                    MapperInfo = mapper
                    _index = layerIndex
                    _name = Nothing
                End Sub

                Public Sub New(gisApp As Application, mapper As IMapper, layerName As String)
                    MiAppGis = gisApp
                    MapperInfo = mapper
                    _name = layerName
                    ' -2 defers the position lookup to the first read of Index.
                    _index = -2
                End Sub

                Public Overrides ReadOnly Property Map As IMapper
                    Get
                        Return Me.MapperInfo
                    End Get
                End Property

                Public Overrides Property Index As Integer
                    Get
                        ' For a layer built from a name, the first read scans LayerInfo attribute
                        ' 1 for layers 1..Count and caches the zero-based match. With no match
                        ' _index stays -2, the scan repeats on the next read, and MiIndex becomes
                        ' -1.
                        If _index = -2 Then
                            For i = 1 To Map.Layers.Count
                                Dim lyrName = MiAppGis.MiEval($"LayerInfo({Map.Id}, {i}, {1})")
                                If lyrName = Name Then
                                    _index = i - 1
                                    Exit For
                                End If
                            Next
                        End If
                        Return _index
                    End Get
                    Set
                        ' Builds a Set Map Order list covering positions 1 up to the larger of the
                        ' old and new MapBasic numbers. The old position is left out, and at the
                        ' new position both the larger and the smaller number are written. Moving
                        ' index 0 to 2 gives Set Map Order 2,3,1; moving index 2 to 0 gives Set
                        ' Map Order 3,1,2. Afterwards _index takes the new value without reading
                        ' MapBasic again.
                        If Index <> value Then
                            Dim oldMiIndex = MiIndex
                            Dim newMiIndex = value + 1
                            Dim lowIndex As Integer
                            Dim highIndex As Integer
                            If oldMiIndex > newMiIndex Then
                                lowIndex = newMiIndex
                                highIndex = oldMiIndex
                            Else
                                lowIndex = oldMiIndex
                                highIndex = newMiIndex
                            End If
                            Dim kom = "Set Map Order "
                            For i = 1 To Math.Max(newMiIndex, oldMiIndex)
                                If i = newMiIndex Then
                                    kom &= highIndex & "," & lowIndex & ","
                                ElseIf i <> oldMiIndex Then
                                    kom &= i & ","
                                End If
                            Next
                            kom = kom.Trim
                            If kom.EndsWith(",") Then kom = kom.Substring(0, kom.Length - 1)
                            MiAppGis.MiDo(kom)
                            _index = value
                        End If
                    End Set
                End Property

                ''' <summary>
                ''' mapbasic index = index + 1
                ''' </summary>
                Private ReadOnly Property MiIndex As Integer
                    Get
                        ' Every LayerInfo query and Set command goes through this, so a layer
                        ' built from a name runs the Index scan before its first attribute read.
                        Return Index + 1
                    End Get
                End Property

                Public Overrides ReadOnly Property Name As String
                    Get
                        ' Read once from attribute 1 and kept. A layer built from a name keeps the
                        ' name it was given.
                        If _name Is Nothing Then _name = GetLayerInfoEval(1)
                        Return _name
                    End Get
                End Property

                Public Overrides ReadOnly Property [Alias] As String
                    Get
                        Return Name
                    End Get
                End Property

                Public Overrides Property Selectable As Boolean
                    Get
                        Return GetLayerInfoEvalBool(3)
                    End Get
                    Set
                        SetMapLayerOnOff("Selectable", value)
                    End Set
                End Property

                Public Overrides ReadOnly Property Display As ILayer.DisplayTyp
                    Get
                        ' Display codes 0 to 3 map onto the four DisplayTyp members, and any other
                        ' code counts as Aus. Visible and RemoveHiddenLayers both depend on this
                        ' mapping.
                        Select Case GetLayerInfoEval(9).ConvertTo(Of Integer)(0)
                            Case 0
                                Return ILayer.DisplayTyp.Aus
                            Case 1
                                Return ILayer.DisplayTyp.Grafik
                            Case 2
                                Return ILayer.DisplayTyp.[Global]
                            Case 3
                                Return ILayer.DisplayTyp.Wert
                            Case Else
                                Return ILayer.DisplayTyp.Aus
                        End Select
                    End Get
                End Property

                Public Overrides Property ShowLineDirection As Boolean
                    Get
                        Return GetLayerInfoEvalBool(21)
                    End Get
                    Set
                        SetMapLayerOnOff("Arrows", value)
                    End Set
                End Property

                Public Overrides ReadOnly Property Typ As ILayer.LayerTyp
                    Get
                        ' Unknown codes fall back to Normal, so Style and ReadOnly treat such
                        ' layers as ordinary tables.
                        Select Case GetLayerInfoEval(24).ConvertTo(Of Integer)(0)
                            Case 0
                                Return ILayer.LayerTyp.Normal
                            Case 1
                                Return ILayer.LayerTyp.Kosmetik
                            Case 2
                                Return ILayer.LayerTyp.Bild
                            Case 3
                                Return ILayer.LayerTyp.VektorLayer
                            Case 4
                                Return ILayer.LayerTyp.Grid
                            Case 5
                                Return ILayer.LayerTyp.Wms
                            Case 6
                                Return ILayer.LayerTyp.TileServer
                            Case Else
                                Return ILayer.LayerTyp.Normal
                        End Select
                    End Get
                End Property

                Public Overrides ReadOnly Property BackgroundTransparent As Boolean
                    Get
                        ' Counts the comma-separated parts of the brush text: exactly two parts
                        ' (one comma) gives True, and any other count gives False.
                        Dim brush = OverLoadBrush
                        Dim parts = brush.Split(","c)
                        If parts.Length = 2 Then
                            Return True
                        Else
                            Return False
                        End If
                    End Get
                End Property

                Public Overrides ReadOnly Property Path As String
                    Get
                        Return GetLayerInfoEval(8)
                    End Get
                End Property

                Public Overrides ReadOnly Property HotLink As ILayer.HotLinkInfo
                    Get
                        If _hotLinkInfo.IsNull Then
                            _hotLinkInfo = New HotLinkInfo(Me)
                        End If
                        Return _hotLinkInfo
                    End Get
                End Property

                Public Overrides Property Enabled As Boolean
                    Get
                        ' True when the layer is displayed and either has no zoom range or the map
                        ' zoom lies strictly inside the range. With a range of 0 to 5000, a zoom
                        ' of exactly 5000 gives False. Map.Zoom is evaluated twice.
                        If Visible Then
                            If Not DisplayWithinRange Then
                                Return True
                            End If
                            If DisplayZoomMin < Map.Zoom AndAlso Map.Zoom < DisplayZoomMax Then
                                Return True
                            End If
                        End If
                        Return False
                    End Get
                    Set
                    End Set
                End Property

                Public Overrides Property Visible As Boolean
                    Get
                        Return Display <> ILayer.DisplayTyp.Aus
                    End Get
                    Set
                        ' Switching on always selects Graphic display, whatever display mode the
                        ' layer had before.
                        SetMapLayer("Display", If(value, "Graphic", "Off"))
                    End Set
                End Property

                Public Overrides Property Editable As Boolean
                    Get
                        Return GetLayerInfoEvalBool(2)
                    End Get
                    Set
                        SetMapLayerOnOff("Editable", value)
                    End Set
                End Property

                Public Overrides Property ShowCentroids As Boolean
                    Get
                        Return GetLayerInfoEvalBool(23)
                    End Get
                    Set
                        SetMapLayerOnOff("Centroids", value)
                    End Set
                End Property

                Public Overrides Property ShowNodes As Boolean
                    Get
                        Return GetLayerInfoEvalBool(22)
                    End Get
                    Set
                        SetMapLayerOnOff("Nodes", value)
                    End Set
                End Property

                Public Overrides Property DisplayWithinRange As Boolean
                    Get
                        Return GetLayerInfoEvalBool(4)
                    End Get
                    Set
                        ' Each of the three range setters reads the other two current values and
                        ' sends the whole range again, so changing both min and max costs two
                        ' commands.
                        SetDisplayRange(DisplayZoomMin, DisplayZoomMax, value)
                    End Set
                End Property

                Public Overrides Property DisplayZoomMax As Double
                    Get
                        Return Double.Parse(GetLayerInfoEval(6), Globals.CultureInfoEn)
                    End Get
                    Set
                        SetDisplayRange(DisplayZoomMin, value, DisplayWithinRange)
                    End Set
                End Property

                Public Overrides Property DisplayZoomMin As Double
                    Get
                        Return Double.Parse(GetLayerInfoEval(5), Globals.CultureInfoEn)
                    End Get
                    Set
                        SetDisplayRange(value, DisplayZoomMax, DisplayWithinRange)
                    End Set
                End Property

                Private Sub SetDisplayRange(zoomMin As Double, zoommax As Double, enable As Boolean)
                    ' Numbers are written in G format with the invariant culture, so min 0 and max
                    ' 2500.5 give Zoom ( 0,2500.5). The map's distance-unit short name and ON or
                    ' OFF follow, so the range is taken in the map's current units.
                    Dim kom = "Set Map Window " & Map.Id & " Layer " & MiIndex & " Zoom ( " & zoomMin.ToString("G", CultureInfo.InvariantCulture) & "," & zoommax.ToString("G", CultureInfo.InvariantCulture) & ") Units "
                    kom = kom & MiAppGis.HandleQuotes(Map.DistanceUnitShortName) & " " & If(enable, "ON", "OFF")
                    MiAppGis.MiDo(kom)
                End Sub

                Public Overrides Property Transparency As Integer
                    Get
                        Return Integer.Parse(GetLayerInfoEval(40))
                    End Get
                    Set
                        ' Redraw is turned off and on around the change within the same command
                        ' string. Those ReDraw parts name no window.
                        MiAppGis.MiDo($"Set Map ReDraw off Set Map window {Map.Id} Layer {MiIndex} Translucency {value} Set Map ReDraw on")
                    End Set
                End Property

                Public Overrides ReadOnly Property Bounds As Rectangle
                    Get
                        ' Read once per LayerInfo instance. The table's coordinate-system text is
                        ' run as a Set command first, so the four TableInfo bounds that follow are
                        ' given in that system.
                        If _bounds.IsNull Then
                            MiAppGis.MiDo($"SET {CoordSys}")
                            _bounds = New Rectangle() With {
                                .X1 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {20})", False), Globals.CultureInfoEn),
                                .Y1 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {21})", False), Globals.CultureInfoEn),
                                .X2 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {22})", False), Globals.CultureInfoEn),
                                .Y2 = Double.Parse(MiAppGis.MiEval($"TableInfo({Name}, {23})", False), Globals.CultureInfoEn)
                            }
                        End If
                        Return _bounds
                    End Get
                End Property

                Private ReadOnly Property CoordSys As String
                    Get
                        Return MiAppGis.MiEval($"TableInfo({Name}, {29})")
                    End Get
                End Property

                Public Overrides Property Labeled As Boolean
                    Get
                        Return GetLayerInfoEvalBool(28)
                    End Get
                    Set
                        SetMapLayerOnOff("Label Auto", value)
                    End Set
                End Property

                Public Overrides Property LabelExpression As String
                    Get
                        Return GetLayerInfoEval(15)
                    End Get
                    Set
                        ' Addresses the layer by Name, not by number. value is inserted unquoted,
                        ' as a MapBasic expression.
                        MiAppGis.MiDo($"Set Map Window {Map.Id} Layer {Name} Label With {value}")
                    End Set
                End Property

                Public Overrides ReadOnly Property [ReadOnly] As Boolean
                    Get
                        ' Cosmetic and unknown types count as writable, while image, vector and
                        ' grid layers count as read-only. Normal layers use the table's TableInfo
                        ' attribute 6.
                        Select Case Typ
                            Case ILayer.LayerTyp.Kosmetik
                                Return False
                            Case ILayer.LayerTyp.Normal
                                Return MiAppGis.MI().Eval($"TableInfo({Name}, {6})").ToBool
                            Case ILayer.LayerTyp.Bild, ILayer.LayerTyp.VektorLayer, ILayer.LayerTyp.Grid
                                Return True
                            Case Else
                                Return False
                        End Select
                    End Get
                End Property

                Public Overrides ReadOnly Property GroupLayerId As Integer
                    Get
                        Return Integer.Parse(GetLayerInfoEval(43))
                    End Get
                End Property

                ''' <summary>
                ''' Builds MapBasic layer-clause text that reproduces this layer's current settings:
                ''' zoom range in metres and display mode, then either Alpha for image layers, or
                ''' selectable, editable, global styles and display options, plus label settings for
                ''' normal tables. Other layer types give an empty string. Typ is evaluated again
                ''' for each comparison.
                ''' </summary>
                Public Overrides ReadOnly Property Style As String
                    Get
                        If Typ <> ILayer.LayerTyp.Normal AndAlso Typ <> ILayer.LayerTyp.Bild AndAlso Typ <> ILayer.LayerTyp.Wms Then
                            Return ""
                        Else
                            ' Distance units are switched to metres before DisplayZoomMin and
                            ' DisplayZoomMax are read, so those values match the Units "m" written
                            ' with them.
                            MiAppGis.MiDo("Set Distance Units " & MiAppGis.HandleQuotes("m"))
                            Dim kom = "Zoom (" & ConvertDblToString(DisplayZoomMin) & "," & ConvertDblToString(DisplayZoomMax) & ") Units " & MiAppGis.HandleQuotes("m")
                            If DisplayWithinRange Then
                                kom += " on "
                            Else
                                kom += " off "
                            End If
                            ' DisplayTyp.Wert adds no Display clause.
                            Select Case Display
                                Case ILayer.DisplayTyp.Aus
                                    kom += "Display Off "
                                Case ILayer.DisplayTyp.Grafik
                                    kom += "Display Graphic "
                                Case ILayer.DisplayTyp.[Global]
                                    kom += "Display Global "
                            End Select
                            If Typ = ILayer.LayerTyp.Bild Then
                                kom &= " Alpha " & LayerAlpha
                            Else
                                AddParameterForNotImageLayer(kom)
                                If Typ = ILayer.LayerTyp.Normal Then
                                    AddParameterForNormalLayer(kom)
                                End If
                            End If
                            Return kom
                        End If
                    End Get
                End Property

                Private ReadOnly Property LayerAlpha As Integer
                    Get
                        Return GetLayerInfoEval(39).ConvertToInt(0)
                    End Get
                End Property

                Private ReadOnly Property OverLoadLine As String
                    Get
                        Return GetLayerInfoEval(10)
                    End Get
                End Property

                Private ReadOnly Property OverLoadPen As String
                    Get
                        Return GetLayerInfoEval(11)
                    End Get
                End Property

                Private ReadOnly Property OverLoadBrush As String
                    Get
                        Return GetLayerInfoEval(12)
                    End Get
                End Property

                Private ReadOnly Property OverLoadSymbol As String
                    Get
                        Return GetLayerInfoEval(13)
                    End Get
                End Property

                Private ReadOnly Property OverLoadFont As String
                    Get
                        Return GetLayerInfoEval(14)
                    End Get
                End Property

                Private ReadOnly Property LableLineType As LableLineTypes
                    Get
                        Return CType(GetLayerInfoEval(16).ConvertToInt(-1), LableLineTypes)
                    End Get
                End Property

                Private ReadOnly Property LableLinePosition As LableLinePositions
                    Get
                        Return CType(GetLayerInfoEval(20).ConvertToInt(-1), LableLinePositions)
                    End Get
                End Property

                Private ReadOnly Property LableLineParallel As Boolean
                    Get
                        Return GetLayerInfoEvalBool(19)
                    End Get
                End Property

                Private ReadOnly Property LableLineOverlap As Boolean
                    Get
                        Return GetLayerInfoEvalBool(29)
                    End Get
                End Property

                Private ReadOnly Property LableLineDupplicates As Boolean
                    Get
                        Return GetLayerInfoEvalBool(30)
                    End Get
                End Property

                Private ReadOnly Property Offset As Byte
                    Get
                        Return Byte.Parse(GetLayerInfoEval(31))
                    End Get
                End Property

                Private ReadOnly Property LableVisibility As LabelVisibility
                    Get
                        Return CType(Byte.Parse(GetLayerInfoEval(25)), LabelVisibility)
                    End Get
                End Property

                Private ReadOnly Property LableZoomMin As Double
                    Get
                        Return Double.Parse(GetLayerInfoEval(26), Globals.CultureInfoEn)
                    End Get
                End Property

                Private ReadOnly Property LableZoomMax As Double
                    Get
                        Return Double.Parse(GetLayerInfoEval(27), Globals.CultureInfoEn)
                    End Get
                End Property

                Private ReadOnly Property MaxLable As Integer
                    Get
                        Return Integer.Parse(GetLayerInfoEval(32))
                    End Get
                End Property

                Private ReadOnly Property LabelOrientation As LabelOrientations
                    Get
                        Return CType(Integer.Parse(GetLayerInfoEval(38)), LabelOrientations)
                    End Get
                End Property

                Private ReadOnly Property LabelAlpha As Integer
                    Get
                        Return Integer.Parse(GetLayerInfoEval(41))
                    End Get
                End Property

                Private ReadOnly Property MiAppGis As Application

                Private ReadOnly Property MapperInfo As IMapper

                Private Function ConvertDblToString(value As Double) As String
                    Return value.ToString("F", Globals.CultureInfoEn)
                End Function

                Private Sub AddParameterForNotImageLayer(ByRef kom As String)
                    If Selectable Then
                        kom &= "Selectable on "
                    Else
                        kom &= "Selectable off "
                    End If
                    If Editable Then
                        kom &= "Editable on "
                    Else
                        kom &= "Editable off "
                    End If
                    Dim line = OverLoadLine
                    ' Drops the first four characters of the line override, and the literal
                    ' supplies Global Line instead. Text shorter than four characters makes Right
                    ' throw.
                    Dim lineLength = line.Length - 4
                    kom &= "Global Line " & Right(line, lineLength)
                    kom &= " Global " & OverLoadPen
                    Dim brush = OverLoadBrush.Trim
                    ' Brushes that do not start with Brush (1, or Brush (2, lose a trailing ,
                    ' 16777215) part: Brush (5, 0, 16777215) becomes Brush (5, 0).
                    If Left(brush, 9) <> "Brush (1," AndAlso Left(brush, 9) <> "Brush (2," Then
                        If Right(brush, 11) = ", 16777215)" Then
                            brush = Left(brush, brush.Length - 11) & ")"
                        End If
                    End If
                    kom &= " Global " & brush
                    kom &= " Global " & OverLoadSymbol
                    kom &= " Global " & OverLoadFont
                    If ShowLineDirection Then
                        kom &= " Arrows on"
                    Else
                        kom &= " Arrows off"
                    End If
                    If ShowNodes Then
                        kom &= " Nodes on"
                    Else
                        kom &= " Nodes off"
                    End If
                    If ShowCentroids Then
                        kom &= " Centroids on"
                    Else
                        kom &= " Centroids off"
                    End If
                End Sub

                Private Sub AddParameterForNormalLayer(ByRef kom As String)
                    kom &= " Label"
                    ' The enum member name is written unchanged, so Fancy gives Position Line
                    ' Fancy.
                    kom &= " Position Line " & LableLineType.ToString
                    Dim position As String
                    ' The four corner positions are written as two words. The other members, such
                    ' as AboveCenter, CenteredLeft or Centered, go out under their enum names.
                    Select Case LableLinePosition
                        Case LableLinePositions.AboveLeft
                            position = "Above Left"
                        Case LableLinePositions.AboveRight
                            position = "Above Right"
                        Case LableLinePositions.BelowLeft
                            position = "Below Left"
                        Case LableLinePositions.BelowRight
                            position = "Below Right"
                        Case Else
                            position = LableLinePosition.ToString
                    End Select
                    kom &= " Position " & position
                    If LableLineParallel Then
                        kom &= " Parallel on "
                    Else
                        kom &= " Parallel off "
                    End If
                    If Labeled Then
                        kom &= " Auto on "
                    Else
                        kom &= " Auto off "
                    End If
                    kom &= "Visibility "
                    Select Case LableVisibility
                        Case LabelVisibility.VisibilityOff
                            kom &= " Off "
                        Case LabelVisibility.VisibilityOn
                            kom &= " On "
                        Case LabelVisibility.VisibilityZoom
                            ' The bounds use F format with the English culture, so 500 and 20000
                            ' give ZOOM (500.00,20000.00).
                            kom &= " ZOOM (" & ConvertDblToString(LableZoomMin) & "," & ConvertDblToString(LableZoomMax) & ")"
                    End Select
                    Dim maxLabels = MaxLable
                    kom &= " MAX "
                    ' Integer.MaxValue leaves MAX without a number.
                    If maxLabels <> Integer.MaxValue Then
                        kom &= maxLabels
                    End If
                    ' Only Curved adds Follow Path; Straight and BestAuto add nothing.
                    If LabelOrientation = LabelOrientations.Curved Then
                        kom &= " Follow Path "
                    End If
                    kom &= " LabelAlpha " & LabelAlpha.ToString
                    kom &= " Alpha " & LayerAlpha.ToString
                End Sub

                Public Overrides Sub Remove()
                    ' Index is zero-based, and RemoveLayers(Integer) adds the one.
                    Map.RemoveLayers(Index)
                End Sub

                Public Overrides Sub ZoomEntire()
                    MiAppGis.MiDo($"Set Map ReDraw off Set Map window {Map.Id} Zoom Entire Layer {MiIndex} Set Map ReDraw on")
                End Sub

                Private Function GetLayerInfoKom(attribute As Integer) As String
                    ' Every attribute query uses the one-based MiIndex, so index 2 on map 7 reads
                    ' LayerInfo(7, 3, attribute).
                    Return $"LayerInfo({Map.Id}, {MiIndex}, {attribute})"
                End Function

                Private Function GetLayerInfoEval(attribute As Integer) As String
                    Return MiAppGis.MI().Eval(GetLayerInfoKom(attribute))
                End Function

                Private Function GetLayerInfoEvalBool(attribute As Integer) As Boolean
                    Return GetLayerInfoEval(attribute).ToString.ToBool
                End Function

                Private Sub SetMapLayerOnOff(param As String, valOn As Boolean)
                    SetMapLayer(param, If(valOn, "On", "Off"))
                End Sub

                Private Sub SetMapLayer(param As String, val As String)
                    ' Sends Set Map Window, the map id, Layer, the layer number, then param and
                    ' val, for example Set Map Window 7 Layer 3 Nodes On; SetMapLayerOnOff
                    ' supplies On or Off.
                    MiAppGis.MiDo($"Set Map Window {Map.Id} Layer {MiIndex} {param} {val}")
                End Sub

                ''' <summary>
                ''' hotlink
                ''' </summary>
                Private Class HotLinkInfo
                    Implements ILayer.HotLinkInfo

                    Private ReadOnly _lyrInfo As LayerInfo

                    Public Sub New(lyrInfo As LayerInfo)
                        _lyrInfo = lyrInfo
                    End Sub

                    Public ReadOnly Property Expression As String Implements ILayer.HotLinkInfo.Expression
                        Get
                            ' Re-evaluated on every access. HasHotLinks treats an empty result as
                            ' no hotlink.
                            Return _lyrInfo.MiAppGis.MI().Eval($"LayerInfo({_lyrInfo.Map.Id}, {_lyrInfo.MiIndex}, {34})")
                        End Get
                    End Property

                End Class
            End Class
        End Class

        ''' <summary>
        ''' Lists open tables by their one-based MapBasic table number. Count evaluates Numtables()
        ''' on every read.
        ''' </summary>
        Private Class TablesInfo

            Inherits BaseTablesInfo


            Private ReadOnly Property MiAppGis As Application

            Public Sub New(dataGis As Application)
                MiAppGis = dataGis
            End Sub

            Public Overrides ReadOnly Property Count As Integer
                Get
                    Return Integer.Parse(MiAppGis.MiEval("Numtables()", False))
                End Get
            End Property

            Public Overrides Function GetList() As List(Of String)
                ' Includes temporary tables.
                Return GetList(True)
            End Function

            Public Overloads Overrides Function GetList(includeTemporary As Boolean) As List(Of String)
                Dim _lst = New List(Of String)()
                Dim numTables = Count
                ' A table named Selection is skipped. With includeTemporary False, TableInfo
                ' attribute 7 is read for each remaining table, and tables for which it is true
                ' are left out.
                For i = 1 To numTables
                    Dim pushOn = False
                    Dim tName = MiAppGis.MiEval($"TableInfo({i}, 1)")
                    If tName.IsEqual("Selection", True) Then  ' xx/zz objektauswahl wurde gecommitted
                        Continue For
                    End If
                    If includeTemporary Then
                        pushOn = True
                    Else
                        Dim temporary = MiAppGis.MiEval($"TableInfo({tName}, {7})", False).ToBool
                        pushOn = Not temporary
                    End If

                    If pushOn Then
                        _lst.Add(tName)
                    End If
                Next

                Return _lst
            End Function
        End Class

    End Class
End Namespace
