' Wraps a running MapInfo Pro session behind the GIS application contract. Each request becomes
' MapBasic text that is either run through MiDo/Execute or evaluated through MiEval/ExecuteScalar
' on one shared Common helper. Window, mapper, window-list and table-list objects are created on
' demand and cached in fields, so Window and Map return the same object while the requested
' number, id or name stays the same. Window(-1) drops the cached window. Menus and button pads are
' not run directly: they are built as "create menu" / "create buttonpad" text and stored in global
' variables of a loaded MapBasic application. ShowSelection chains selection queries, a temporary
' layer and a minimum-zoom rule inside one block with redraw switched off.
Imports System.IO
Imports System.Runtime.InteropServices
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.Geometry
Imports CynoDor.Shared.Error
Imports CynoDor.Gis.GisHelper
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Resources
Imports CynoDor.Extensions
Imports MapInfo.Types
Imports System.Text

Namespace Gis.MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis

        ''' <summary>
        ''' Every later member goes through the Common instance built here, so it must exist before
        ''' any property or method is used.
        ''' </summary>
        Public Sub New(ByVal mapInfoApplication As Global.MapInfo.Types.IMapInfoPro)
            _MiCommonGis = New Common(mapInfoApplication)
        End Sub

        Public ReadOnly Property ApplicationPath As String
            Get
                Return MiCommonGis.ApplicationPath
            End Get
        End Property

        Private ReadOnly Property CynoDorApplicationName As String
            Get
                ' The resolved name is cached after the first success. If neither an exact nor a
                ' prefix match exists, the field stays Nothing and the lookup runs again on the
                ' next access.
                If _cynodorApplicationName Is Nothing Then
                    Dim mApp As IMapBasicApplication = MiCommonGis.GetMbApp(CynoDorName)
                    If (mApp IsNot Nothing) Then
                        _cynodorApplicationName = CynoDorName
                    Else
                        ' Fallback when no application has exactly this name: the first loaded
                        ' .mbx whose file name starts with CynoDorName (case-insensitive) is
                        ' used.
                        Using appEnum As IEnumerator(Of IMapBasicApplication) = MiCommonGis.MiPro.MapBasicApplications.GetEnumerator
                            Do While appEnum.MoveNext
                                mApp = appEnum.Current
                                Dim appName As String = IO.Path.GetFileNameWithoutExtension(mApp.MbxFileName)
                                If appName.StartsWithIC(CynoDorName) Then
                                    _cynodorApplicationName = appName
                                    Exit Do
                                End If
                            Loop
                        End Using
                    End If
                End If
                Return _cynodorApplicationName
            End Get
        End Property

        Public Overrides Property DisableWindowHandler As Boolean
            Get
                Try
                    ' Any failure gives False: no matching application, a missing variable, or a
                    ' value ToBool cannot read. Callers cannot tell "not set" from "unavailable".
                    Return ToBool(MiCommonGis.GetMbApp(CynoDorApplicationName).GetGlobalVariable("DisableWindowHandler").Value)
                Catch ex As Exception
                    Return False
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    ' The flag is written as the strings "T"/"F". Exceptions are swallowed, so
                    ' setting the property has no effect when the MapBasic application is not
                    ' loaded.
                    MiCommonGis.GetMbApp(CynoDorApplicationName).SetGlobalVariable("DisableWindowHandler", If(Value, "T", "F"))
                Catch ex As Exception
                End Try
            End Set
        End Property

        Public Overrides ReadOnly Property Windows As IGisApplication.IWindows
            Get
                If _windowsInfo Is Nothing Then _windowsInfo = New WindowsInfo(Me)
                Return _windowsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property RunningApplications As List(Of String)
            Get
                Return MiCommonGis.RunningApplications
            End Get
        End Property

        Public Overrides ReadOnly Property ProjektWindowId As String
            Get
                ' Clears the cached window first, so the loop below builds fresh WindowInfo
                ' objects instead of reusing one from an earlier call.
                Window(-1)
                For ix As Integer = 0 To Windows.Count - 1
                    If Window(ix).Typ = IGisApplication.IWindow.WindowTyp.Map Then
                        ' The first map window whose close button is hidden counts as the project
                        ' window. Nothing is returned when there is none.
                        If Not Window(ix).ShowCloseButton Then Return Window(ix).Id
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Tables As IGisApplication.ITables
            Get
                If _tblsInfo Is Nothing Then _tblsInfo = New TablesInfo(Me)
                Return _tblsInfo
            End Get
        End Property

        ''' <summary>
        ''' Only one WindowInfo is cached at a time. Asking for a different number replaces it, and
        ''' -1 clears it and returns Nothing.
        ''' </summary>
        Public Overrides Function Window(winNum As Integer) As IGisApplication.IWindow
            If winNum = -1 Then
                _winInfo = Nothing
            ElseIf _winInfo Is Nothing OrElse _winInfo.Num <> winNum Then
                _winInfo = New WindowInfo(winNum, Me)
            End If
            Return _winInfo
        End Function

        Public Overrides Function Map(id As Integer) As IGisApplication.IMapper
            ' _id, not Id: a mapper cached by name has id 0 and its Id throws.
            If _maperInfo Is Nothing OrElse _maperInfo._id <> id Then _maperInfo = New MapperInfo(Me, id)
            Return _maperInfo
        End Function

        Public Overrides Function Map(mapperName As String) As IGisApplication.IMapper
            ' Matches by Name. A different name builds a new MapperInfo that replaces any mapper
            ' cached by id.
            If _maperInfo Is Nothing OrElse _maperInfo.Name <> mapperName Then _maperInfo = New MapperInfo(Me, mapperName)
            Return _maperInfo
        End Function

        Public Overrides Function CurrentMap() As IGisApplication.IMapper
            ' A cached mapper wins, even if another map is now in front. Otherwise the front map
            ' alias is used. If that is Nothing or not numeric, TryParse leaves 0 and the result
            ' is Nothing. For example, alias "3" calls Map(3) and returns that mapper.
            If _maperInfo Is Nothing Then
                Dim mapId As Integer = 0
                Integer.TryParse(FrontMapAlias(), mapId)
                If mapId > 0 Then
                    Map(mapId)
                End If
            End If
            Return _maperInfo
        End Function

        Public Overrides Property CurrentMapAlias As String
            Get
                ' Cached after the first read, so later changes of the front map are not seen
                ' until the setter changes or clears it.
                If _currentMapAlias Is Nothing Then _currentMapAlias = CurrentMap.Id.ToString
                Return _currentMapAlias
            End Get
            Set(value As String)
                ' A changed, non-empty value must be an integer string, because it goes to
                ' Integer.Parse and selects the cached mapper. An empty value clears the mapper
                ' even when the alias itself did not change.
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

        Public Overrides Function FrontMapAlias() As String
            Dim mapId As String = Nothing
            ' Prefers the front window when it is a map. Otherwise it returns the id of the first
            ' map window in list order, or Nothing.
            If FrontWindowIsMap(mapId) Then
                Return mapId
            Else
                Dim winCount As Integer = Windows.Count
                If winCount > 0 Then
                    Window(-1)
                    For ix As Integer = 0 To winCount - 1
                        Dim win As IGisApplication.IWindow = Window(ix)
                        If win.Typ = IGisApplication.IWindow.WindowTyp.Map Then
                            Return win.Id
                        End If
                    Next
                End If
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Reads the selection's alias and object count. It throws InfoException when the selection
        ''' is empty or, per the check below, not mappable. It then zooms the map to the selection's
        ''' extent by adding the selection as a temporary top layer. If minZoom is set or computed,
        ''' it widens the zoom to at least that value in metres. The Finally block turns redraw back
        ''' on and closes the query table even after an exception.
        ''' </summary>
        Public Overrides Function ShowSelection(mapId As String, minZoom As Double) As Boolean
            Dim selHasNoObjs As Boolean
            Dim zoom As String = "0"
            Dim tmpTabPath As String = IO.Path.Combine(Globals.TempPath, "tmpShowSelection.TAB")
            ' For example, mapId "5" gives "Window 5", so every Set/Add/Remove Map statement
            ' targets that map. An empty mapId leaves the clause out, so MapBasic uses its current
            ' map.
            Dim mapCmd As String = If(IsNotEmpty(mapId), "Window " & mapId, "")
            Try
                'Selection holen
                Dim selName As String = MiEval(String.Format("SelectionInfo({0})", 1))
                Dim numObjs As Integer = CInt(MiEval(String.Format("SelectionInfo({0})", 3)))
                If numObjs < 1 Then Throw New InfoException("Keine Auswahl gefunden!")
                'Selection kartierbar?
                Dim cmd As String = String.Format("TableInfo({0}, {1})", selName, 5)
                If Not ToBool(MiEval(cmd)) Then Throw New InfoException("Die Auswahl ist nicht kartierbar!")

                MiDo(String.Format("set map {0} redraw off", mapCmd))
                ' Selections on the cosmetic layer are first saved to a temporary native table,
                ' reopened and reselected, so they can be added to the map as a normal layer.
                If Left(LCase(selName), 8) = "cosmetic" Then
                    'Cosmetic
                    MiDo(String.Format("Close Table {0}", "tmpShowSelection"))
                    selHasNoObjs = True
                    cmd = String.Format("Commit Table {0} As {1} Type Native ", "Selection", HandleQuotes(tmpTabPath))
                    cmd &= String.Format("Open Table {0} As {1} ", HandleQuotes(tmpTabPath), "tmpShowSelection")
                    cmd &= String.Format("Select * from {0} ", "tmpShowSelection")
                    MiDo(cmd)
                End If
                ' The selection becomes layer 1, and the map zooms to its full extent. This sets
                ' the view before the layer is removed again.
                MiDo(String.Format("Add Map {0} Layer selection Set Map Zoom Entire Layer 1", mapCmd))
                ' For the cosmetic case, closing the temp table removes its layer from the map.
                ' Otherwise layer 1 is the selection layer added just above.
                If (selHasNoObjs) Then
                    MiDo(String.Format("Close Table {0}", "tmpShowSelection"))
                Else
                    MiDo(String.Format("remove map {0} layer 1", mapCmd))
                End If
                If String.IsNullOrEmpty(mapId) Then mapId = GetMapperWindowId()
                If Not String.IsNullOrEmpty(mapId) AndAlso mapId <> "0" Then
                    If Window(CInt(mapId)).Typ = IGisApplication.IWindow.WindowTyp.Map Then
                        MiDo(String.Format("Set Distance Units {0} ", HandleQuotes("m")))
                        ' Distance units are set to metres first, so the zoom read back here and
                        ' the minimum applied below are both in metres.
                        zoom = MiEval(String.Format("MapperInfo({0}, {1})", mapId, 1))
                        MiDo(String.Format("Set Window {0} FRONT", mapId), False)
                    End If
                End If
                If numObjs = 1 Then
                    ' A single point is forced to zoom "1" so that selZoom is positive and the
                    ' minimum-zoom rule below still runs.
                    If MiEval("selection.obj", False) = "Point" Then zoom = "1"
                End If
                ' Parsed with English culture because MapBasic returns "." as the decimal
                ' separator.
                Dim selZoom As Double = Double.Parse(zoom, CultureInfoEn)
                If selZoom > 0 Then
                    ' A minZoom below 1 means "compute it from the current zoom". Examples:
                    ' selZoom 10 gives 60. selZoom 101 gives 20*sqrt(81)+60 = 240. selZoom 490 or
                    ' more gives 1, so no widening happens.
                    If minZoom < 1 Then
                        If selZoom < 20 Then
                            minZoom = 60
                        ElseIf selZoom < 490 Then
                            minZoom = 20 * Math.Pow(selZoom - 20, 0.5) + 60
                        Else
                            minZoom = 1
                        End If

                    End If
                    If selZoom < minZoom Then
                        ' Commas are replaced with dots, because the value is formatted with the
                        ' current culture but MapBasic expects dot decimals.
                        MiDo(String.Format("Set Map {0} Zoom {1} Units {2}", mapCmd, minZoom.ToString.Replace(",", "."), HandleQuotes("m")))
                    End If
                End If


            Finally
                MiDo(String.Format("Set Map {0} Redraw ON", mapCmd), False)
                CloseQueryTab()
            End Try
            ' Returns True whenever it finishes. Failures reach the caller only as exceptions.
            Return True
        End Function

        Public Overrides Function ShowSelection(ByVal mapId As String) As Boolean
            ' Passes 1, so the computed minimum (used only below 1) does not apply. A zoom is
            ' widened only when it is below 1 m.
            Return ShowSelection(mapId, 1)
        End Function

        Public Overrides Sub ShowMinus()
            Dim mapId As String = GetMapperWindowId()
            If mapId.IsNull Then Exit Sub
            ' Doubles the current zoom inside the MapBasic expression, which zooms out. It does
            ' nothing when no map window exists.
            MiDo(String.Format("set map window {0} zoom (mapperinfo({1}, 1) * 2) Update window {2}", mapId, mapId, mapId))
        End Sub

        Public Overrides Sub ShowPlus()
            Dim mapId As String = GetMapperWindowId()
            If mapId.IsNull Then Exit Sub
            ' Halves the current zoom, which zooms in.
            MiDo(String.Format("set map window {0} zoom (mapperinfo({1}, 1) / 2) Update window {2}", mapId, mapId, mapId))
        End Sub

        ''' <summary>
        ''' Only menuList(0).SubItems are used. For example, item "A" (Command, Id 5) followed by a
        ''' separator yields: create menu "Root" as "A" id 5 Calling RunDevMenu,"(-". The text goes
        ''' into the MenuString global of the MapBasic application named rootMenu. The result is
        ''' also True when that application is not loaded.
        ''' </summary>
        Public Overrides Function InitMenu(rootMenu As String, menuList As List(Of IGisApplication.MenuItem)) As Boolean
            Dim result As Boolean
            If menuList Is Nothing Then
                Return True
            Else
                Dim sb As New StringBuilder
                sb.AppendFormat("create menu ""{0}"" as ", rootMenu)
                AddSubMenuItems(menuList(0).SubItems, sb)
                ' Drops the comma left after the last item.
                sb.Remove(sb.ToString.LastIndexOf(","), 1)
                Try
                    ' Button pad errors are ignored, so a failing pad never blocks the menu.
                    InitToolStrip(rootMenu, menuList)
                Catch
                End Try
                Try
                    Dim mbApp As IMapBasicApplication = MiCommonGis.GetMbApp(rootMenu)
                    If mbApp IsNot Nothing Then
                        mbApp.SetGlobalVariable("MenuString", sb.ToString)
                    End If
                    result = True
                Catch ex As Exception
                    Globals.Protocol.Write(ex)
                End Try
                Return result
            End If
        End Function

        ''' <summary>
        ''' Appends one entry per item to sb. An item with children adds a reference to its submenu
        ''' and puts that submenu's own create menu statement at the front of sb, so each submenu is
        ''' defined before the menu that uses it.
        ''' </summary>
        Private Sub AddSubMenuItems(subItems As List(Of IGisApplication.MenuItem), ByRef sb As StringBuilder)
            If subItems Is Nothing OrElse subItems.Count = 0 Then Exit Sub
            For Each item As IGisApplication.MenuItem In subItems
                If item.SubItems IsNot Nothing Then
                    Dim subSb As New StringBuilder
                    subSb.AppendFormat("create menu ""{0}"" as ", item.Name)
                    AddSubMenuItems(item.SubItems, subSb)
                    subSb.Remove(subSb.ToString.LastIndexOf(","), 1)
                    sb.AppendFormat("""{0}"" as ""{0}"",", item.Name)
                    ' Putting the nested statement first keeps the definition order correct at any
                    ' depth.
                    sb.Insert(0, subSb.ToString & " ")
                Else
                    If item.Typ <> IGisApplication.MenuItemTyp.Separator Then
                        sb.AppendFormat("""{0}"" ", item.Name)
                        ' An id is written only when it is non-zero. Separators get neither a name
                        ' nor an id.
                        If item.Id <> 0 Then sb.AppendFormat("id {0} ", item.Id)
                    End If
                    sb.Append(GetMenuItemCall(item) & ",")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Maps the item type to the handler clause of the menu entry. Separators yield the "(-"
        ''' entry text. Types not listed yield an empty string, so the entry has no handler.
        ''' </summary>
        Private Function GetMenuItemCall(item As IGisApplication.MenuItem) As String
            Dim menuCall As String = ""
            Select Case item.Typ
                Case IGisApplication.MenuItemTyp.Menu, IGisApplication.MenuItemTyp.Command
                    menuCall = "Calling RunDevMenu"
                Case IGisApplication.MenuItemTyp.Makro
                    menuCall = "Calling RunDevMakro"
                Case IGisApplication.MenuItemTyp.StaticLabelSelection
                    menuCall = "Calling StaticLabelSelection"
                Case IGisApplication.MenuItemTyp.StaticLabelWindow
                    menuCall = "Calling StaticLabelWindow"
                Case IGisApplication.MenuItemTyp.StaticLabelSettings
                    menuCall = "Calling StaticLabelSettings"
                Case IGisApplication.MenuItemTyp.Separator
                    menuCall = """(-"""
            End Select
            Return menuCall
        End Function

        Public Overrides Sub RunMenuCommand(cmdId As Integer)
            ' Id 0 is ignored. Other ids are run with error messages enabled.
            If cmdId <> 0 Then MiCommonGis.Execute("Run menu command id " & CStr(cmdId), True)
        End Sub

        ''' <summary>
        ''' Flattens the whole item tree below menuList(0) into one buttonpad statement. The
        ''' statement is stored in the BtnString global of the application named padName. It returns
        ''' False if storing fails.
        ''' </summary>
        Private Function InitToolStrip(padName As String, menuList As List(Of IGisApplication.MenuItem)) As Boolean
            Dim result As Boolean
            If menuList Is Nothing Then
                Return True
            Else
                Dim sb As New StringBuilder
                sb.AppendFormat("create buttonpad ""{0}"" as ", padName)
                For Each item As IGisApplication.MenuItem In menuList(0).SubItems
                    AddToolButton(item, sb)
                Next
                Try
                    MiCommonGis.GetMbApp(padName).SetGlobalVariable("BtnString", sb.ToString)
                    result = True
                Catch ex As Exception
                End Try
                Return result
            End If
        End Function

        Private Sub AddToolButton(item As IGisApplication.MenuItem, ByRef sb As StringBuilder)
            ' An item without both an icon id and an icon file gets no button, but its children
            ' are still visited below.
            If item.IconId > 0 AndAlso item.IconDll <> "" Then
                sb.Append("pushbutton ")
                If item.Id > 0 Then sb.AppendFormat("ID {0} ", item.Id)
                sb.AppendFormat("icon {0} File ""{1}"" ", item.IconId, item.IconDll)
                ' The tooltip text is written twice, separated by \n, inside one helpmsg.
                If item.ToolTip <> "" Then sb.AppendFormat("helpmsg ""{0}\n{0}"" ", item.ToolTip)
                sb.Append("calling RunDevBtnPad ")
            End If
            If item.SubItems IsNot Nothing AndAlso item.SubItems.Count > 0 Then
                For Each subItem As IGisApplication.MenuItem In item.SubItems
                    AddToolButton(subItem, sb)
                Next
            End If
        End Sub

        Public Function WindowHandle() As IntPtr
            Dim handleValue As String = MiEval("SystemInfo(9)")
            ' The evaluated result is parsed as a 32-bit integer. A non-numeric result throws
            ' FormatException.
            Return New IntPtr(Integer.Parse(handleValue))
        End Function

        Public Function GetMapperWindowId() As String
            Dim mapperId As String = Nothing
            ' Same search as FrontMapAlias, but the fallback uses WindowID with 1-based indexes
            ' and treats type "1" as a map, matching WindowInfo.Typ.
            If FrontWindowIsMap(mapperId) Then
                Return mapperId
            Else
                Dim winCount As Integer = Windows.Count
                For ix As Integer = 1 To winCount
                    mapperId = MiEval(String.Format("WindowID({0})", ix))
                    Dim winTyp As String = MiEval(String.Format("windowinfo({0}, {1})", mapperId, 3))
                    If winTyp = "1" Then Return mapperId
                Next
                Return Nothing
            End If
        End Function

        Public Function GetWinNum(winId As String) As Integer
            Dim winCount As Integer = Windows.Count
            ' Converts a window id into the 0-based number used by Window(). A result of 0 means
            ' either the first window or no match.
            For ix As Integer = 1 To winCount
                Dim id As String = MiEval(String.Format("WindowID({0})", ix))
                If id = winId Then Return ix - 1
            Next
            Return 0
        End Function

        Private Function FrontWindowIsMap(ByRef mapperId As String) As Boolean
            mapperId = Nothing
            Dim frontWinId As String = MiEval("FrontWindow()")
            ' FrontWindow() yields "0" when no window is open.
            If frontWinId <> "0" Then
                Dim winTyp As String = MiEval(String.Format("windowinfo(FrontWindow(), {0})", 3))
                If winTyp = "1" Then
                    mapperId = frontWinId
                    Return True
                End If
            End If
            Return False
        End Function

        Public Overrides Sub BrowseTables(ByVal lstTables As List(Of String))
            For Each tbl As String In lstTables
                ' Opens one browser window per table. Aliases are inserted unquoted, with error
                ' messages shown.
                MiDo("browse * from " & tbl, True)
            Next
        End Sub

        Public Function ExportWorkspace(ByVal fName As String, ByVal windowId As Integer) As Boolean
            ' The window id is used both as the window list and as the default window of the saved
            ' workspace. The method returns True whenever MiDo returns.
            MiDo(String.Format("Save MWS Window ({0}) DEFAULT {1} AS {2}", windowId, windowId, HandleQuotes(fName)))
            Return True
        End Function

        Public Sub ExportWorkspace(ByVal fName As String)
            MiDo(String.Format("Save Workspace As {0}", HandleQuotes(fName)))
        End Sub

        Public Function GetGlobalDisplayUnit() As String
            Return MiEval(String.Format("SessionInfo({0})", 2))
        End Function

        Public Function GetGlobalPaperUnit() As String
            Return MiEval(String.Format("SessionInfo({0})", 4))
        End Function

        Public Function GetLastException(ByVal cmd As String, ByVal ex As Exception) As Exception
            Return MiCommonGis.GetLastException(cmd, ex)
        End Function

        Public Function MiDo(ByVal kom As String, Optional ByVal showMsg As Boolean = True) As Boolean
            Return MiCommonGis.MiDo(kom, showMsg)
        End Function

        Public Function MiEval(ByVal kom As String, Optional ByVal showErrMsg As Boolean = True) As String
            Return MiCommonGis.MiEval(kom, showErrMsg)
        End Function

        Friend Sub CloseQueryTab()
            MiCommonGis.CloseQueryTab()
        End Sub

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

        ''' <summary>
        ''' The Common helper shared by every delegating member of this class and of its nested info
        ''' classes.
        ''' </summary>
        Private ReadOnly Property MiCommonGis As MapInfo.Common
            Get
                Return _MiCommonGis
            End Get
        End Property

        Public Overrides Sub SetDistanceUnit(ByVal unit As String)
            MiCommonGis.SetDistanceUnit("m")
        End Sub

        Public Sub SetTableBounds(tblName As String)
            MiCommonGis.SetTableBounds(tblName)
        End Sub

    End Class
End Namespace
