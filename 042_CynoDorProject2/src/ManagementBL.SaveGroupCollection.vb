' Saves the current MapInfo map state as a named group collection in the project management store,
' and offers a separate check of open workbook tables. SaveGroupCollection drives the flow. It
' persists the groups and config tables and validates the collection. It then strips thematic
' layers that depend on temporary columns, exports and parses the workspace, and rebuilds the
' collection's group links and each group's MapSetting metadata. State is shared with the rest of
' the partial class through Groups, GroupCollection and UserGrp.
Imports System.Windows
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ConfigTables
Imports SharedGlobals = CynoDor.Project.Management.Shared.Globals

Partial Public Class ManagementBL

#Region "Methods"

#Region "Public"

    ''' <summary>
    ''' The early returns leave the Using block without reaching bl.SaveChanges at the end, and they
    ''' leave GroupCollection and the user settings untouched.
    ''' </summary>
    Public Function SaveGroupCollection(ByVal groupCollectionName As String, ByVal argument As String) As Boolean
        Dim result = True
        Dim wsString As String, parser As MIWorkspaceParser
        Using bl = Globals.Info.ProjektManagementDataStoreBL
#Region "Update"
            ' With no groups loaded, the collection is only refreshed and its workbook tables
            ' checked. That result alone decides below whether the collection is remembered or
            ' cleared.
            If Groups Is Nothing OrElse Groups.Count = 0 Then
                result = CheckGroupCollection(groupCollectionName, bl)
            Else
                ' Groups are refreshed and handed to ConfigTablesBL before the config tables are
                ' saved, so the saved tables reflect the current groups.
                RefreshGroups(Groups, bl)
                ConfigTablesBL.Groups = Groups
                ConfigTablesBL.SaveMapInfoConfigTables(bl)
                If SharedGlobals.AppInfo.User IsNot Nothing AndAlso Groups IsNot Nothing AndAlso Groups.Count > 0 Then
                    result = CheckGroupCollection(groupCollectionName, bl)
                    If result = False Then
                        Return False
                    End If

                    ' *********************************
                    If Not RemoveThematicLayerBasedOnTempColumns() Then
                        ' The user answered No to the prompt about removing thematic layers, so
                        ' nothing about the collection is written.
                        Return False
                    End If

                    ' *********************************
                    ' export workspace (without Info)
                    wsString = MIWorkspaceExporter.ExportWorkspace(MapInfoGis, 0)
                    ' Map id 0 is exported here. The parsed MapSize, MapCommand and MapSettings
                    ' feed both the update and the creation of a collection, and each group's
                    ' MapSetting metadata.
                    parser = New MIWorkspaceParser(wsString)
                    ' *********************************

                    ' SaveTableStyle
                    '*************************************************************************************************
                    ' each Style per Table must be saved
                    SaveTableStyle(argument, bl)

                    Dim user = bl.GetUser(SharedGlobals.AppInfo.User.UserID)
                    Dim currentUserGroup As UserGroup = Nothing
                    If UserGrp IsNot Nothing Then
                        currentUserGroup = bl.GetUserGroup(UserGrp.Name)
                    End If

                    ' If GroupCollection is Nothing after this refresh, the Else branch below
                    ' creates a new collection under this name.
                    RefreshGroupCollection(groupCollectionName, user, currentUserGroup, bl)
                    '********************************************************************************************************
                    If GroupCollection IsNot Nothing Then
                        ' ---------------------------------------------
                        ' delete existing tables
                        ' ---------------------------------------------
                        ' delete group collection tables
                        DeleteGroupCollectionMetaDataTable(GroupCollection, "AddMap")
                        ' delete group collection groups
                        DeleteGroupCollectionMetaDataGroup(GroupCollection, "DeletedGroup")
                        '*************************************************

                        GroupCollection.GroupCollectionGroup.Load()
                        ' delete all group collection groups
                        Dim gcgIds As List(Of Guid) = GroupCollection.GroupCollectionGroup.Select(Function(gcg) gcg.GroupCollectionGroupID).ToList()
                        ' The ids are copied into a list first, so the deletions do not run
                        ' against the collection being enumerated. The links are added again from
                        ' Groups further down.
                        For Each gcgId As Guid In gcgIds
                            bl.DeleteGroupCollectionGroup(gcgId)
                        Next
                        ' ---------------------------------------------
                        ' update group collection
                        If parser.IsValid Then
                            ' An empty parsed value keeps the stored MapSize or MapSettings,
                            ' whereas MapCommand is always overwritten, even when it is empty.
                            If StringExtensions.IsNotEmpty(parser.MapSize) Then
                                GroupCollection.MapSize = parser.MapSize
                            End If

                            GroupCollection.MapCommand = parser.MapCommand

                            If StringExtensions.IsNotEmpty(parser.MapSettings) Then
                                GroupCollection.MapSettings = parser.MapSettings
                            End If

                        End If

                    Else
                        ' The new collection gets a fresh Guid, is owned by the user looked up
                        ' above, and is marked as opened now.
                        GroupCollection = GroupCollection.CreateGroupCollection(Guid.NewGuid(), groupCollectionName, parser.MapSize, parser.MapCommand, parser.MapSettings)
                        GroupCollection.User = user
                        GroupCollection.LastOpened = DateTime.Now
                        bl.DataStore.AddToGroupCollection(GroupCollection)
                    End If

                    ' add connection table between groupcollection and groups
                    For Each grp In Groups
                        ' Each current group gets a link to the collection, so the links mirror
                        ' Groups after the deletions above.
                        bl.AddToGroupCollectionGroup(GroupCollection, grp)
                    Next

                    ' add groupmetadata mapsettings to groups (not mandatory)
                    ' ---------------------------------------------------------------------------
                    Using dataStore = Globals.Info.ProjektManagementDataStore
                        ' This second data store context is saved once per group, so each group's
                        ' MapSetting is committed on its own, apart from bl.
                        For Each grp In Groups
                            ' <MapSetting>
                            '     <Setting MapSize="" MapSettings="" GroupId="" UserID="">
                            '     </Setting>
                            ' </MapSetting>
                            Dim groupSettings = <MapSetting>
                                                    <Setting MapSize=<%= parser.MapSize %> MapSettings=<%= parser.MapSettings %> GroupId=<%= grp.GroupID %> UserID=<%= SharedGlobals.AppInfo.User.UserID %>></Setting>
                                                </MapSetting>
                            Dim currMapSettings = <Setting MapSize=<%= parser.MapSize %> MapSettings=<%= parser.MapSettings %> GroupId=<%= grp.GroupID %> UserID=<%= SharedGlobals.AppInfo.User.UserID %>></Setting>
                            ' If several MapSetting rows exist for the group, only the first one
                            ' is updated.
                            Dim currMeta = (From m In dataStore.GroupMetaData Where m.Key = "MapSetting" AndAlso m.Group.GroupID = grp.GroupID).ToList()
                            If currMeta.Count > 0 Then
                                Dim gmd = currMeta(0)
                                If gmd.Value.ToString() IsNot Nothing Then
                                    Dim oldMapSettings = XElement.Parse(currMeta(0).Value.ToString())
                                    ' The Setting for this group is found by its GroupId attribute
                                    ' only; UserID is not compared.
                                    Dim old = oldMapSettings.Elements().FirstOrDefault(Function(p) p.Attribute("GroupId").Value = grp.GroupID.ToString())
                                    If old IsNot Nothing Then
                                        For Each existing In oldMapSettings.Elements().ToList()
                                            ' Elements are matched by their full serialized text,
                                            ' so every Setting identical to the found one is
                                            ' replaced with currMapSettings.
                                            If existing.ToString() = old.ToString() Then
                                                existing.ReplaceWith(currMapSettings)
                                            End If
                                        Next
                                        gmd.Value = oldMapSettings.ToString()
                                    Else
                                        ' When no Setting exists for this group yet, the new
                                        ' Setting is appended to the stored root. For example, a
                                        ' MapSetting holding one Setting for group A gains a
                                        ' second Setting for group B.
                                        Dim elem As XElement = XElement.Parse(currMeta(0).Value.ToString())
                                        elem.Add(currMapSettings)
                                        gmd.Value = elem.ToString()
                                    End If
                                End If
                            Else
                                Dim grop = (From g In dataStore.Group Where g.GroupID = grp.GroupID Select g).First()
                                If grop IsNot Nothing Then
                                    ' A group without MapSetting metadata gets a new row holding
                                    ' groupSettings, which is the same Setting wrapped in a
                                    ' MapSetting root.
                                    Dim settings As GroupMetaData = GroupMetaData.CreateGroupMetaData(Guid.NewGuid(), "MapSetting", groupSettings.ToString())
                                    settings.Group = grop
                                    dataStore.AddToGroupMetaData(settings)
                                End If
                            End If
                            dataStore.SaveChanges()
                        Next
                    End Using
                Else
                    ' Without a current user, True is returned at once, with no collection
                    ' written, no user settings updated and no bl.SaveChanges.
                    Return True
                End If
            End If
#End Region

            ' On success, the collection's id and name are stored as the last used one. On
            ' failure, GroupCollection is cleared so that no collection stays active.
            If result Then
                If GroupCollection IsNot Nothing Then
                    Globals.Info.UserSettings.LastGroupCollectionId = GroupCollection.GroupCollectionID.ToString()
                    Globals.Info.UserSettings.LastGroupCollection = GroupCollection.Name
                End If
            Else
                GroupCollection = Nothing
            End If
            bl.SaveChanges()
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Returns False only when the user answers No. Maps handled before that point have already had
    ''' their layers removed.
    ''' </summary>
    Private Function RemoveThematicLayerBasedOnTempColumns() As Boolean
        Dim mapinfoApp As CynoDor.Gis.MapInfo.Application = DirectCast(Gis.GisApplication, CynoDor.Gis.MapInfo.Application)
        ' Temporary columns are read once, from the export for id 0, and are checked against the
        ' layers of every map window.
        Dim wsString As String = MIWorkspaceExporter.ExportWorkspace(mapinfoApp, 0)
        Dim parser = New MIWorkspaceParser(wsString)

        Dim tempColumns = parser.TempColumns
        Dim mapIds As List(Of Integer) = New List(Of Integer)()
        Dim showInfo = False
        For i = 0 To Gis.GisApplication.Windows.Count - 1
            Dim w = Gis.GisApplication.Window(i)
            If w.Typ = IGisApplication.IWindow.WindowTyp.Map Then
                ' Window ids must parse as integers, because they are used both for the per-map
                ' export and for Gis.GisApplication.Map.
                mapIds.Add(Integer.Parse(w.Id))
            End If
        Next

        For Each mapId As Integer In mapIds
            wsString = MIWorkspaceExporter.ExportWorkspace(mapinfoApp, mapId)
            Dim layers = MIWorkspaceExporter.GetMapinfoLayers(mapinfoApp, mapId)
            ' Each map gets its own parser, built with that map's layer list, and this parser
            ' supplies the Shades checked below.
            parser = New MIWorkspaceParser(wsString, layers)

            Dim map = Gis.GisApplication.Map(mapId)
            Dim layerAliases = New List(Of String)()
            For i = 0 To map.Layers.Count - 1
                Dim layer = map.Layer(i)
                If layer.Typ = IGisApplication.IMapper.ILayer.LayerTyp.Thematic Then
                    ' Bugfix - bekommt im Layer name ein (1) für count der vorkommt
                    Dim layerAlias = layer.Alias
                    Dim charIdx = layerAlias.LastIndexOf("(", StringComparison.Ordinal)
                    ' Strips everything from the last "(" on, so "Roads (1)" becomes "Roads ".
                    ' An alias without "(" is kept as it is.
                    If charIdx >= 0 Then
                        layerAlias = layerAlias.Remove(charIdx)
                    End If

                    ' A temporary column applies when its table name occurs anywhere in the
                    ' stripped alias. This is a substring test, so a table named "Road" also
                    ' matches the alias "Roads ".
                    Dim layerTempColumns = tempColumns.Where(Function(c) layerAlias.Contains(c.TableName)).Select(Function(c) c.Name)
                    If layerTempColumns.Count > 0 Then
                        Dim sbl = $"Hinweis: Mindestens eine Ihrer Thematischen Karten benötigt eine temporäre Spalte, die nicht in der Gruppe/Collection gespeichert werden kann. Beim Speichern werden diese Thematischen Karten entfernt."
                        ' showInfo limits the prompt to at most one per call, across all maps.
                        ' After a Yes, later matches go ahead without asking.
                        If Not showInfo Then
                            Dim result = Helper.MessageBoxYesNo(sbl, title:=Nothing, CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.Information)
                            If result = MessageBoxResult.No Then
                                Return False
                            Else
                                showInfo = True
                            End If
                        End If
                    End If

                    ' A thematic layer is queued for removal when this map's parser lists a shade
                    ' whose layer name occurs in the stripped alias.
                    Dim cntThemeShades = parser.Shades.Where(Function(s) layerAlias.Contains(s.LayerName)).Count()
                    If cntThemeShades > 0 Then
                        ' The queued name is the unstripped alias, since RemoveLayers receives the
                        ' layer's alias as shown on the map.
                        layerAliases.Add(layer.Alias)
                    End If
                End If
            Next
            ' Layers are removed only after the index loop, so the removals cannot shift indexes
            ' that are still being read.
            map.RemoveLayers(layerAliases)

        Next
        Return True
    End Function

    Private Function CheckGroupCollection(ByVal groupCollectionName As String, ByVal bl As ProjektManagementDataStoreBL) As Boolean
        ' The collection is reloaded with the app's current user and UserGrp before the workbook
        ' tables are checked.
        RefreshGroupCollection(groupCollectionName, SharedGlobals.AppInfo.User, UserGrp, bl)
        Return CheckWorkBookTables(bl, True)
    End Function

    ''' <summary>
    '''     Check if open tables have to be saved. Save open tables in management and project db.
    ''' </summary>
    Public Sub CheckOpenTables()
        ' The check runs only when MapInfo has tables open, using a data store context opened just
        ' for it. Its result is discarded.
        If Gis.GisApplication.Tables.Count > 0 Then
            Using bl = Globals.Info.ProjektManagementDataStoreBL
                CheckWorkBookTables(bl, True)
            End Using
        End If
    End Sub

#End Region


#End Region
End Class
