' Implements the MapInfo side of the GIS application contract by sending MapBasic statements and
' expressions to MapInfo through one Common instance, to which most members delegate. Wrappers for
' the window list, the table list, a single window and a single mapper are created on demand and
' cached in fields. Window(i) and Map(id) keep only one instance each and replace it when a
' different number or name is requested. Menus and button pads are not run here: they are built as
' MapBasic statement strings and stored in globals of a loaded MapBasic application. ShowSelection
' adds the current selection as a temporary layer to zoom onto it, and its Finally block always
' turns redraw back on.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared.Error

Namespace MapInfo
Partial Public Class Application
    Inherits BaseApplicationGis

    Public ReadOnly Property ApplicationPath As String
        Get
            Return MiCommonGis.ApplicationPath
        End Get
    End Property

    ''' <summary>
    ''' Resolved once and cached. The exact CynoDorName is tried first, then the first loaded
    ''' MapBasic application whose file name starts with it. If nothing matches, the field stays
    ''' Nothing and the search runs again on every access.
    ''' </summary>
    Private ReadOnly Property CynoDorApplicationName As String
        Get
            If _cynodorApplicationName Is Nothing Then
                Dim apps As Interop.MI17.DMBApplications = MI.MBApplications
                If CType(apps.Item(CynoDorName), Interop.MI17.DMapBasicApplication) IsNot Nothing Then
                    _cynodorApplicationName = CynoDorName
                Else
                    For Each app As Interop.MI17.DMapBasicApplication In apps
                        Dim appName As String = IO.Path.GetFileNameWithoutExtension(app.FullName)
                        If appName.StartsWithIC({CynoDorName}) Then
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
    ''' Backed by the MapBasic global DisableWindowHandler of the application that
    ''' CynoDorApplicationName resolves, so the flag is shared with that MapBasic program. A missing
    ''' application, a missing global or any exception makes the getter return False.
    ''' </summary>
    Public Overrides Property DisableWindowHandler As Boolean
        Get
            Try
                Dim app As Interop.MI17.DMapBasicApplication = MI.MBApplications.Item(CynoDorApplicationName)
                If app IsNot Nothing Then
                    Dim handlerGlobal As Interop.MI17.DMBGlobal = app.MBGlobals.Item("DisableWindowHandler")
                    If handlerGlobal IsNot Nothing AndAlso handlerGlobal.Value.ToBool Then
                        Return True
                    End If
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set
            ' Failures are swallowed: if the application or the global is absent, nothing is
            ' written and the caller sees no error.
            Try
                Dim app As Interop.MI17.DMapBasicApplication = MI.MBApplications.Item(CynoDorApplicationName)
                If app IsNot Nothing Then
                    Dim handlerGlobal As Interop.MI17.DMBGlobal = app.MBGlobals.Item("DisableWindowHandler")
                    If handlerGlobal IsNot Nothing Then
                        If Value Then
                            ' The global holds text, so "T" and "F" are written; the getter reads
                            ' the value back through ToBool.
                            handlerGlobal.Value = "T"
                        Else
                            handlerGlobal.Value = "F"
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overrides ReadOnly Property Windows As IGisApplication.IWindows
        Get
            ' Created once per Application and reused; WindowsInfo queries MapInfo on every
            ' access, so the cached wrapper never goes stale.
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

    Public Overrides ReadOnly Property ProjektWindowId As String
        Get
            ' Window(-1) drops the cached WindowInfo so that each Window(i) below is built from
            ' the current window list. The repeated Window(i) calls within one iteration then
            ' reuse that instance because its Num equals i.
            Window(-1)
            For i As Integer = 0 To Windows.Count - 1
                ' A mapper window whose close button is switched off counts as the project window.
                ' The first such window in window order is returned, and Nothing when there is
                ' none.
                If Window(i).Typ = IGisApplication.IWindow.WindowTyp.Mapper AndAlso Not Window(i).ShowCloseButton Then
                    Return Window(i).Id
                End If
            Next
            Return Nothing
        End Get
    End Property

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

    Public Overrides ReadOnly Property Tables As IGisApplication.ITables
        Get
            If _tblsInfo Is Nothing Then
                _tblsInfo = New TablesInfo(Me)
            End If
            Return _tblsInfo
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only one WindowInfo is cached. -1 clears it and returns Nothing. Any other number reuses the
    ''' cache when its Num matches and otherwise builds a new one. Values below 100 are zero-based
    ''' positions, larger values are window IDs. An ID-built instance reports its resolved position
    ''' as Num, so a request by ID never matches the cache and is rebuilt each time.
    ''' </summary>
    Public Overrides Function Window(ByVal winNum As Integer) As IGisApplication.IWindow
        If winNum = -1 Then
            _winInfo = Nothing
        ElseIf _winInfo Is Nothing OrElse _winInfo.Num <> winNum Then
            _winInfo = New WindowInfo(winNum, Me)
        End If
        Window = _winInfo
    End Function

    ''' <summary>
    ''' Both Map overloads share the single cached MapperInfo. Asking for another id or name
    ''' replaces it, so a reference a caller already holds stays bound to the earlier window.
    ''' </summary>
    Public Overrides Function Map(ByVal id As Integer) As IGisApplication.IMapper
        ' _id, not Id: a mapper cached by name has id 0 and its Id throws.
        If _maperInfo Is Nothing OrElse _maperInfo._id <> id Then
            _maperInfo = New MapperInfo(Me, id)
        End If

        Return _maperInfo
    End Function

    Public Overrides Function Map(ByVal mapperName As String) As IGisApplication.IMapper
        ' On an id-built mapper, Name evaluates the window title, so a lookup by name compares
        ' against that title.
        If _maperInfo Is Nothing OrElse _maperInfo.Name <> mapperName Then
            _maperInfo = New MapperInfo(Me, mapperName)
        End If

        Return _maperInfo
    End Function

    ''' <summary>
    ''' The front map is looked up only when nothing is cached. FrontMapAlias yields a window ID
    ''' string; a missing or non-numeric alias leaves id at 0 and the result Nothing. Once a mapper
    ''' is cached it is returned even after the front window changes.
    ''' </summary>
    Public Overrides Function CurrentMap() As IGisApplication.IMapper
        If _maperInfo Is Nothing Then
            Dim id As Integer = 0
            Integer.TryParse(FrontMapAlias(), id)
            If id > 0 Then
                Map(id)
            End If
        End If

        Return _maperInfo
    End Function

    Public Overrides Property CurrentMapAlias As String
        Get
            ' Computed once from CurrentMap().Id and then kept until the setter changes it.
            If _currentMapAlias Is Nothing Then
                Dim curMap As IGisApplication.IMapper = CurrentMap()
                If curMap IsNot Nothing Then
                    _currentMapAlias = curMap.Id.ToString()
                End If
            End If

            Return _currentMapAlias
        End Get
        Set
            ' A new non-empty value selects that mapper through Map, and Integer.Parse throws for
            ' non-numeric text. Nothing or empty clears the cached mapper, so the next read of the
            ' getter goes back to the front map window.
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
    ''' The front window wins when it is a mapper. Otherwise the first mapper in window order is
    ''' chosen, judged by WindowInfo.Typ, and Nothing is returned when none exists.
    ''' </summary>
    Public Overrides Function FrontMapAlias() As String
        Dim mapperAlias As String = Nothing
        If FrontWindowIsMap(mapperAlias) Then
            Return mapperAlias
        End If

        Dim prjwinBuilder As Integer = Windows.Count()
        If prjwinBuilder > 0 Then
            Window(-1)
            For windowIndex As Integer = 0 To prjwinBuilder - 1
                Dim WinInfo As IGisApplication.IWindow = Window(windowIndex)
                If WinInfo.Typ = IGisApplication.IWindow.WindowTyp.Mapper Then
                    Return WinInfo.Id
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Steps: check that a mappable selection exists, switch redraw off, add the selection as a
    ''' layer and zoom to its extent, remove it again, bring the mapper to the front, then zoom out
    ''' to a minimum width if the current zoom is smaller. InfoException leaves the method when the
    ''' selection is empty or not mappable; the Finally block still runs.
    ''' </summary>
    Public Overrides Function ShowSelection(ByVal mapId As String, ByVal minZoom As Double) As Boolean
        Dim kom As String
        Dim hasGeoms As Boolean
        Dim addToSelectionstableSuccess As Boolean
        Dim frontWinName As String = ""
        Dim zoomLevelCur As String = "0"
        Dim exportFile = IO.Path.Combine(Globals.TempPath, "tmpShowSelection.TAB")

        Try
            Dim selTableName As String = MiEval($"SelectionInfo({1})")
            Dim selectedRecCount As Integer = CInt(MiEval($"SelectionInfo({3})"))
            ' An empty selection throws before any map state has changed.
            If selectedRecCount < 1 Then
                Throw New InfoException("Keine Auswahl gefunden!")
            End If

            kom = $"TableInfo({selTableName}, {5})"
            ' TableInfo attribute 5 of the selection's base table is read as a boolean; False
            ' aborts with an InfoException.
            hasGeoms = MiEval(kom).ToBool()
            If Not hasGeoms Then
                Throw New InfoException("Die Auswahl ist nicht kartierbar!")
            End If

            If StringExtensions.IsNotEmpty(mapId) Then
                ' With a map ID the Set Map commands name that window. With none, the window
                ' clause stays empty and MapBasic applies them to the front map window.
                frontWinName = $"Window {mapId}"
            End If
            MiDo($"set map {frontWinName} redraw off")

            ' A selection from a table whose name starts with "cosmetic" (in any case) is first
            ' committed to tmpShowSelection.TAB in the temp path, reopened as tmpShowSelection and
            ' selected again, so the added layer rests on a real table. The Close Table before it
            ' clears any leftover table of that name.
            If Left(LCase(selTableName), 8) = "cosmetic" Then
                MiDo($"Close Table tmpShowSelection")
                addToSelectionstableSuccess = True
                kom = $"Commit Table Selection As {HandleQuotes(exportFile)} "
                kom += $"Open Table {HandleQuotes(exportFile)} As tmpShowSelection "
                kom += $"Select * from tmpShowSelection "
                MiDo(kom)
            End If
            ' The selection layer exists only to zoom to its whole extent. Afterwards it is taken
            ' out again: in the cosmetic case by closing the temporary table, otherwise by
            ' removing layer 1, the layer the zoom clause also names.
            MiDo($"Add Map {frontWinName} Layer selection Set Map Zoom Entire Layer 1")
            If addToSelectionstableSuccess Then
                MiDo($"Close Table tmpShowSelection")
            Else
                MiDo($"remove map {frontWinName} layer 1")
            End If

            If String.IsNullOrEmpty(mapId) Then
                mapId = GetMapperWindowId()
            End If

            If Not String.IsNullOrEmpty(mapId) Then
                If mapId <> "0" Then
                    ' For a mapper window the distance unit is set to m, its current zoom
                    ' (MapperInfo attribute 1) is read, and the window is brought to the front
                    ' without error messages. A mapId of "0", or a window that is not a mapper,
                    ' leaves zoomLevelCur at "0", and the zoom step below is then skipped.
                    If Window(CInt(mapId)).Typ = IGisApplication.IWindow.WindowTyp.Mapper Then
                        MiDo("Set Distance Units " & HandleQuotes("m") & " ")
                        zoomLevelCur = MI().Eval($"MapperInfo({mapId}, {1})") 'hier werden die Zoomlevels richtig behandelt
                        MiDo("Set Window " & mapId & " FRONT", False) 'disableerrormsg
                    End If
                End If
            End If
            If selectedRecCount = 1 Then
                ' A single selected point has no extent, so the zoom level is forced to 1; with a
                ' minZoom below 1 this always leads to a zoom-out to 60 m.
                If MiEval("selection.obj", False) = "Point" Then
                    zoomLevelCur = "1"
                End If
            End If

            Dim zoomLevel As Double = Double.Parse(zoomLevelCur, Globals.CultureInfoEn)
            ' The derived minimum applies only when the caller passes a minZoom below 1. For
            ' example, with minZoom 0 a current zoom of 10 gives 60. A zoom of 120 gives 20 *
            ' sqrt(100) + 60 = 260, and the map is zoomed to 260 m. A zoom of 500 gives 1, and
            ' nothing changes.
            If zoomLevel > 0 Then
                If minZoom < 1 Then
                    If zoomLevel < 20 Then
                        minZoom = 60
                    ElseIf zoomLevel < 490 Then
                        minZoom = ((20 * ((zoomLevel - 20) ^ (1 / 2))) + 60)
                    Else
                        minZoom = 1 'schnellerence zeichnen der auswahl
                    End If
                End If
                If zoomLevel < minZoom Then
                    ' Replacing the comma with a dot keeps the number valid in MapBasic even when
                    ' the current culture formats it with a comma.
                    MI.Do("Set Map " & frontWinName & " Zoom " & minZoom.ToString().Replace(",", ".") & " Units " & HandleQuotes("m"))
                End If
            End If
            ShowSelection = True
        Finally
            ' Runs after a thrown InfoException too, so redraw never stays off. The method returns
            ' True only when every step completed.
            MiDo($"Set Map {frontWinName} Redraw ON", False)
            CloseQueryTab()
        End Try
    End Function

    Public Overrides Function ShowSelection(ByVal mapId As String) As Boolean
        Return ShowSelection(mapId, 1) '1 = Zoom so angepasst dass eine auswahl denn kompletten Bildrand nicht verschwindet
    End Function

    Public Overrides Sub ShowMinus()
        'show minus
        Dim winId As String = GetMapperWindowId()
        If Not winId.IsNull Then
            ' MapperInfo(id, 1) is the current zoom width, so doubling it shows an area twice as
            ' wide; ShowPlus halves it instead. Nothing happens when no mapper window can be
            ' found.
            MiDo(String.Format("set map window {0} zoom (mapperinfo({1}, 1) * 2) Update window {2}", winId, winId, winId))
        End If
    End Sub

    Public Overrides Sub ShowPlus()
        Dim winId As String = GetMapperWindowId()
        If Not winId.IsNull Then
            MiDo(String.Format("set map window {0} zoom (mapperinfo({1}, 1) / 2) Update window {2}", winId, winId, winId))
        End If
    End Sub

    ''' <summary>
    ''' Builds one MapBasic "create menu" statement from menuList(0).SubItems. Submenus get their
    ''' own create menu statements placed in front of it. menuList must have a first element that
    ''' yields at least one comma, because the last comma is removed by index.
    ''' </summary>
    Public Overrides Function InitMenu(ByVal rootMenu As String, ByVal menuList As List(Of IGisApplication.MenuItem)) As Boolean
        If menuList Is Nothing Then
            Return True
        End If

        Dim btnBuilder As New Text.StringBuilder()
        btnBuilder.AppendFormat("create menu ""{0}"" as ", rootMenu)
        AddSubMenuItems(menuList(0).SubItems, btnBuilder)
        btnBuilder.Remove(btnBuilder.ToString().LastIndexOf(","), 1)

        Try
            ' Button pad failures are ignored, so the menu string is still stored.
            InitToolStrip(rootMenu, menuList)
        Catch
        End Try

        Try
            ' The MapBasic application must be loaded under the rootMenu name. The statement is
            ' only stored in its MenuString global, not executed here. Any exception is logged and
            ' the function then returns False.
            Dim app As Interop.MI17.DMapBasicApplication = MI.MBApplications.Item(rootMenu)
            If app IsNot Nothing Then
                Dim MenuString As Interop.MI17.DMBGlobal = app.MBGlobals.Item("MenuString")
                If MenuString IsNot Nothing Then
                    MenuString.Value = btnBuilder.ToString()
                End If
            End If

            InitMenu = True
        Catch ex As Exception
            Globals.Protocol.Write(ex)
        End Try
    End Function

    ''' <summary>
    ''' An item with sub-items becomes an entry like "Tools" as "Tools", and its own create menu
    ''' statement is inserted at the start of sb. For example, an Item named Open with id 5 followed
    ''' by a separator gives the entries "Open" id 5 Calling RunDevMenu,"(-", before the trailing
    ''' comma is removed.
    ''' </summary>
    Private Sub AddSubMenuItems(ByVal subItems As List(Of IGisApplication.MenuItem), ByRef sb As Text.StringBuilder)
        If subItems IsNot Nothing AndAlso subItems.Count <> 0 Then
            For Each item As IGisApplication.MenuItem In subItems
                If item.SubItems IsNot Nothing Then
                    Dim btnBuilder As New Text.StringBuilder()
                    btnBuilder.AppendFormat("create menu ""{0}"" as ", item.Name)
                    AddSubMenuItems(item.SubItems, btnBuilder)
                    btnBuilder.Remove(btnBuilder.ToString().LastIndexOf(","), 1)
                    sb.AppendFormat("""{0}"" as ""{0}"",", item.Name)
                    ' Inserting at position 0 puts the submenu definition ahead of the statement
                    ' that refers to it, and deeper levels end up in front of their parents.
                    sb.Insert(0, btnBuilder.ToString() & " ")
                Else
                    If item.Typ <> IGisApplication.MenuItemTyp.Seperator Then
                        sb.AppendFormat("""{0}"" ", item.Name)
                        If item.Id <> 0 Then
                            sb.AppendFormat("id {0} ", item.Id)
                        End If
                    End If

                    ' Separators contribute no name or id, only the "(-" literal returned by
                    ' GetMenuItemCall and a comma.
                    sb.Append(GetMenuItemCall(item) & ",")
                End If
            Next
        End If
    End Sub

    Private Function GetMenuItemCall(ByVal item As IGisApplication.MenuItem) As String
        ' Types not listed here leave the call empty, and their entry then carries no Calling
        ' clause.
        GetMenuItemCall = ""
        Select Case item.Typ
            Case IGisApplication.MenuItemTyp.Item, IGisApplication.MenuItemTyp.Root
                GetMenuItemCall = "Calling RunDevMenu"
            Case IGisApplication.MenuItemTyp.Macro
                GetMenuItemCall = "Calling RunDevMakro"
            Case IGisApplication.MenuItemTyp.LabelSelectionMenu
                GetMenuItemCall = "Calling StaticLabelSelection"
            Case IGisApplication.MenuItemTyp.LabelWindowMenu
                GetMenuItemCall = "Calling StaticLabelWindow"
            Case IGisApplication.MenuItemTyp.LabelSeetingsMenu
                GetMenuItemCall = "Calling StaticLabelSettings"
            Case IGisApplication.MenuItemTyp.Seperator
                GetMenuItemCall = """(-"""
        End Select
    End Function

    Public Overrides Sub RunMenuCommand(ByVal cmdId As Integer)
        ' Id 0 means the item has no MapInfo command, so nothing is executed.
        If cmdId = 0 Then Exit Sub
        MiCommonGis.Execute("Run menu command id " & cmdId, True)
    End Sub

    ''' <summary>
    ''' Walks every nested sub-item of menuList(0) and stores the resulting "create buttonpad"
    ''' statement in the BtnString global of the application named padName. Returns False when
    ''' storing fails.
    ''' </summary>
    Private Function InitToolStrip(ByVal padName As String, ByVal menuList As List(Of IGisApplication.MenuItem)) As Boolean
        If menuList Is Nothing Then
            Return True
        End If

        Dim btnBuilder As New Text.StringBuilder()
        btnBuilder.AppendFormat("create buttonpad ""{0}"" as ", padName)

        For Each childItem As IGisApplication.MenuItem In menuList(0).SubItems
            AddToolButton(childItem, btnBuilder)
        Next
        Try
            Dim app As Interop.MI17.DMapBasicApplication = MI.MBApplications.Item(padName)
            If app IsNot Nothing Then
                Dim MenuString As Interop.MI17.DMBGlobal = app.MBGlobals.Item("BtnString")
                If MenuString IsNot Nothing Then
                    MenuString.Value = btnBuilder.ToString()
                End If
            End If

            InitToolStrip = True
        Catch ex As Exception
        End Try
    End Function

    Private Sub AddToolButton(ByVal item As IGisApplication.MenuItem, ByRef sb As Text.StringBuilder)
        ' Items without both an icon ID and an icon DLL add no button, but their children are
        ' still visited, so nested menus flatten into one pad.
        If item.IconId > 0 AndAlso item.IconDll <> "" Then 'Icon dll wir pro App gesetzt
            sb.Append("pushbutton ")
            If item.Id > 0 Then
                sb.AppendFormat("ID {0} ", item.Id)
            End If
            sb.AppendFormat("icon {0} File ""{1}"" ", item.IconId, item.IconDll)
            If item.ToolTip <> "" Then
                ' The ToolTip text is written twice, joined by \n.
                sb.AppendFormat("helpmsg ""{0}\n{0}"" ", item.ToolTip)
            End If
            sb.Append("calling RunDevBtnPad ")
        End If
        If item.SubItems IsNot Nothing AndAlso item.SubItems.Count > 0 Then
            For Each childItem As IGisApplication.MenuItem In item.SubItems
                AddToolButton(childItem, sb)
            Next
        End If
    End Sub

    Public Function WindowHandle() As IntPtr
        ' SystemInfo(9) is parsed as a 32-bit integer before it is wrapped into an IntPtr.
        Dim hWnd As String = MiEval("SystemInfo(9)")
        Return New IntPtr(Integer.Parse(hWnd))
    End Function

    Public Function GetMapperWindowId() As String
        Dim mapperAlias As String = Nothing
        ' The front window is preferred. Otherwise windows are scanned by one-based WindowID, and
        ' the first with windowinfo attribute 3 equal to "1", the code WindowInfo.Typ maps to
        ' Mapper, is returned. The result is Nothing when none is found.
        If FrontWindowIsMap(mapperAlias) Then
            Return mapperAlias
        End If

        Dim prjwinBuilder As Integer = Windows.Count
        For windowIndex As Integer = 1 To prjwinBuilder
            mapperAlias = MiEval($"WindowID({windowIndex})")
            If MiEval($"windowinfo({mapperAlias}, {3})") = "1" Then
                Return mapperAlias
            End If
        Next

        Return Nothing
    End Function

    Public Function GetWinNum(ByVal winId As String) As Integer
        ' Returns the zero-based position of the window with that ID. A missing ID also yields 0,
        ' the same value as the first window.
        For i As Integer = 1 To Windows.Count
            If MiEval($"WindowID({i})") = winId Then
                Return i - 1
            End If
        Next
        Return 0
    End Function

    Private Function FrontWindowIsMap(ByRef mapperId As String) As Boolean
        ' mapperId is reset first, so callers get Nothing whenever the result is False.
        mapperId = Nothing

        Dim winId As String = MiEval($"FrontWindow()")

        ' A FrontWindow() result of "0" is treated as no front window.
        If winId <> "0" AndAlso MiEval($"windowinfo(FrontWindow(), {3})") = "1" Then
            mapperId = winId
            Return True
        End If

        Return False
    End Function

    Public Overrides Sub BrowseTables(ByVal lstTables As List(Of String))
        For Each Table As String In lstTables
            ' Opens one browser per table, with the name inserted into the statement as given.
            MiDo("browse * from " & Table)
        Next Table
    End Sub

    Public Function ExportWorkspace(ByVal fName As String, ByVal windowId As Integer) As Boolean
        'Save Global Printer Settings (Active Profile) Save MWS Window (1) as C:\toto.mws Type DEFAULT
        MI.Do($"Save MWS Window ({windowId}) DEFAULT {windowId} AS {HandleQuotes(fName)}")
        Return True
    End Function

    Public Sub ExportWorkspace(ByVal fName As String)
        MI.Do($"Save Workspace As {HandleQuotes(fName)}")
    End Sub

    Public Function GetGlobalDisplayUnit() As String
        Return MI.Eval($"SessionInfo({2})")
    End Function

    Public Function GetGlobalPaperUnit() As String
        Return MI.Eval($"SessionInfo({4})")
    End Function

    'Überloading MiEval und MiDo
    Public Function GetLastException(ByVal cmd As String, ByVal ex As Exception) As Exception
        Return MiCommonGis.GetLastException(cmd, ex)
    End Function

    ''' <summary>
    ''' These wrappers pass commands and expressions on to Common; the overloads with a boolean pass
    ''' that flag along unchanged.
    ''' </summary>
    Public Function MiDo(ByVal kom As String) As Boolean
        Return MiCommonGis.MiDo(kom)
    End Function

    Public Function MiDo(ByVal kom As String, ByVal showMsg As Boolean) As Boolean
        Return MiCommonGis.MiDo(kom, showMsg)
    End Function

    Public Function MiEval(ByVal kom As String) As String
        Return MiCommonGis.MiEval(kom)
    End Function

    Public Function MiEval(ByVal kom As String, ByVal showErrMsg As Boolean) As String
        Return MiCommonGis.MiEval(kom, showErrMsg)
    End Function

    Friend Sub CloseQueryTab()
        MiCommonGis.CloseQueryTab()
    End Sub

    ''' <summary>
    ''' The raw MapInfo COM object. Callers using MI().Do or MI().Eval go past Common's MiDo/MiEval
    ''' wrappers.
    ''' </summary>
    Private Function MI() As Interop.MI17.MapInfoApplication
        Return MiCommonGis.GetMI
    End Function

    Public Overrides Function Execute(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As Boolean
        Return MiCommonGis.Execute(command, showErrMsg)
    End Function

    Public Overrides Function ExecuteScalar(ByVal command As String, Optional ByVal showErrMsg As Boolean = True) As String
        Return MiCommonGis.ExecuteScalar(command, showErrMsg)
    End Function

    Public Overrides Function HandleQuotes(ByVal val As String) As String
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
    ''' One Common per Application. Every MapInfo command of this class and of its nested wrappers
    ''' ends up here or at the object returned by MI().
    ''' </summary>
    Private _MiCommonGis As New Common
    Private ReadOnly Property MiCommonGis As Common
        Get
            Return _MiCommonGis
        End Get
    End Property

    Public Overrides Sub SetDistanceUnit(ByVal unit As String)
        MiCommonGis.SetDistanceUnit("m") 'MapInfo kann nich in Millimeter
    End Sub

    Public Sub SetTableBounds(ByVal tblName As String)
        MiCommonGis.SetTableBounds(tblName)
    End Sub

End Class
End Namespace
