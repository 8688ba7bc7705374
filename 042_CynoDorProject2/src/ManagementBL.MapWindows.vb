' Builds MapInfo map windows from the project's groups and restores table styling. AddGroupToMap
' turns a group's mappable tables into one GroupLayer clause. It either opens a new map window or
' adds the layer to the front map window, then applies table styles, stored map settings and
' enhanced rendering. When no window exists yet, an empty temporary native table first provides a
' map window in the right coordinate system. NewMainWindow loads a group collection and feeds
' every group through AddGroupToMap, so only the first group creates a map. The methods share the
' Gis, Groups and GroupCollection members. Redraw is switched back on and progress bars re-enabled
' in Finally blocks.
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Diagnostics.CodeAnalysis
Imports System.Diagnostics.Eventing.Reader
Imports System.IO
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.MVVM
Imports CynoDor.Extensions
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.Management.Client.AppBase.ViewModel.MainWindow
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Attributes
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project2.ConfigTables
Imports CynoDor.Project2.ConflictManagement.ViewModel

Partial Public Class ManagementBL

    Partial Private Class WindowSortTable
        ''' <summary>
        ''' The table to sort, with its window position, order value and owning group.
        ''' </summary>
        Public Property Table As ConflictManagement.ViewModel.TableVM
        Public Property WindowPos As Integer
        Public Property Order As Integer
        Public Property Group As Group
    End Class
    ''' <summary>
    ''' Treats two entries as the same when their tables share a Name, so the positions, order and
    ''' group are ignored when removing duplicates.
    ''' </summary>
    Private Class WindowSortTableComparer
        Implements IEqualityComparer(Of WindowSortTable)
        Public Function Equals(x As WindowSortTable, y As WindowSortTable) As Boolean Implements IEqualityComparer(Of WindowSortTable).Equals
            If x Is Nothing AndAlso y Is Nothing Then
                Return True
            ElseIf (x Is Nothing AndAlso Not y Is Nothing) OrElse (Not x Is Nothing AndAlso y Is Nothing) Then
                Return False
            End If

            ' VB string equality treats Nothing and "" as equal, which matches GetHashCode mapping
            ' a Nothing name to "".
            If x.Table.Name = y.Table.Name Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function GetHashCode(obj As WindowSortTable) As Integer Implements IEqualityComparer(Of WindowSortTable).GetHashCode
            Return If(obj.Table.Name, "").GetHashCode()
        End Function
    End Class

#Region "Neu"

    ''' <summary>
    ''' Fügt eine Gruppe auf der Karte hinzu
    ''' </summary>
    ''' <param name="grp"></param>
    Private Sub AddGroupToMap(grp As Group)
        ' Defaults to adding into an existing map window instead of creating a new one.
        AddGroupToMap(grp, False)
    End Sub
    ''' <summary>
    ''' NEU
    ''' Fügt eine Gruppe auf der Karte hinzu
    ''' </summary>
    ''' <param name="grp"></param>
    ''' <param name="newMap"></param>
    Private Sub AddGroupToMap(grp As Group, newMap As Boolean)
        ' Defaults to honouring the user's saved group order when positioning the group layer.
        AddGroupToMap(grp, newMap, True)
    End Sub

    ''' <summary>
    ''' Loads the Group navigation reference so that value.Group can be read afterwards;
    ''' GetMapSettings calls this inside its filter.
    ''' </summary>
    Private Function LoadGroupMetaDataGroup(value As GroupMetaData) As GroupMetaData
        value.GroupReference.LazyLoad()
        Return value
    End Function

    ''' <summary>
    ''' NEU
    ''' </summary>
    ''' <param name="grp">Gruppe, die auf die MapInfo Karte hinzugefügt werden soll</param>
    ''' <param name="newMap">Neue Karte (vorhandene Karte wird überschrieben)</param>
    Private Sub AddGroupToMap(grp As Group, newMap As Boolean, useUserDefinedOrder As Boolean, Optional newgrp As Boolean = False)
        ' Stays Nothing unless a new map window is created, so stored map settings are only
        ' applied to new maps.
        Dim mapSetting As String = Nothing
        Dim UseEnhancedRendering As Boolean = Globals.AppInfo.UseEnhancedRendering
        Dim isnewmap = newMap
        Dim groupname As String = grp.DisplayName
        'sortieren anhand des Suchindex
        Dim sorted As List(Of Table) = grp.Table.OrderBy(Function(t) t.Order).Select(Function(t) t) _
                .Where(Function(t) t.AddMap And t.TableExists).ToList()

        ' With no mappable table nothing is sent to MapInfo, and redraw is never switched off.
        If sorted.Count < 1 Then Exit Sub

        'Alle Tabellen zu einer Gruppe
        Dim mapContent As String = $"GroupLayer({groupname.Quote()}, {sorted.Select(Function(t) t.DisplayName).ToArray().Join(",")})"
        Dim mapName As String = mapContent
        Try
            ' With windows open, redraw is only suppressed here for a new group; otherwise it is
            ' switched off later, just before the Add Map.
            If Gis.GisApplication.Windows.Count > 0 Then
                If newgrp Then
                    Gis.GisApplication.Execute("Set Map Redraw Off", True)
                End If
            Else
                ' No window is open, so a map window is created from an empty temporary table in
                ' the coordinate system of the first mappable table.
                For Each t As Table In sorted
                    Dim tbl As IGisData.ITable = Gis.GisData.Table(t.DisplayName)
                    If Not tbl.Mappable Then
                        Continue For
                    End If

                    Dim tmpname = Path.Combine(Globals.Info.TempPath, $"{"tmpTableMap"}.tab")
                    'Tabelle anlegen
                    Gis.GisApplication.Execute($"Create Table {"tmpTableMap"} (ID integer) File {tmpname.Quote()} Type Native", True)
                    'Kartenfenster erstellen
                    Gis.GisApplication.Execute($"Create Map For {"tmpTableMap"} {tbl.CoordSysString}", True)
                    'Leere Tabelle zulassen
                    Gis.GisApplication.Execute($"Open Table {tmpname.Quote()}", True)
                    mapSetting = GetMapSettings(grp)

                    Gis.GisApplication.Execute($"Map From {"tmpTableMap"}", True)
                    ' The map command that follows also drops the temporary table once the group
                    ' layer is placed.
                    mapName = mapContent & $" Drop Table {"tmpTableMap"}"

                    'disable mainwindow
                    Gis.GisApplication.Execute($"Set Map Redraw Off", True)
                    DisableMainWindow()
                    ' Only the first mappable table is needed to establish the window.
                    Exit For

                Next t
            End If
        Catch ex As Exception

        End Try
        Try
            ' The existence check is skipped when a new map is requested, which forces the "Map
            ' From" branch.
            Dim mapwin As Boolean = False
            If newMap = False Then
                mapwin = MapWindowExists()
            End If
            Dim cmd As String = ""
            Try
                If mapwin AndAlso newMap = False Then
                    If newgrp = False Then
                        Gis.GisApplication.Execute($"Set Map Redraw Off", True)
                    End If
                    cmd = $"Add Map {mapName}"
                    Dim cmd_ungroup As String = ""
                    If Groups.IsNotNull() Then
                        ' The group layer is added to the front window, so its ID is read to
                        ' inspect that window's existing group layers.
                        Dim win As Integer = CInt(MapInfoGis.MiEval("FrontWindow()", True))
                        'bestimmen, wie viele Gruppen im selben Kartenfenster geöffnt sind
                        Dim ggroups As IGisApplication.IMapper.IGroupLayers = Gis.GisApplication.Map(win).GroupLayers
                        ' Joins the collection's groups with the group layer names already in the
                        ' window; gcount counts those that are not this group.
                        Dim dupl As List(Of Group) = (From pg As Group In Groups Join mg As String In ggroups.Names() On pg.DisplayName Equals mg Select pg).ToList()
                        Dim gcount As Integer = (From gr As Group In dupl Where Not gr.GroupID = grp.GroupID Select gr.GroupID).Count()
                        If gcount <> 0 Then
                            ' When another collection group is already shown here, an Ungroup for
                            ' this group's name is put in front of the Add Map.
                            cmd_ungroup = $" Set Map Window {win} GroupLayer {groupname.Quote()} Ungroup"
                        End If
                    End If
                    'Set PosWitinGroup
                    Dim lastgroup As String = (UserAppDataBL.GetUserAppData(Globals.AppInfo.User,
                                                                   UserAppDataKey.GroupWithOrderNrOpen,
                                                                   ApplicationNameKey.Project2
                                      ).FirstOrDefault())
                    If useUserDefinedOrder AndAlso lastgroup.IsNotEmpty Then
                        Dim gr As List(Of Guid) = lastgroup.Split(";"c).Where(Function(g) Not String.IsNullOrEmpty(g)) _
                                                         .Select(Function(g) New Guid(g)) _
                                                         .ToList()
                        ' For saved "a;b;c" with this group as b, IndexOf gives 1 and the position
                        ' is 2. A group that is not listed gives -1+1=0, which is clamped to
                        ' position 1.
                        Dim GrPos As Integer = gr.IndexOf(grp.GroupID) + 1
                        If GrPos < 1 Then GrPos = 1
                        If cmd_ungroup.IsNotEmpty Then
                            ' Ungroup, add and reorder are sent together as one command string, in
                            ' that order.
                            cmd = $"{cmd_ungroup} {cmd} Set Map Window FrontWindow() Order GroupLayers 1 DestGroupLayer 0 Position {GrPos}"
                        Else
                            cmd &= $" Set Map Window FrontWindow() Order GroupLayers 1 DestGroupLayer 0 Position {GrPos}"
                        End If
                    ElseIf cmd_ungroup.IsNotEmpty Then
                        cmd = $"{cmd_ungroup} {cmd}"
                    End If
                Else
                    ' A new map window gets this group's stored settings, applied after the map is
                    ' built.
                    mapSetting = GetMapSettings(grp)

                    cmd = $"Map From {mapName}"
                End If
                Gis.GisApplication.Execute(cmd, True)
                If isnewmap Then
                    'disable mainwindow
                    DisableMainWindow()
                End If
            Catch ex As Exception
                ' The failing command text is logged, and styling still continues below.
                Globals.Info.Protocol.Write(New Exception($"MIError: {cmd}", ex))
            End Try
            ' Styles are applied even if the map command failed.
            SetTableStyle(grp)
            If Not String.IsNullOrEmpty(mapSetting) Then
                Dim mn As String = MapInfoGis.MiEval("mapperinfo(Frontwindow(),17)", True)
                ' The stored settings are only applied when they contain the value MapInfo reports
                ' for the front map window.
                If mapSetting.Contains(mn) Then
                    cmd = $"Set Map {mapSetting}"
                    Try
                        Gis.GisApplication.Execute(cmd, True)
                    Catch ex As Exception
                        Globals.Info.Protocol.Write(New Exception($"MIError: {cmd}", ex))
                    End Try
                End If

            End If
            If UseEnhancedRendering Then
                Try
                    Gis.GisApplication.Execute($"Set Window Frontwindow() Enhanced on", True)
                Catch ex As Exception
                    Globals.Info.Protocol.Write(New Exception($"MIError: {cmd}", ex))
                End Try

            End If
        Finally
            ' Runs even when an earlier step threw, so redraw is not left switched off; a failure
            ' here is ignored, so progress bars are still re-enabled.
            Try
                Gis.GisApplication.Execute("Set Map Redraw On", True)
            Catch ex As Exception

            End Try

            Gis.GisApplication.Execute("Set Progressbars On", True)
        End Try


    End Sub

    ''' <summary>
    ''' Returns True as soon as any open window is a map window, and False when there are no
    ''' windows.
    ''' </summary>
    Private Function MapWindowExists() As Boolean
        Dim e As Integer = Gis.GisApplication.Windows.Count
        If e > 0 Then
            Gis.GisApplication.Window(-1)
            For i As Integer = 0 To e - 1
                If Gis.GisApplication.Window(i).Typ = IGisApplication.IWindow.WindowTyp.Map Then
                    Return True
                End If
            Next i
        End If
        Return False
    End Function

#End Region


#Region "ehemals Codemodule"

#Region "Tabellen Metadaten"
    ''' <summary>
    ''' Stellt den ursprünglichen Zustand der Tabellen im GAS wieder her
    ''' </summary>
    Public Sub RestoreDefaultTableStyle()
        ' Commands go through a WorkspaceLoader, which gathers errors so that they are reported
        ' once after the loop.
        Dim loader As New WorkspaceLoader(Gis)
        RefreshGroups(Groups)

        ' Only mappable tables with a stored Style are reset; the groups are refreshed first so
        ' the table list is current.
        For Each tbl As Table In (From t As Table In Groups.GetTables() Where t.IsMappable AndAlso Not String.IsNullOrEmpty(t.Style))
            Try
                Dim style As String = tbl.Style
                Dim cmd As String = $"Set Map Layer {tbl.DisplayName.Quote} {style}"
                loader.RunRepairWorkspaceCommand(cmd)
            Catch ex As Exception
                ' A table that fails is logged and skipped, so the remaining tables are still
                ' restyled.
                Globals.Info.Debug.Write(New Exception($"Fehler bei der Darstellung der Tabelle {tbl.DisplayName.Highlight}: ", ex), "RestoreDefaultTableStyle")
            End Try
        Next
        If Not String.IsNullOrEmpty(loader.ErrorMessage.Description) Then
            Client.Helper.ShowMessageDetails("", loader.ErrorMessage.Description, loader.ErrorMessage.Details, loader.ErrorMessage.Footer)
        End If
    End Sub  'RestoreDefaultTableStyle

    ''' <summary>
    ''' Applies each map table's default style for the current user; a table with an empty style
    ''' keeps its current look.
    ''' </summary>
    Private Sub SetTableStyle(grp As Group)
        Dim loader As New WorkspaceLoader(Gis)
        For Each tbl As Table In (From t As Table In grp.Table Where t.AddMap)
            Try
                Dim style As String = tbl.GetDefaultStyle(Globals.AppInfo.User)
                If Not String.IsNullOrEmpty(style) Then
                    Dim cmd As String = $"Set Map Layer {tbl.DisplayName.Quote} {style}"
                    loader.RunRepairWorkspaceCommand(cmd)
                End If
            Catch ex As Exception
                Globals.Info.Debug.Write(New Exception($"Fehler bei der Darstellung der Tabelle {tbl.DisplayName.Highlight}: ", ex), "SetTableStyle")
            End Try
        Next
        ' Errors gathered by the loader are shown once, after all tables were tried.
        If Not String.IsNullOrEmpty(loader.ErrorMessage.Description) Then
            Client.Helper.ShowMessageDetails("", loader.ErrorMessage.Description, loader.ErrorMessage.Details, loader.ErrorMessage.Footer)
        End If
    End Sub
#End Region

#Region "GroupCollection"
    ''' <summary>
    ''' Reads the user's collection named "Standard", which GetMapSettings uses as a fallback source
    ''' of map settings; the data store is disposed by the Using block.
    ''' </summary>
    Private Function GetDefaultCollection() As GroupCollection
        Dim gc As GroupCollection
        Using pmgr As ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL
            gc = pmgr.GetGroupCollection("Standard", Globals.AppInfo.User.UserID)
        End Using
        Return gc

    End Function

    Public Sub NewMainWindow(management As ProjektManagementDataStoreBL,
                             groupCollectionName As String)
        ' The collection is resolved for the current user and the UserGrp member before the groups
        ' are refreshed from it.
        GroupCollection = management.GetGroupCollection(groupCollectionName, Globals.AppInfo.User, UserGrp)
        RefreshGroups(management)

        Gis.GisApplication.Window(-1)
        Try
            Dim windows As Integer = Gis.GisApplication.Windows.Count
            If windows > 0 Then
                Gis.GisApplication.CurrentMapAlias = Nothing
                For i As Integer = 0 To windows - 1
                    If Gis.GisApplication.Window(i).Typ = IGisApplication.IWindow.WindowTyp.Map Then
                        If Not Gis.GisApplication.Window(i).ShowCloseButton Then
                            Gis.GisApplication.Window(i).Name = Nothing 'Damit ein Map X geschlossen werden kann
                        End If
                        Gis.GisApplication.Window(i).ShowCloseButton = True

                    End If
                Next i
            End If

            ' Only the first group creates a new map; all later groups are added to it, ignoring
            ' the saved user order.
            Dim isnewmap As Boolean = True

            For Each grp As Group In Groups
                AddGroupToMap(grp, isnewmap, False)
                isnewmap = False
            Next grp

            Gis.GisApplication.CurrentMapAlias = Nothing
            Try
                ' The collection's saved window size and map settings are applied to the current
                ' map after all groups are placed.
                If Not GroupCollection Is Nothing Then
                    Dim mapid As Integer = Gis.GisApplication.CurrentMap.Id
                    If Not String.IsNullOrEmpty(GroupCollection.MapSize) Then
                        Gis.GisApplication.Execute($"Set Window {mapid} {GroupCollection.MapSize}", True)
                    End If
                    If Not String.IsNullOrEmpty(GroupCollection.MapSettings) Then
                        Gis.GisApplication.Execute($"Set Map Window {mapid} {GroupCollection.MapSettings}", True)
                    End If
                End If
            Catch ex As Exception
                Globals.Info.Debug.Write(ex, "NewMainWindow")
            End Try


            Gis.GisApplication.Execute($"Set Window Frontwindow() Enhanced on", True)
        Finally
            ' Progress bars are re-enabled even if building the map fails.
            Gis.GisApplication.Execute("Set Progressbars On", True)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the named collection, unloads its groups when it has any, or deletes it when it is
    ''' empty. An unknown name is saved as a new collection instead. In each case all tables are
    ''' then closed, and the result is True.
    ''' </summary>
    Public Function CloseGroupCollection(groupCollectionName As String) As Boolean

        If Not String.IsNullOrEmpty(groupCollectionName) Then
            Using pmgr As ProjektManagementDataStoreBL = Globals.Info.ProjektManagementDataStoreBL
                GroupCollection = pmgr.GetGroupCollection(groupCollectionName, Globals.AppInfo.User, UserGrp)
                If GroupCollection IsNot Nothing Then
                    ' The group link is loaded explicitly before its Count is checked.
                    GroupCollection.GroupCollectionGroup.LazyLoad()
                    If GroupCollection.GroupCollectionGroup.Count > 0 Then
                        If Globals.AppInfo.User.GetSaveOnClose Then
                        End If

                        UnloadGroups(Groups)
                    Else
                        Project.Management.Shared.Helper.MessageBoxOk($"Die Collection {GroupCollection.Name.Highlight} wird gelöscht, da sie keine Daten enthält.")
                        pmgr.DeleteGroupCollection(GroupCollection.GroupCollectionID, True)

                    End If
                Else
                    SaveGroupCollection(groupCollectionName, Nothing)
                End If
            End Using
        End If
        Dim cc As Boolean = True

        If cc Then
            'Tabellen schließen
            CloseAllTables()
        End If
        Return True

    End Function

    ''' <summary>
    ''' Schließt alle offenen Layoutfenster
    ''' </summary>
    Public Sub CloseLayoutWindow()
        Try
            ' Window IDs are 1-based and indexed through WindowID(i); the count is read again
            ' after every pass because closing shifts the later windows down.
            Dim numWindows As Integer = Integer.Parse(MapInfoGis.MiEval("NumWindows()", True))
            If numWindows > 0 Then
                Dim i As Integer = 1
                Do
                    ' A closed window leaves i unchanged so the next window, now at i, is checked.
                    ' For map, layout, browser: i=1 map → i=2; the layout closes, the count drops
                    ' to 2; the browser at 2 gives i=3, which ends the loop.
                    If Integer.Parse(MapInfoGis.MiEval($"WindowInfo(WindowID({i}),3)", True)) = 3 Then 'Layoutfenster
                        MapInfoGis.MiDo($"Close Window WindowID({i})", True)
                    Else
                        i += 1
                    End If
                    numWindows = Integer.Parse(MapInfoGis.MiEval("NumWindows()", True))
                Loop Until i > numWindows
            End If

        Catch ex As Exception
            Project2.Fehler.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Schließt alle offenen Tabellen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseAllTables()
        ' Close All also closes the configuration tables, so they are reopened right after.
        Gis.GisApplication.Execute("Close All", True)

        ConfigTablesBL.RestoreCynoDorConfigTables()

    End Sub

    ''' <summary>
    ''' Looks up the group's "MapSetting" metadata, an XML value whose child elements carry UserID
    ''' and MapSettings attributes. It returns the current user's MapSettings, otherwise those of
    ''' the "Standard" collection, otherwise Nothing.
    ''' </summary>
    Private Function GetMapSettings(grp As Group) As String
        Dim mapSetting As String
        Dim metestings As String = Nothing
        Dim toLoadGroup As XElement = Nothing
        Dim defaultCollection As GroupCollection
        Using cntx As CynoDor_ProjektManagementDataStore = Globals.Info.ProjektManagementDataStore

            Dim metasettings As List(Of GroupMetaData) = (From met As GroupMetaData In cntx.GroupMetaData
                                                            Where met.Key = "MapSetting" AndAlso met.Group.GroupID = grp.GroupID).ToList()
            If metasettings.Count > 0 Then
                ' The group reference is lazy-loaded before its GroupID is compared.
                Dim groupMeta As GroupMetaData = metasettings.Where(Function(g) LoadGroupMetaDataGroup(g).Group.GroupID = grp.GroupID).FirstOrDefault()
                If Not groupMeta Is Nothing Then
                    toLoadGroup = XElement.Parse(groupMeta.Value)
                End If

                Dim allgroups = toLoadGroup.Elements()
                ' Picks the element whose UserID attribute matches the current user.
                Dim thisGroup As XElement = allgroups.Where(Function(ll) ll.Attribute("UserID").Value.ToGuid =
                                                                    Globals.AppInfo.User.UserID).FirstOrDefault()
                If Not thisGroup Is Nothing Then
                    metestings = thisGroup.Attribute("MapSettings").Value
                End If

            End If
        End Using

        defaultCollection = GetDefaultCollection()
        ' Per-user settings win over the default collection's settings.
        If Not metestings Is Nothing Then
            mapSetting = metestings
        ElseIf Not defaultCollection Is Nothing Then
            mapSetting = defaultCollection.MapSettings
        Else
            mapSetting = Nothing
        End If
        Return mapSetting
    End Function

#End Region


#End Region
End Class
