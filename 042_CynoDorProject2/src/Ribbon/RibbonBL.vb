' Builds and removes the MapInfo ribbon controls for project groups. AddDeveloper compares
' incoming groups with the groups known at construction. For each new group that has a config
' file, it loads the group's Gcf, makes sure a ribbon tab exists and fills one Serializer.Group of
' buttons, menus and galleries before handing it to RibbonSDK.Addin. The private Add helpers all
' append to that shared Serializer.Group and advance one shared ByRef ctrlIndex, so control
' indices follow the order in which the helpers run. ALKIS groups get a fixed set of search,
' statistic, legend and link controls in place of the search, styling and statistic controls
' derived from Gcf dialogs and table metadata. RemoveDeveloper runs the reverse diff, removing the
' ribbon group and possibly its tab, and both directions pass each affected group on to
' ManagerRibbonBl.
Imports System.Data.Entity
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ManagerRibbon
Imports CynoDor.Extensions
Imports CynoDor.Gis.MapInfo64
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions

Namespace Ribbon
''' <summary>
''' Holds the group list captured at construction as the baseline for both diffs; nothing in this
''' class reassigns ExistingGroups, so every AddDeveloper and RemoveDeveloper call on one instance
''' compares against that same list.
''' </summary>
Public Class RibbonBL

    ''' <summary>
    ''' mngrRibbon may be Nothing, in which case a fresh ManagerRibbonBl is created, so the property
    ''' is set once construction ends. oldGroups is a List and is stored by reference, so later
    ''' changes the caller makes to that list are seen by the diffs.
    ''' </summary>
    Sub New(oldGroups As List(Of Group), app As MapInfo.Types.IMapBasicApplication, mngrRibbon As ManagerRibbonBl)
        Me.ExistingGroups = oldGroups
        Me.MapBasicApplication = app
        Me.ManagerRibbonBl = mngrRibbon

        If mngrRibbon.IsNull Then
            Me.ManagerRibbonBl = New ManagerRibbonBl
        End If
    End Sub

    ''' <summary>
    ''' Host MapBasic application; the only use here is running the link-reading subroutine when an
    ''' ALKIS group's link file exists.
    ''' </summary>
    Private Property MapBasicApplication As MapInfo.Types.IMapBasicApplication
    ''' <summary>
    ''' Baseline for the diffs: AddDeveloper skips groups whose GroupID is already in it, and
    ''' RemoveDeveloper acts only on its entries.
    ''' </summary>
    Private Property ExistingGroups As List(Of Group)
    ''' <summary>
    ''' Receives AddGroup or CloseGroup for every group that passes either diff, whether or not
    ''' ribbon controls were built or removed for it.
    ''' </summary>
    Private Property ManagerRibbonBl As ManagerRibbonBl

#Region "Open Group"

    ''' <summary>
    ''' Adds ribbon controls only for groups whose GroupID is absent from ExistingGroups. Example:
    ''' existing IDs {1, 2} and new IDs {2, 3} mean only group 3 is processed. Both lists must be
    ''' non-null here, because this method has no empty-list guard like the one in RemoveDeveloper.
    ''' </summary>
    Public Sub AddDeveloper(newGroups As List(Of Group))
        ' The match is by GroupID alone, so a group with changed settings but an unchanged ID
        ' counts as already present and is skipped.
        For Each g In newGroups.Where(Function(g1) ExistingGroups.Exists(Function(g2) g1.GroupID = g2.GroupID) = False)
            ' Groups without a ConfigFileName get no developer ribbon group, but they still reach
            ' ManagerRibbonBl on the next line.
            If Not g.ConfigFileName.IsNullOrEmpty Then AddDeveloper(g)
            ' Runs for each new group, including those whose ribbon build failed, because the
            ' private overload catches its own errors and does not rethrow.
            Me.ManagerRibbonBl?.AddGroup(g)
        Next
    End Sub

    ''' <summary>
    ''' Builds the whole ribbon group for one group. It loads the Gcf, ensures the tab, fills one
    ''' Serializer.Group through the helpers, then creates it under the group's tab name. Any helper
    ''' exception lands in the catch, which skips CreateRibbonGroup for this group, while a tab
    ''' already created above stays in the ribbon.
    ''' </summary>
    Private Sub AddDeveloper(group As Group)
        Try
            ' GetGcf runs inside the Try, so errors while loading the configuration are reported
            ' the same way as errors while building controls.
            Dim gcf = group.GetGcf
            ' Without a Gcf there is nothing to build; the method returns silently, with no tab
            ' and no message.
            If gcf.IsNull Then Return
            ' Running top-level index shared by every helper through ByRef. Each helper gives its
            ' control the current value and increments it only when that control is really added
            ' to ribGroup.
            Dim ctrlIndex = 0

            Dim groupCaption = gcf.ApplicationName
            Info.Debug.Write($"Erzeuge RibbonGroup {groupCaption.Highlight}", "ShowGroupChooser")

            'get or create the group tab
            Dim tab = GetRibbonTab(group)
            ' GetRibbonTab returns either the tab the ribbon already knows or a newly built
            ' description, and any non-null result is passed to CreateRibbonTab. Nothing, returned
            ' for an empty tab caption, skips tab creation, yet the group is still created further
            ' down under the tab name.
            If (tab.IsNotNull) Then RibbonSDK.Addin.CreateRibbonTab(tab)

            'Erstelle den Developer-ribGroup
            Dim ribGroup As New Serializer.Group With {.Controls = New List(Of Serializer.Control)}
            ' GetRibbonGroupName is also the key RemoveDeveloper passes to RemoveControl, so it
            ' has to give the same value at opening and closing for removal to find this group.
            ribGroup.Name = group.GetRibbonGroupName
            ribGroup.Caption = groupCaption
            ribGroup.Visible = True
            ribGroup.Index = 99

            ' ALKIS groups swap search, object styling and statistics for the fixed ALKIS set.
            ' Labeling and themes are built in both branches, after the branch-specific controls,
            ' so they always take the last top-level indices.
            If Not group.IsAlkis(AppInfo.User) Then

                'Schaltflächengruppe Suche
                AddSearch(group, gcf, groupCaption, ctrlIndex, ribGroup)

                'Schaltflächengruppe Objektgestaltung
                AddObjektgestaltung(group, gcf, groupCaption, ctrlIndex, ribGroup)

                'Schaltflächengruppe Statistik
                AddStatistic(group, gcf, groupCaption, ctrlIndex, ribGroup)

                'Schaltflächengruppe Beschriftung
                AddStaticLabel(group, gcf, groupCaption, ctrlIndex, ribGroup)

                'Schaltflächengruppe Themen
                AddTheme(group, gcf, groupCaption, ctrlIndex, ribGroup)
            Else

                'Schaltflächengruppe Alkis
                AddAlkis(group, groupCaption, ctrlIndex, ribGroup)


                'Schaltflächengruppe Beschriftung
                AddStaticLabel(group, gcf, groupCaption, ctrlIndex, ribGroup)

                'Schaltflächengruppe Themen
                AddTheme(group, gcf, groupCaption, ctrlIndex, ribGroup)

            End If

            'Erstelle die Developergruppe
            RibbonSDK.Addin.CreateRibbonGroup(ribGroup, group.GetRibbonTabName)
        Catch ex As Exception
            ' Wraps the original exception so the message names the group; it is not rethrown, so
            ' the caller's loop continues with ManagerRibbonBl.AddGroup and then the next group.
            Fehler.Message.Show(New Exception($"Beim Laden der Gruppe {group.Name.Highlight} ist ein Fehler aufgetreten. Die Steuerelemente der Fachschale konnten nicht hinzugefügt werden.", ex))
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the tab by GetRibbonTabName. If it is absent, the method builds, but does not
    ''' register, a tab with one Allgemein group of three controls. It returns Nothing when the tab
    ''' is missing and the group has no tab caption, and callers register the result themselves.
    ''' </summary>
    Private Function GetRibbonTab(group As Group) As Serializer.Tab
        ' An existing tab is returned as the ribbon reports it, so the group count RemoveDeveloper
        ' checks reflects the live tab only in this case.
        Dim tab = RibbonSDK.Addin.GetRibbonTab(group.GetRibbonTabName)
        If (tab.IsNotNull) Then Return tab

        'create new tab
        Dim groupCaption = group.GetRibbonTabCaption
        ' Without a caption no new tab is built; AddDeveloper then skips CreateRibbonTab and
        ' RemoveDeveloper skips tab removal.
        If groupCaption.IsNullOrEmpty Then Return Nothing


        'Haupt-Tab erzeugen
        'BUTTON: Karteikarte öffnen
        Dim Control1 As New Serializer.Control With {.Index = 0,
                                                     .Name = $"{group.GetRibbonTabName}GroupCommonSplitButtonButton1",
                                                     .Caption = "Öffnen",
                                                     .Type = Serializer.Control.TypeEnum.Button,
                                                     .Calling = "ShowDeveloperAutoKartei",
                                                     .SmallIconName = "Icons\karteikarte16x16.png",
                                                     .LargeIconName = "Icons\karteikarte32x32.png",
                                                     .IsLarge = True,
                                                     .ToolTipDescription = "Karteikarte öffnen",
                                                     .ToolTipText = "Öffnet die Karteikarte eines Fachmoduls für die jeweilige Selektionsmenge",
                                                     .ToolTipDisabledText = "Zum Öffnen der Karteikarte muss ein Fachmodul geladen sein",
                                                     .Enabled = False,
                                                     .RequiresSelection = Serializer.Control.BoolEnum.True
                                                     }
        'BUTTON: Karteikarte direkt öffnen
        Dim Control2 As New Serializer.Control With {.Index = 1,
                                                    .Name = $"{group.GetRibbonTabName}GroupCommonSplitButtonButton2",
                                                    .Caption = "Direktwahl",
                                                    .Type = Serializer.Control.TypeEnum.ToolButton,
                                                    .Calling = "AutokarteiDirekt",
                                                    .DrawMode = Global.CynoDor.Gis.MapInfo64.Contracts.MapInfoDrawMode.Point,
                                                    .Cursor = "128",
                                                    .SmallIconName = "Icons\karteikartedirekt16x16.png",
                                                    .LargeIconName = "Icons\karteikartedirekt32x32.png",
                                                    .IsLarge = True,
                                                    .Enabled = False,
                                                    .RequiresFrontWindow = Serializer.Control.FrontWindowEnum.Map
                                                    }

        'BUTTON: Objecte auswählen 
        Dim Control3 As New Serializer.Control With {.Index = 2,
                                                    .Name = $"{group.GetRibbonTabName}GroupCommonSplitButtonButton3",
                                                    .Caption = "Auswählen",
                                                    .Type = Serializer.Control.TypeEnum.ToolButton,
                                                    .CommandId = 1701,
                                                    .SmallIconName = "images/mapping/select_16x16.png",
                                                    .LargeIconName = "images/mapping/select_32x32.png",
                                                    .IconDLL = "MapInfo.StyleResources",
                                                    .IsLarge = True,
                                                    .Enabled = False,
                                                    .RequiresFrontWindow = Serializer.Control.FrontWindowEnum.Map
                                                    }

        'GROUP: Allgemein
        Dim Group1 As New Serializer.Group With {.Index = 0,
                                                 .Name = $"{group.GetRibbonTabName}GroupCommon",
                                                 .Caption = "Allgemein",
                                                 .Controls = New List(Of Serializer.Control) From {Control1, Control2, Control3},
                                                 .SmallIconName = "Icons\karteikarte16x16.png"
                                                 }

        'TAB
        Dim Tab1 As New Serializer.Tab
        ' The tab name and the names of its three controls all derive from GetRibbonTabName, the
        ' same name the lookup above uses. All three controls start disabled and declare either a
        ' selection requirement or a map front-window requirement.
        Tab1.Name = group.GetRibbonTabName
        Tab1.Caption = groupCaption
        Tab1.Groups = New List(Of Serializer.Group) From {Group1}
        Tab1.Visible = True
        Tab1.Index = 99


        ' The returned tab holds exactly one group, which matters for the count test in
        ' RemoveDeveloper.
        Return Tab1
    End Function

    ''' <summary>
    ''' Adds two large buttons, style dialog and legend, only when the Gcf enables object styling.
    ''' Both pass the Gcf application name as their calling parameter. With styling off, ctrlIndex
    ''' is left unchanged and the next helper reuses it.
    ''' </summary>
    Private Sub AddObjektgestaltung(group As Group, gcf As Gcf, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            If Not gcf.UseObjektgestaltung Then Return
            Info.Debug.Write($"Erzeuge Objektgestaltung für {groupCaption.Highlight}", "ShowGroupChooser")

            ' Consecutive indices: with ctrlIndex 2 on entry, the dialog gets 2, the legend gets
            ' 3, and 4 is passed on to the next helper.
            Dim controlStyleDialog As Serializer.Control = New Serializer.Control With {.Name = $"{group.GetRibbonGroupName}StylesDialog", .Index = ctrlIndex, .Caption = "Objekte", .Type = 1, .IsLarge = 1, .IconDLL = "", .SmallIconName = "Icons\Styles16x16.png", .LargeIconName = "Icons\Styles32x32.png", .Calling = "StyleDialog", .CallingParameters = $"{gcf.ApplicationName}", .ToolTipDescription = "Developer", .ToolTipText = "Öffnet den Dialog der Objektgestaltung", .Visible = True, .Enabled = True}
            ribGroup.Controls.Add(controlStyleDialog)
            ctrlIndex += 1

            Dim controlStyleLegend As Serializer.Control = New Serializer.Control With {.Name = $"{group.GetRibbonGroupName}StylesLegend", .Index = ctrlIndex, .Caption = "Legende", .Type = 1, .IsLarge = 1, .IconDLL = "", .SmallIconName = "Icons\StylesLegend16x16.png", .LargeIconName = "Icons\StylesLegend32x32.png", .Calling = "StyleLegend", .CallingParameters = $"{gcf.ApplicationName}", .ToolTipDescription = "Developer", .Visible = True, .Enabled = True}
            ribGroup.Controls.Add(controlStyleLegend)
            ctrlIndex += 1
        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der Objektgestaltungs-Steuerelemente " &
                                $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds up to two top-level controls. The first is an optional text box bound to the group's
    ''' SearchFields metadata. The second is a drop-down of search dialogs for tables that have
    ''' columns flagged for the search dialog. Each is skipped when it would be empty, so this
    ''' helper advances ctrlIndex by 0, 1 or 2.
    ''' </summary>
    Private Sub AddSearch(ByVal group As Group, gcf As Gcf, ByVal groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge Suchen für {groupCaption.Highlight}", "ShowGroupChooser")

            'Durchsuchte Werte
            Dim searchValues = group.GetGroupMetaDataValue(GroupMetaDataKey.SearchFields)
            If Not String.IsNullOrEmpty(searchValues) Then

                ' The metadata is read as Table.Field. Examples: "Parcels.Number" gives table
                ' Parcels and field Number; "Number" alone gives Number for both parts; "A.B.C"
                ' gives A and C, dropping the middle part.
                Dim searchValuesSplit = searchValues.Split("."c)

                Dim searchValuesTable As String = searchValuesSplit(0)
                Dim searchValuesField As String = searchValuesSplit(searchValuesSplit.Length - 1)

                'SearchBox
                Dim controlSearchBox As New Serializer.Control With {.Type = Serializer.Control.TypeEnum.TextBox}
                controlSearchBox.Name = $"{group.GetMacroContainerName(MacroTypeEnum.Suchen)}SearchBox"
                controlSearchBox.IsLarge = False
                controlSearchBox.IconDLL = ""
                controlSearchBox.SmallIconName = "Icons\ExecuteArrow16x16.png"
                controlSearchBox.LargeIconName = "Icons\ExecuteArrow32x32.png"
                ' The field part becomes the visible caption, while the full metadata text goes
                ' into the tooltip description.
                controlSearchBox.Caption = searchValuesField
                controlSearchBox.ToolTipText = "Suche"
                controlSearchBox.ToolTipDescription = $"Sucht in {searchValues}"
                controlSearchBox.Width = 150
                controlSearchBox.Orientation = Serializer.Control.OrientationEnum.Horizontal
                controlSearchBox.Calling = "DeveloperSearchBox"
                ' The doubled braces in the interpolated string emit a literal {value} after the
                ' table and field, for example "Parcels,Number,{value}".
                controlSearchBox.CallingParameters = $"{searchValuesTable},{searchValuesField},{{value}}"
                controlSearchBox.Index = ctrlIndex
                controlSearchBox.Visible = True
                controlSearchBox.Enabled = True

                ribGroup.Controls.Add(controlSearchBox)
                ' The text box takes the current index, so when it exists the search menu below
                ' gets the following one.
                ctrlIndex += 1
            Else
                'Keine durchsuchten Werte
                '-> SearchBox nicht hinzufügen
            End If


            Dim MenuControlSearch As New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
            MenuControlSearch.Name = $"{group.GetMacroContainerName(MacroTypeEnum.Suchen)}"
            ' The index is assigned before it is known whether the menu will be added; if the menu
            ' ends up empty, ctrlIndex is not advanced and the next helper reuses the same value.
            MenuControlSearch.Index = ctrlIndex
            MenuControlSearch.Caption = "Suchen"
            MenuControlSearch.Type = Serializer.Control.TypeEnum.DropDownButton
            MenuControlSearch.IsLarge = True
            MenuControlSearch.IconDLL = ""
            MenuControlSearch.SmallIconName = "Icons\Search16x16.png"
            MenuControlSearch.LargeIconName = "Icons\Search32x32.png"
            MenuControlSearch.ToolTipDescription = "Developer"
            MenuControlSearch.Visible = True
            MenuControlSearch.Enabled = True
            Dim controlSearchBase = MenuControlSearch

            ' Index inside the drop-down. It advances only for entries really added, so
            ' sub-indices stay contiguous even when some dialogs yield no control.
            Dim searchIndex As Integer = 0
            ' The data store is opened only for the ColumnInfo lookups in this loop and is
            ' disposed when the loop ends, including when an exception leaves it.
            Using mngrData = Globals.Info.ProjektManagementDataStore
                ' A dialog is kept only if its Tabelle matches one of the group's tables under
                ' IsEqual with its flag set; kept dialogs are processed in Tabelle order, which
                ' fixes their menu order.
                For Each dialog In gcf.GetDialogs.Where(Function(d) group.Table.Any(Function(t) t.NameInternal.IsEqual(d.Tabelle, True))).OrderBy(Function(d) d.Tabelle)
                    Dim tab = dialog
                    ' FirstOrDefault cannot yield Nothing here, because the Where above already
                    ' required a matching table for this dialog.
                    Dim tableID = group.Table.FirstOrDefault(Function(t) t.NameInternal.IsEqual(tab.Tabelle, True)).TableID

                    ' Only tables with at least one ColumnInfo row marked IsForSearchDialog
                    ' produce a search entry; other matching dialogs are skipped.
                    If mngrData.ColumnInfo.Any(Function(c) c.Table.TableID = tableID AndAlso c.IsForSearchDialog = True) Then
                        'create a search control
                        Dim searchControl As Serializer.Control = Nothing
                        ' Mappable tables are passed to GetDeveloperSearchControl by table name,
                        ' the others with the whole dialog object, so two different overloads
                        ' build the entry.
                        If group.Table.Any(Function(t) t.NameInternal.IsEqual(tab.Tabelle, True) AndAlso t.IsMappable) Then
                            searchControl = Controls.GetDeveloperSearchControl(group.GetRibbonTabName, searchIndex, tab.Tabelle, gcf)
                        Else
                            searchControl = Controls.GetDeveloperSearchControl(group.GetRibbonTabName, searchIndex, dialog, gcf)
                        End If
                        'add the control to the collection if it's not null
                        If searchControl.IsNotNull Then
                            controlSearchBase.Controls.Add(searchControl)
                            ' Example: three qualifying dialogs where the second yields Nothing
                            ' give entries with indices 0 and 1.
                            searchIndex += 1
                        End If
                    End If
                Next
            End Using

            ' The search menu is added only with at least one entry; otherwise ctrlIndex stays as
            ' it is.
            If controlSearchBase.Controls.Count > 0 Then
                ribGroup.Controls.Add(controlSearchBase)
                ctrlIndex += 1
            Else
                'Liste der Suchen-Steuerlemente leer
                '-> Suchen-Menü nicht hinzufügen
            End If

        Catch ex As Exception
            ' Wraps any failure, including data-store errors, with the group caption;
            ' AddDeveloper's catch turns it into a user message and skips this group's ribbon
            ' group.
            Throw New Exception("Fehler beim Erzeugen der Such-Steuerelemente " &
                                $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Statistik drop-down with one entry per Gcf dialog, in Tabelle order, for which
    ''' GetDeveloperStatisticControl returns a control. Unlike the search menu, dialogs are not
    ''' filtered against the group's tables here.
    ''' </summary>
    Private Sub AddStatistic(group As Group, gcf As Gcf, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge Statistik für {groupCaption.Highlight}", "ShowGroupChooser")

            'Schaltflächengruppe Statistik
            'Statistik-Steuerelement
            Dim controlStatisticBase = New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
            controlStatisticBase.Name = $"{group.GetRibbonGroupName}Statistics"
            controlStatisticBase.Index = ctrlIndex
            controlStatisticBase.Caption = "Statistik"
            controlStatisticBase.Type = Serializer.Control.TypeEnum.DropDownButton
            controlStatisticBase.IsLarge = True
            controlStatisticBase.IconDLL = ""
            controlStatisticBase.SmallIconName = "Icons\Statistic16x16.png"
            controlStatisticBase.LargeIconName = "Icons\Statistic32x32.png"
            controlStatisticBase.ToolTipDescription = "Developer"
            controlStatisticBase.Visible = True
            controlStatisticBase.Enabled = True

            Dim statisticIndex As Integer = 0
            For Each dialog In gcf.GetDialogs.OrderBy(Function(d) d.Tabelle)

                ' A Nothing result is skipped and statisticIndex advances only on additions. For
                ' example, dialogs A, B and C where B yields Nothing give A index 0 and C index 1.
                Dim statisticControl As Serializer.Control = Controls.GetDeveloperStatisticControl(group.GetRibbonTabName, statisticIndex, dialog, gcf)

                'add the control to the collection if it's not null
                If statisticControl.IsNotNull Then
                    controlStatisticBase.Controls.Add(statisticControl)
                    statisticIndex += 1
                End If
            Next

            'add the statistic control if the control collection contains elements
            If controlStatisticBase.Controls.Count > 0 Then
                ' An empty menu is not added and ctrlIndex is not advanced.
                ribGroup.Controls.Add(controlStatisticBase)
                ctrlIndex += 1
            End If

        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der Statistik-Steuerelemente " &
                             $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the Themenkarten drop-down. It holds one entry per mappable table that loads at
    ''' startup and is not prepare-only, ordered by DisplayName, followed by an assistant button and
    ''' a remove-all button.
    ''' </summary>
    Private Sub AddTheme(group As Group, gcf As Gcf, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge Themen für {groupCaption.Highlight}", "ShowGroupChooser")

            'Schaltflächengruppe Themen
            'Thema-Steuerelement
            Dim controlThemeBase = New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
            controlThemeBase.Name = $"{group.GetMacroContainerName(MacroTypeEnum.Themen)}"
            controlThemeBase.Index = ctrlIndex
            controlThemeBase.Caption = "Themenkarten"
            controlThemeBase.Type = Serializer.Control.TypeEnum.DropDownButton
            controlThemeBase.IsLarge = True
            ' The icon DLL and icon names come from ManagerRibbonBl's shared lookup for
            ' MacroTypeEnum.Themen rather than from the local Icons folder.
            controlThemeBase.IconDLL = ManagerRibbon.ManagerRibbonBl.GetMacroIconDll(MacroTypeEnum.Themen)
            controlThemeBase.SmallIconName = ManagerRibbon.ManagerRibbonBl.GetMacroIcon(MacroTypeEnum.Themen, True, ManagerRibbon.ManagerRibbonBl.IconTypeEnum.Default)
            controlThemeBase.LargeIconName = ManagerRibbon.ManagerRibbonBl.GetMacroIcon(MacroTypeEnum.Themen, False, ManagerRibbon.ManagerRibbonBl.IconTypeEnum.Default)
            controlThemeBase.ToolTipDescription = "Developer"
            controlThemeBase.Visible = True
            controlThemeBase.Enabled = True

            Dim themeIndex As Integer = 0
            Dim tables As IEnumerable(Of Table) = group.Table
            ' For ALKIS groups only tables carrying one of six fixed parcel or building names, in
            ' umlaut and transliterated spellings, are considered; other groups use all of their
            ' tables.
            If group.IsAlkis(AppInfo.User) Then
                tables = group.Table.Where(Function(t) t.NameInternal.IsEqual("flurstücke", True) OrElse
                                                       t.NameInternal.IsEqual("flurstuecke", True) OrElse
                                                       t.NameInternal.IsEqual("flurstück", True) OrElse
                                                       t.NameInternal.IsEqual("flurstueck", True) OrElse
                                                       t.NameInternal.IsEqual("gebäude", True) OrElse
                                                       t.NameInternal.IsEqual("gebaeude", True))
            End If
            ' Only mappable tables qualify, and DisplayName order sets the order of the theme
            ' entries.
            For Each table In tables.Where(Function(t) t.IsMappable).OrderBy(Function(t) t.DisplayName)
                Dim showImmediately = True
                Dim onlyPrepare = False

                ' Boolean.TryParse sets its output to False when parsing fails, so the default is
                ' restored explicitly: missing or non-boolean metadata means the table loads at
                ' startup.
                If Not Boolean.TryParse(table.GetTableMetaDataValue(TableMetaDataKey.ThemesLoadAtStartup, False), showImmediately) Then showImmediately = True
                ' The same applies to the prepare-only flag, whose default is False. Example:
                ' unparsable text such as "yes" in both flags gives True and False, and the entry
                ' is added; startup "false" or prepare "true" skips it.
                If Not Boolean.TryParse(table.GetTableMetaDataValue(TableMetaDataKey.ThemesOnlyPrepare, False), onlyPrepare) Then onlyPrepare = False

                If showImmediately AndAlso onlyPrepare = False Then
                    controlThemeBase.Controls.Add(Controls.GetDeveloperThemeControl(group.GetRibbonTabName, themeIndex, table.NameInternal, gcf))
                    themeIndex += 1
                End If
            Next

            ' The assistant entry calls ModifyMacros for this group's theme macros and comes after
            ' all table entries.
            Dim controlThemeModify = New Serializer.Control With {.Type = Serializer.Control.TypeEnum.Button}
            controlThemeModify.Name = $"{group.GetMacroContainerName(MacroTypeEnum.Themen)}Modify"
            controlThemeModify.Caption = "Assistent"
            controlThemeModify.Calling = "ModifyMacros"
            ' ToString("D") writes the enum's numeric value, so the parameters are that number and
            ' the GroupID, separated by a comma.
            controlThemeModify.CallingParameters = $"{MacroTypeEnum.Themen.ToString("D")},{group.GroupID.ToString}"
            controlThemeModify.IsLarge = False
            controlThemeModify.SmallIconName = ManagerRibbon.ManagerRibbonBl.GetMacroIcon(MacroTypeEnum.TemplateMacro, True, ManagerRibbon.ManagerRibbonBl.IconTypeEnum.Default)
            controlThemeModify.LargeIconName = ManagerRibbon.ManagerRibbonBl.GetMacroIcon(MacroTypeEnum.TemplateMacro, False, ManagerRibbon.ManagerRibbonBl.IconTypeEnum.Default)
            controlThemeModify.IconDLL = ManagerRibbon.ManagerRibbonBl.GetMacroIconDll(MacroTypeEnum.TemplateMacro)
            controlThemeModify.ToolTipDescription = $"{MacroTypeEnum.Themen.GetEnumDescription}"
            controlThemeModify.ToolTipText = $"Assistent zur Verwaltung der {MacroTypeEnum.Themen.GetEnumDescription}-Einträge der Gruppe {group.DisplayName}"
            controlThemeModify.Enabled = True
            ' The fixed entries follow the table entries: with two theme tables, the assistant
            ' gets index 2 and remove-all gets index 3.
            controlThemeModify.Index = themeIndex
            controlThemeBase.Controls.Add(controlThemeModify)
            themeIndex += 1

            ' GetDeveloperControl supplies the base control for themeIndex; its name, caption and
            ' icons are then overwritten here.
            Dim themeClose As Serializer.Control = Controls.GetDeveloperControl(themeIndex)
            themeClose.Name = $"{group.GetRibbonGroupName}ThemeClose"
            themeClose.Caption = "Alle entfernen"
            themeClose.IsLarge = False
            themeClose.IconDLL = ""
            themeClose.SmallIconName = "Icons\ThemeClose16x16.png"
            themeClose.LargeIconName = "Icons\ThemeClose32x32.png"
            themeClose.Calling = "CloseNativeTheme"
            themeClose.ToolTipDescription = $"{MacroTypeEnum.Themen.GetEnumDescription}"
            themeClose.ToolTipText = $"Entfernt alle Themenkarten aus der aktuellen Karte"
            controlThemeBase.Controls.Add(themeClose)
            themeIndex += 1

            'add the theme control if the control collection contains elements
            If controlThemeBase.Controls.Count > 0 Then
                ' The assistant and remove-all entries are always added, so the count is at least
                ' two at this point and the theme menu is always added.
                ribGroup.Controls.Add(controlThemeBase)
                ctrlIndex += 1
            End If

        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der Themen-Steuerelemente " &
                             $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a Beschriftung gallery whose entries all target one label table; if no such table can
    ''' be found, it returns without adding anything and leaves ctrlIndex unchanged.
    ''' </summary>
    Private Sub AddStaticLabel(group As Group, gcf As Gcf, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge StaticLabel für {groupCaption.Highlight}", "ShowGroupChooser")

            'Statische Beschriftung

            Dim staticTable = group.Table.FirstOrDefault(Function(t) t.GetTableMetaDataValue(TableMetaDataKey.LabelMetaData, False).IsNullOrEmpty = False)?.NameInternal
            ' The table comes from the first group table with non-empty LabelMetaData. Failing
            ' that, it comes from the first main dialog (HauptDialog), in Gcf order, whose table
            ' is a mappable group table. Metadata takes precedence over dialogs.
            If staticTable.IsNullOrEmpty Then
                For Each dialog In gcf.GetDialogs.Where(Function(d) d.HauptDialog = True).Select(Function(d) d.Tabelle)
                    Dim currentDlg = dialog
                    If group.Table.Any(Function(t) t.IsMappable AndAlso t.NameInternal.IsEqual(currentDlg, True)) Then
                        ' The dialog's Tabelle text is stored, not the matching table's
                        ' NameInternal, and it goes into the calling parameters and RequiresTable
                        ' below.
                        staticTable = currentDlg
                        Exit For
                    End If
                Next
            End If

            'Hauptdialog und Tabelle mit Metadaten gefunden?
            If staticTable.IsNullOrEmpty Then Return

            'Schaltflächengruppe Beschriftung
            'Statisch beschriften-Steuerelement
            Dim controlStaticLabel As New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
            ' One gallery per group, with the next top-level index; it is added at the end only
            ' after all five entries are filled.
            controlStaticLabel.Name = $"{group.GetRibbonGroupName}StaticLabel"
            controlStaticLabel.Index = ctrlIndex
            controlStaticLabel.Caption = "Beschriftung"
            controlStaticLabel.Type = Serializer.Control.TypeEnum.GalleryControl
            controlStaticLabel.IsLarge = True
            controlStaticLabel.IconDLL = ""
            controlStaticLabel.SmallIconName = "Icons\Labeling16x16.png"
            controlStaticLabel.LargeIconName = "Icons\Labeling32x32.png"
            controlStaticLabel.ToolTipDescription = "Developer"
            controlStaticLabel.Visible = True
            controlStaticLabel.Enabled = True

            ' Gallery sub-indices: manual 0, selection 1, window 2, separator 3, settings 4.
            Dim labelIndex As Integer = 0

            ' Manual labeling is a point-drawing tool that needs a map as front window; like the
            ' selection and window entries, it starts disabled.
            Dim controlStaticLabelManually As Serializer.Control = Controls.GetDeveloperControl(labelIndex)
            controlStaticLabelManually.Type = Serializer.Control.TypeEnum.ToolButton
            controlStaticLabelManually.DrawMode = Global.CynoDor.Gis.MapInfo64.Contracts.MapInfoDrawMode.Point
            controlStaticLabelManually.Cursor = "128"
            controlStaticLabelManually.Name = $"{group.GetRibbonGroupName}StaticLabelManually"
            controlStaticLabelManually.IconDLL = ""
            controlStaticLabelManually.IsLarge = False
            controlStaticLabelManually.SmallIconName = "Icons\LabelingButton16x16.png"
            controlStaticLabelManually.LargeIconName = "Icons\LabelingButton32x32.png"
            controlStaticLabelManually.Index = labelIndex
            controlStaticLabelManually.Caption = "Manuell"
            controlStaticLabelManually.Calling = "StaticLabelButton"
            ' Every entry receives the application name and the label table, each passed through
            ' Quote with double-quote delimiters and joined by a comma.
            controlStaticLabelManually.CallingParameters = $"{gcf.ApplicationName.Quote("""", """")},{staticTable.Quote("""", """")}"
            controlStaticLabelManually.Enabled = False
            controlStaticLabelManually.RequiresFrontWindow = Serializer.Control.FrontWindowEnum.Map
            ' RequiresTable carries the chosen label table into the control description; the first
            ' three entries set it and the settings entry does not.
            controlStaticLabelManually.RequiresTable = staticTable

            controlStaticLabel.Controls.Add(controlStaticLabelManually)
            labelIndex += 1

            Dim controlStaticLabelSelection As Serializer.Control = Controls.GetDeveloperControl(labelIndex)
            controlStaticLabelSelection.Name = $"{group.GetRibbonGroupName}StaticLabelSelection"
            controlStaticLabelSelection.IconDLL = ""
            controlStaticLabelSelection.SmallIconName = "Icons\LabelingMulti16x16.png"
            controlStaticLabelSelection.LargeIconName = "Icons\LabelingMulti32x32.png"
            controlStaticLabelSelection.Index = labelIndex
            controlStaticLabelSelection.Caption = "Selektion"
            controlStaticLabelSelection.Calling = "StaticLabelSelection"
            controlStaticLabelSelection.CallingParameters = $"{gcf.ApplicationName.Quote("""", """")},{staticTable.Quote("""", """")}"
            controlStaticLabelSelection.Enabled = False
            ' Selection labeling declares a selection requirement instead of the map front-window
            ' requirement the other two use.
            controlStaticLabelSelection.RequiresSelection = Serializer.Control.BoolEnum.True
            controlStaticLabelSelection.RequiresTable = staticTable

            controlStaticLabel.Controls.Add(controlStaticLabelSelection)
            labelIndex += 1

            Dim controlStaticLabelWindow As Serializer.Control = Controls.GetDeveloperControl(labelIndex)
            controlStaticLabelWindow.Name = $"{group.GetRibbonGroupName}StaticLabelWindow"
            controlStaticLabelWindow.IconDLL = ""
            controlStaticLabelWindow.SmallIconName = "Icons\LabelingMulti16x16.png"
            controlStaticLabelWindow.LargeIconName = "Icons\LabelingMulti32x32.png"
            controlStaticLabelWindow.Index = labelIndex
            controlStaticLabelWindow.Caption = "Fenster"
            controlStaticLabelWindow.Calling = "StaticLabelWindow"
            controlStaticLabelWindow.CallingParameters = $"{gcf.ApplicationName.Quote("""", """")},{staticTable.Quote("""", """")}"
            controlStaticLabelWindow.Enabled = False
            controlStaticLabelWindow.RequiresFrontWindow = Serializer.Control.FrontWindowEnum.Map
            controlStaticLabelWindow.RequiresTable = staticTable

            controlStaticLabel.Controls.Add(controlStaticLabelWindow)
            labelIndex += 1

            ' The separator takes an index slot like any other entry, which is why labelIndex is
            ' incremented after it.
            controlStaticLabel.Controls.Add(Serializer.Controls.GetSeparator(labelIndex))
            labelIndex += 1

            Dim controlStaticLabelSettings As Serializer.Control = Controls.GetDeveloperControl(labelIndex)
            controlStaticLabelSettings.Name = $"{group.GetRibbonGroupName}StaticLabelSettings"
            controlStaticLabelSettings.IconDLL = ""
            controlStaticLabelSettings.SmallIconName = "Icons\LabelingSettings16x16.png"
            controlStaticLabelSettings.LargeIconName = "Icons\LabelingSettings32x32.png"
            controlStaticLabelSettings.Index = labelIndex
            controlStaticLabelSettings.Caption = "Einstellungen"
            controlStaticLabelSettings.Calling = "StaticLabelSettings"
            ' Settings is the only entry here that sets neither Enabled nor RequiresTable, so it
            ' keeps whatever GetDeveloperControl gave it.
            controlStaticLabelSettings.CallingParameters = $"{gcf.ApplicationName.Quote("""", """")},{staticTable.Quote("""", """")}"
            controlStaticLabel.Controls.Add(controlStaticLabelSettings)
            labelIndex += 1

            ' Always added once a label table has been found, since the gallery then holds five
            ' entries.
            ribGroup.Controls.Add(controlStaticLabel)
            ctrlIndex += 1

        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der StaticLabel-Steuerelemente " &
                         $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the four ALKIS builders in a fixed order, all sharing ctrlIndex, and wraps their
    ''' exceptions once more with an ALKIS-specific message.
    ''' </summary>
    Private Sub AddAlkis(group As Group, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            ' AddSearchAlkis has no Try of its own, so its errors are wrapped only here, while the
            ' other three are wrapped twice.
            AddSearchAlkis(group, groupCaption, ctrlIndex, ribGroup)
            AddStatisticAlkis(group, groupCaption, ctrlIndex, ribGroup)
            AddLegendAlkis(group, groupCaption, ctrlIndex, ribGroup)
            AddLinkAlkis(group, groupCaption, ctrlIndex, ribGroup)
        Catch ex As Exception
            Throw New Exception($"Fehler beim Erzeugen der ALKIS-Steuerelementen der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the fixed ALKIS search set: text box, parcel, optional person, address and combined
    ''' buttons, then a Sonstige drop-down. Example from ctrlIndex 0 with a Personen table: 0 to 4
    ''' for the five controls, 5 for the menu, leaving 6. Without that table, the menu gets 4 and 5
    ''' is passed on.
    ''' </summary>
    Private Sub AddSearchAlkis(group As Group, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Info.Debug.Write($"Erzeuge ALKIS Suchen für {groupCaption.Highlight}", "ShowGroupChooser")

        'Durchsuchte Werte
        'SearchBox
        Dim controlSearchBoxAlkis As New Serializer.Control
        controlSearchBoxAlkis.Name = $"{group.GetRibbonGroupName}SearchBoxAlkis"
        controlSearchBoxAlkis.Index = ctrlIndex
        controlSearchBoxAlkis.Caption = "Suche"
        controlSearchBoxAlkis.Type = Serializer.Control.TypeEnum.TextBox
        controlSearchBoxAlkis.IsLarge = False
        controlSearchBoxAlkis.IconDLL = ""
        controlSearchBoxAlkis.SmallIconName = "Icons\ExecuteArrow16x16.png"
        controlSearchBoxAlkis.LargeIconName = "Icons\ExecuteArrow32x32.png"
        controlSearchBoxAlkis.Orientation = Serializer.Control.OrientationEnum.Horizontal
        controlSearchBoxAlkis.Calling = "ALKIS_SucheBox"
        ' Only the literal {value} placeholder is passed; unlike the non-ALKIS search box, no
        ' table or field names are included.
        controlSearchBoxAlkis.CallingParameters = "{value}"
        controlSearchBoxAlkis.ToolTipDescription = "ALKIS"
        controlSearchBoxAlkis.ToolTipText = "Sucht in den ALKIS Daten."
        controlSearchBoxAlkis.Width = 150
        controlSearchBoxAlkis.Visible = True
        controlSearchBoxAlkis.Enabled = True
        ribGroup.Controls.Add(controlSearchBoxAlkis)
        ctrlIndex += 1

        'Suche Flurstück
        Dim controlSearchFlurstueck As New Serializer.Control
        controlSearchFlurstueck.Name = $"{group.GetRibbonGroupName}Searchflurstueck"
        controlSearchFlurstueck.Index = ctrlIndex
        controlSearchFlurstueck.Caption = "Flurstück"
        controlSearchFlurstueck.Type = Serializer.Control.TypeEnum.Button
        controlSearchFlurstueck.IsLarge = True
        controlSearchFlurstueck.IconDLL = ""
        controlSearchFlurstueck.SmallIconName = "Icons\ALKIS_SearchParcel16x16.png"
        controlSearchFlurstueck.LargeIconName = "Icons\ALKIS_SearchParcel32x32.png"
        controlSearchFlurstueck.Calling = "ALKIS_SucheFlurstueck"
        controlSearchFlurstueck.ToolTipDescription = "ALKIS"
        controlSearchFlurstueck.ToolTipText = "Öffnet den Dialog der Flurstückssuche"
        controlSearchFlurstueck.Visible = True
        controlSearchFlurstueck.Enabled = True
        ribGroup.Controls.Add(controlSearchFlurstueck)
        ctrlIndex += 1

        'Suche Person
        If group.Table.Any(Function(t) t.NameInternal.IsEqual("Personen", True)) Then
            ' The person search button appears only when the group has a table whose NameInternal
            ' matches Personen under IsEqual; otherwise the following controls shift down one
            ' index.
            Dim controlSearchPerson As New Serializer.Control
            controlSearchPerson.Name = $"{group.GetRibbonGroupName}SearchPerson"
            controlSearchPerson.Index = ctrlIndex
            controlSearchPerson.Caption = "Personen"
            controlSearchPerson.Type = Serializer.Control.TypeEnum.Button
            controlSearchPerson.IsLarge = True
            controlSearchPerson.IconDLL = ""
            controlSearchPerson.SmallIconName = "Icons\ALKIS_SearchPerson16x16.png"
            controlSearchPerson.LargeIconName = "Icons\ALKIS_SearchPerson32x32.png"
            controlSearchPerson.Calling = "ALKIS_SuchePerson"
            controlSearchPerson.ToolTipDescription = "ALKIS"
            controlSearchPerson.ToolTipText = "Öffnet den Dialog der Personensuche"
            controlSearchPerson.Visible = True
            controlSearchPerson.Enabled = True
            ribGroup.Controls.Add(controlSearchPerson)
            ctrlIndex += 1
        End If

        'Suche Adresse
        Dim controlSearchAdresse As New Serializer.Control
        controlSearchAdresse.Name = $"{group.GetRibbonGroupName}SearchAdresse"
        controlSearchAdresse.Index = ctrlIndex
        controlSearchAdresse.Caption = "Adresse"
        controlSearchAdresse.Type = Serializer.Control.TypeEnum.Button
        controlSearchAdresse.IsLarge = True
        controlSearchAdresse.IconDLL = ""
        controlSearchAdresse.SmallIconName = "Icons\ALKIS_SearchAddress16x16.png"
        controlSearchAdresse.LargeIconName = "Icons\ALKIS_SearchAddress32x32.png"
        controlSearchAdresse.Calling = "ALKIS_SucheAdresse"
        controlSearchAdresse.ToolTipDescription = "ALKIS"
        controlSearchAdresse.ToolTipText = "Öffnet den Dialog der Adresssuche"
        controlSearchAdresse.Visible = True
        controlSearchAdresse.Enabled = True
        ribGroup.Controls.Add(controlSearchAdresse)
        ctrlIndex += 1

        'Combinierte Suche
        Dim controlSearchCombined As New Serializer.Control
        controlSearchCombined.Name = $"{group.GetRibbonGroupName}SearchCombined"
        controlSearchCombined.Index = ctrlIndex
        controlSearchCombined.Caption = "Kombiniert"
        controlSearchCombined.Type = Serializer.Control.TypeEnum.Button
        controlSearchCombined.IsLarge = True
        controlSearchCombined.IconDLL = ""
        controlSearchCombined.SmallIconName = "Icons\ALKIS_SearchKombi16x16.png"
        controlSearchCombined.LargeIconName = "Icons\ALKIS_SearchKombi32x32.png"
        controlSearchCombined.Calling = "ALKIS_SucheKombi"
        controlSearchCombined.ToolTipDescription = "ALKIS"
        controlSearchCombined.ToolTipText = "Öffnet den Dialog der kombinierten Suche"
        controlSearchCombined.Visible = True
        controlSearchCombined.Enabled = True
        ribGroup.Controls.Add(controlSearchCombined)
        ctrlIndex += 1


        Dim MenuControlSearch As New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
        ' Uses the same macro-container name as the non-ALKIS search menu; the two never meet in
        ' one group because AddDeveloper builds only one branch.
        MenuControlSearch.Name = $"{group.GetMacroContainerName(MacroTypeEnum.Suchen)}"
        MenuControlSearch.Index = ctrlIndex
        MenuControlSearch.Caption = "Sonstige"
        MenuControlSearch.Type = Serializer.Control.TypeEnum.DropDownButton
        MenuControlSearch.IsLarge = True
        MenuControlSearch.IconDLL = ""
        MenuControlSearch.SmallIconName = "Icons\Search16x16.png"
        MenuControlSearch.LargeIconName = "Icons\Search32x32.png"
        MenuControlSearch.ToolTipDescription = "ALKIS"
        MenuControlSearch.Visible = True
        MenuControlSearch.Enabled = True
        Dim controlSearchBase = MenuControlSearch


        ' Drop-down sub-indices: four search buttons 0 to 3, separator 4, options 5.
        Dim searchIndex As Integer = 0

        'Suche Tatsächliche Nutzung
        Dim controlSearchTatsaechlicheNutzung As New Serializer.Control
        controlSearchTatsaechlicheNutzung.Name = $"{group.GetRibbonGroupName}SearchTatsaechlicheNutzung"
        controlSearchTatsaechlicheNutzung.Index = searchIndex
        controlSearchTatsaechlicheNutzung.Caption = "Tatsächliche Nutzung"
        controlSearchTatsaechlicheNutzung.Type = Serializer.Control.TypeEnum.Button
        controlSearchTatsaechlicheNutzung.IsLarge = False
        controlSearchTatsaechlicheNutzung.IconDLL = ""
        controlSearchTatsaechlicheNutzung.SmallIconName = "Icons\Search16x16.png"
        controlSearchTatsaechlicheNutzung.LargeIconName = "Icons\Search32x32.png"
        controlSearchTatsaechlicheNutzung.Calling = "ALKIS_SucheTatsächlicheNutzung"
        controlSearchTatsaechlicheNutzung.ToolTipDescription = "ALKIS"
        controlSearchTatsaechlicheNutzung.ToolTipText = "Öffnet den Dialog der Suche nach der tatsächlichen Nutzung."
        controlSearchTatsaechlicheNutzung.Visible = True
        controlSearchTatsaechlicheNutzung.Enabled = True
        controlSearchBase.Controls.Add(controlSearchTatsaechlicheNutzung)
        searchIndex += 1

        'Suche Nutzung
        Dim controlSearchNutzung As New Serializer.Control
        controlSearchNutzung.Name = $"{group.GetRibbonGroupName}SearchNutzung"
        controlSearchNutzung.Index = searchIndex
        controlSearchNutzung.Caption = "Nutzung"
        controlSearchNutzung.Type = Serializer.Control.TypeEnum.Button
        controlSearchNutzung.IsLarge = False
        controlSearchNutzung.IconDLL = ""
        controlSearchNutzung.SmallIconName = "Icons\Search16x16.png"
        controlSearchNutzung.LargeIconName = "Icons\Search32x32.png"
        controlSearchNutzung.Calling = "ALKIS_SucheNutzung"
        controlSearchNutzung.ToolTipDescription = "ALKIS"
        controlSearchNutzung.ToolTipText = "Öffnet den Dialog der Suche nach der Nutzung."
        controlSearchNutzung.Visible = True
        controlSearchNutzung.Enabled = True
        controlSearchBase.Controls.Add(controlSearchNutzung)
        searchIndex += 1

        'Suche Buchungsblatt
        Dim controlSearchBuchungsblatt As New Serializer.Control
        controlSearchBuchungsblatt.Name = $"{group.GetRibbonGroupName}SearchBuchungsblatt"
        controlSearchBuchungsblatt.Index = searchIndex
        controlSearchBuchungsblatt.Caption = "Buchungsblatt"
        controlSearchBuchungsblatt.Type = Serializer.Control.TypeEnum.Button
        controlSearchBuchungsblatt.IsLarge = False
        controlSearchBuchungsblatt.IconDLL = ""
        controlSearchBuchungsblatt.SmallIconName = "Icons\Search16x16.png"
        controlSearchBuchungsblatt.LargeIconName = "Icons\Search32x32.png"
        controlSearchBuchungsblatt.Calling = "ALKIS_SucheBuchungsblatt"
        controlSearchBuchungsblatt.ToolTipDescription = "ALKIS"
        controlSearchBuchungsblatt.ToolTipText = "Öffnet den Dialog der Suche nach dem Buchungsblatt."
        controlSearchBuchungsblatt.Visible = True
        controlSearchBuchungsblatt.Enabled = True
        controlSearchBase.Controls.Add(controlSearchBuchungsblatt)
        searchIndex += 1

        'Suche Nachbarn
        Dim controlSearchNachbar As New Serializer.Control
        controlSearchNachbar.Name = $"{group.GetRibbonGroupName}SearchNachbarn"
        controlSearchNachbar.Index = searchIndex
        controlSearchNachbar.Caption = "Angrenzende Flurstücke"
        controlSearchNachbar.Type = Serializer.Control.TypeEnum.Button
        controlSearchNachbar.IsLarge = False
        controlSearchNachbar.IconDLL = ""
        controlSearchNachbar.SmallIconName = "Icons\Search16x16.png"
        controlSearchNachbar.LargeIconName = "Icons\Search32x32.png"
        controlSearchNachbar.Calling = "ALKIS_NachbarnSuchen"
        controlSearchNachbar.ToolTipDescription = "ALKIS"
        controlSearchNachbar.ToolTipText = "Selektiert alle angrenzenden Flurstücke."
        controlSearchNachbar.Visible = True
        controlSearchNachbar.Enabled = True
        controlSearchBase.Controls.Add(controlSearchNachbar)
        searchIndex += 1

        ' The separator separates the four search dialogs from the options button and uses its own
        ' index slot.
        controlSearchBase.Controls.Add(Serializer.Controls.GetSeparator(searchIndex))
        searchIndex += 1

        'Suchoptionen
        Dim controlSearchOptionen As New Serializer.Control
        controlSearchOptionen.Name = $"{group.GetRibbonGroupName}SearchOptions"
        controlSearchOptionen.Index = searchIndex
        controlSearchOptionen.Caption = "Suchoptionen"
        controlSearchOptionen.Type = Serializer.Control.TypeEnum.Button
        controlSearchOptionen.IsLarge = False
        controlSearchOptionen.IconDLL = ""
        controlSearchOptionen.SmallIconName = "Icons\Settings16x16.png"
        controlSearchOptionen.LargeIconName = "Icons\Settings32x32.png"
        controlSearchOptionen.Calling = "ALKIS_Suchoptionen"
        controlSearchOptionen.ToolTipDescription = "ALKIS"
        controlSearchOptionen.ToolTipText = "Öffnet den Dialog der Suchoptionen."
        controlSearchOptionen.Visible = True
        controlSearchOptionen.Enabled = True
        controlSearchBase.Controls.Add(controlSearchOptionen)
        searchIndex += 1


        ' Unlike AddSearch, this menu is added unconditionally, since it always holds six entries.
        ribGroup.Controls.Add(controlSearchBase)
        ctrlIndex += 1

    End Sub

    ''' <summary>
    ''' Builds the ALKIS Statistik drop-down with four statistic buttons, a separator and a
    ''' data-state button, taking one top-level index.
    ''' </summary>
    Private Sub AddStatisticAlkis(group As Group, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge Statistik für {groupCaption.Highlight}", "ShowGroupChooser")

            'Schaltflächengruppe Statistik
            'Statistik-Steuerelement
            Dim controlStatisticBase = New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
            controlStatisticBase.Name = $"{group.GetRibbonGroupName}Statistics"
            controlStatisticBase.Index = ctrlIndex
            controlStatisticBase.Caption = "Statistik"
            controlStatisticBase.Type = Serializer.Control.TypeEnum.DropDownButton
            controlStatisticBase.IsLarge = True
            controlStatisticBase.IconDLL = ""
            controlStatisticBase.SmallIconName = "Icons\Statistic16x16.png"
            controlStatisticBase.LargeIconName = "Icons\Statistic32x32.png"
            controlStatisticBase.ToolTipDescription = "ALKIS"
            controlStatisticBase.Visible = True
            controlStatisticBase.Enabled = True
            ' The menu is added to ribGroup before its entries exist; the entries added afterwards
            ' still appear because the list holds the same control object.
            ribGroup.Controls.Add(controlStatisticBase)
            ctrlIndex += 1

            ' Entry indices: 0 to 3 for the statistics, 4 for the separator, 5 for Datenstand.
            Dim statisticIndex As Integer = 0

            'Statistik Gemarkungsfläche
            Dim controlStatisticGemarkung As New Serializer.Control
            controlStatisticGemarkung.Name = $"{group.GetRibbonGroupName}StatisticGemarkung"
            controlStatisticGemarkung.Index = statisticIndex
            controlStatisticGemarkung.Caption = "Gemarkungsfläche"
            controlStatisticGemarkung.Type = Serializer.Control.TypeEnum.Button
            controlStatisticGemarkung.IsLarge = False
            controlStatisticGemarkung.IconDLL = ""
            controlStatisticGemarkung.SmallIconName = "Icons\Statistic16x16.png"
            controlStatisticGemarkung.LargeIconName = "Icons\Statistic32x32.png"
            controlStatisticGemarkung.Calling = "ALKIS_StatistikGemarkung"
            controlStatisticGemarkung.ToolTipDescription = "ALKIS"
            controlStatisticGemarkung.ToolTipText = "Erstellt eine Statistik über die Gemarkungen mit Fläche."
            controlStatisticGemarkung.Visible = True
            controlStatisticGemarkung.Enabled = True
            controlStatisticBase.Controls.Add(controlStatisticGemarkung)
            statisticIndex += 1

            'Statistik Gesamtfläche
            Dim controlStatisticGesamtflaeche As New Serializer.Control
            controlStatisticGesamtflaeche.Name = $"{group.GetRibbonGroupName}StatisticGesamtflaeche"
            controlStatisticGesamtflaeche.Index = statisticIndex
            controlStatisticGesamtflaeche.Caption = "Gesamtfläche"
            controlStatisticGesamtflaeche.Type = Serializer.Control.TypeEnum.Button
            controlStatisticGesamtflaeche.IsLarge = False
            controlStatisticGesamtflaeche.IconDLL = ""
            controlStatisticGesamtflaeche.SmallIconName = "Icons\Statistic16x16.png"
            controlStatisticGesamtflaeche.LargeIconName = "Icons\Statistic32x32.png"
            controlStatisticGesamtflaeche.Calling = "ALKIS_StatistikGesamtflaeche"
            controlStatisticGesamtflaeche.ToolTipDescription = "ALKIS"
            controlStatisticGesamtflaeche.ToolTipText = "Gibt die Gesamtfläche aller geladenen Flurstücke aus."
            controlStatisticGesamtflaeche.Visible = True
            controlStatisticGesamtflaeche.Enabled = True
            controlStatisticBase.Controls.Add(controlStatisticGesamtflaeche)
            statisticIndex += 1

            'Statistik Nutzungsart
            Dim controlStatisticNutzungsart As New Serializer.Control
            controlStatisticNutzungsart.Name = $"{group.GetRibbonGroupName}StatisticNutzungsart"
            controlStatisticNutzungsart.Index = statisticIndex
            controlStatisticNutzungsart.Caption = "Nutzungsart"
            controlStatisticNutzungsart.Type = Serializer.Control.TypeEnum.Button
            controlStatisticNutzungsart.IsLarge = False
            controlStatisticNutzungsart.IconDLL = ""
            controlStatisticNutzungsart.SmallIconName = "Icons\Statistic16x16.png"
            controlStatisticNutzungsart.LargeIconName = "Icons\Statistic32x32.png"
            controlStatisticNutzungsart.Calling = "ALKIS_StatistikNutzungsart"
            controlStatisticNutzungsart.ToolTipDescription = "ALKIS"
            controlStatisticNutzungsart.ToolTipText = "Erstellt eine Statistik über alle Nutzungsarten."
            controlStatisticNutzungsart.Visible = True
            controlStatisticNutzungsart.Enabled = True
            controlStatisticBase.Controls.Add(controlStatisticNutzungsart)
            statisticIndex += 1

            'Statistik Gemarkung mit Nutzungsart
            Dim controlStatisticGemarkungNutzungsart As New Serializer.Control
            controlStatisticGemarkungNutzungsart.Name = $"{group.GetRibbonGroupName}StatisticGemarkungNutzungsart"
            controlStatisticGemarkungNutzungsart.Index = statisticIndex
            controlStatisticGemarkungNutzungsart.Caption = "Gemarkung mit Nutzungsart"
            controlStatisticGemarkungNutzungsart.Type = Serializer.Control.TypeEnum.Button
            controlStatisticGemarkungNutzungsart.IsLarge = False
            controlStatisticGemarkungNutzungsart.IconDLL = ""
            controlStatisticGemarkungNutzungsart.SmallIconName = "Icons\Statistic16x16.png"
            controlStatisticGemarkungNutzungsart.LargeIconName = "Icons\Statistic32x32.png"
            controlStatisticGemarkungNutzungsart.Calling = "ALKIS_StatistikGemNutzungsart"
            controlStatisticGemarkungNutzungsart.ToolTipDescription = "ALKIS"
            controlStatisticGemarkungNutzungsart.ToolTipText = "Erstellt eine Statistik über alle Gemarkungen mit den Nutzungsarten."
            controlStatisticGemarkungNutzungsart.Visible = True
            controlStatisticGemarkungNutzungsart.Enabled = True
            controlStatisticBase.Controls.Add(controlStatisticGemarkungNutzungsart)
            statisticIndex += 1

            controlStatisticBase.Controls.Add(Serializer.Controls.GetSeparator(statisticIndex))
            statisticIndex += 1

            'Statistik Datenstand
            Dim controlStatisticDatenstand As New Serializer.Control
            controlStatisticDatenstand.Name = $"{group.GetRibbonGroupName}StatisticDatenstand"
            controlStatisticDatenstand.Index = statisticIndex
            controlStatisticDatenstand.Caption = "Datenstand"
            controlStatisticDatenstand.Type = Serializer.Control.TypeEnum.Button
            controlStatisticDatenstand.IsLarge = False
            controlStatisticDatenstand.IconDLL = ""
            controlStatisticDatenstand.SmallIconName = "Icons\Calendar16x16.png"
            controlStatisticDatenstand.LargeIconName = "Icons\Calendar32x32.png"
            controlStatisticDatenstand.Calling = "ALKIS_StatistikDatenstand"
            controlStatisticDatenstand.ToolTipDescription = "ALKIS"
            controlStatisticDatenstand.ToolTipText = "Zeigt das Datum der letzten Konvertierung."
            controlStatisticDatenstand.Visible = True
            controlStatisticDatenstand.Enabled = True
            controlStatisticBase.Controls.Add(controlStatisticDatenstand)
            statisticIndex += 1

        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der Statistik-Steuerelementen " &
                             $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ALKIS Legende drop-down with two entries; the menu and both entries use icons
    ''' from the MapInfo.StyleResources DLL rather than the local Icons folder.
    ''' </summary>
    Private Sub AddLegendAlkis(group As Group, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge Statistik für {groupCaption.Highlight}", "ShowGroupChooser")

            'Schaltflächengruppe Legende
            'Legende-Steuerelement
            Dim controlLegendBase = New Serializer.Control With {.Controls = New List(Of Serializer.Control)}
            controlLegendBase.Name = $"{group.GetRibbonGroupName}Legends"
            controlLegendBase.Index = ctrlIndex
            controlLegendBase.Caption = "Legende"
            controlLegendBase.Type = Serializer.Control.TypeEnum.DropDownButton
            controlLegendBase.IsLarge = True
            controlLegendBase.IconDLL = "MapInfo.StyleResources"
            controlLegendBase.SmallIconName = "images/mapping/insertlegend_16x16.png"
            controlLegendBase.LargeIconName = "images/mapping/insertlegend_32x32.png"
            controlLegendBase.ToolTipDescription = "ALKIS"
            controlLegendBase.Visible = True
            controlLegendBase.Enabled = True

            ' The counter keeps the name statisticIndex but numbers the legend entries, 0 and 1.
            Dim statisticIndex As Integer = 0

            'Legende Nutzungsart
            Dim controlLegendNutzungsart As New Serializer.Control
            controlLegendNutzungsart.Name = $"{group.GetRibbonGroupName}LegendNutzungsart"
            controlLegendNutzungsart.Index = statisticIndex
            controlLegendNutzungsart.Caption = "Nutzungsart"
            controlLegendNutzungsart.Type = Serializer.Control.TypeEnum.Button
            controlLegendNutzungsart.IsLarge = False
            controlLegendNutzungsart.IconDLL = "MapInfo.StyleResources"
            controlLegendNutzungsart.SmallIconName = "images/mapping/insertlegend_16x16.png"
            controlLegendNutzungsart.LargeIconName = "images/mapping/insertlegend_32x32.png"
            controlLegendNutzungsart.Calling = "ALKIS_LegendeNutzung"
            controlLegendNutzungsart.ToolTipDescription = "ALKIS"
            controlLegendNutzungsart.ToolTipText = "Erstellt eine kartographische Legende zu den Nutzungsarten."
            controlLegendNutzungsart.Visible = True
            controlLegendNutzungsart.Enabled = True
            controlLegendBase.Controls.Add(controlLegendNutzungsart)
            statisticIndex += 1

            'Legende Gebäudeklasse
            Dim controlLegendGebaeude As New Serializer.Control
            controlLegendGebaeude.Name = $"{group.GetRibbonGroupName}LegendGebaeudeklasse"
            controlLegendGebaeude.Index = statisticIndex
            controlLegendGebaeude.Caption = "Gebäudeklasse"
            controlLegendGebaeude.Type = Serializer.Control.TypeEnum.Button
            controlLegendGebaeude.IsLarge = False
            controlLegendGebaeude.IconDLL = "MapInfo.StyleResources"
            controlLegendGebaeude.SmallIconName = "images/mapping/insertlegend_16x16.png"
            controlLegendGebaeude.LargeIconName = "images/mapping/insertlegend_32x32.png"
            controlLegendGebaeude.Calling = "ALKIS_LegendeGebaeude"
            controlLegendGebaeude.ToolTipDescription = "ALKIS"
            controlLegendGebaeude.ToolTipText = "Erstellt eine kartographische Legende zu den Gebäudeklassen."
            controlLegendGebaeude.Visible = True
            controlLegendGebaeude.Enabled = True
            controlLegendBase.Controls.Add(controlLegendGebaeude)
            statisticIndex += 1

            ' Added after both entries are in place, taking the next top-level index.
            ribGroup.Controls.Add(controlLegendBase)
            ctrlIndex += 1

        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der Legenden-Steuerelementen " &
                             $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds export and import buttons for an external link program. This happens only when the
    ''' Database, LinkPath and TagesLinkApplication metadata are all set and the application value
    ''' matches one of two recognized program names. Otherwise ctrlIndex is left unchanged.
    ''' </summary>
    Private Sub AddLinkAlkis(group As Group, groupCaption As String, ByRef ctrlIndex As Integer, ByRef ribGroup As Serializer.Group)
        Try
            Info.Debug.Write($"Erzeuge Link für {groupCaption.Highlight}", "ShowGroupChooser")

            Dim dbName As String = group.GetGroupMetaDataValue(GroupMetaDataKey.Database)
            Dim LinkPfad As String = group.GetGroupMetaDataValue(GroupMetaDataKey.LinkPath)
            Dim LinkProgramm As String = group.GetGroupMetaDataValue(GroupMetaDataKey.TagesLinkApplication)

            ' dbName is only tested for presence; its value is not used anywhere else in this
            ' method.
            If dbName.IsNullOrEmpty OrElse LinkPfad.IsNullOrEmpty OrElse LinkProgramm.IsNullOrEmpty Then Return

            'Bestimme welches Link-Programm
            Dim Programm As String = ""
            ' Matching is a lowercase substring test checked in order, so a value containing both
            ' names takes the first; any other value adds no link controls.
            If LinkProgramm.ToLower.Contains("terawin") Then
                Programm = "Terawin"
            ElseIf LinkProgramm.ToLower.Contains("kolibri") Then
                Programm = "Kolibri"
            Else
                Return
            End If

            'Link-Datei vorhanden?
            If IO.File.Exists(LinkPfad) Then

                'Link einlesen
                MapBasicApplication.CallMapBasicSubroutine("ALKIS_ReadLink", New String() {Programm})
            End If

            ' Before these buttons are built, an existing file at LinkPath triggers the MapBasic
            ' subroutine ALKIS_ReadLink with the program name, so the link is read once during
            ' ribbon construction. A missing file only skips that read, and the buttons are still
            ' added. The quoted program name is the only calling parameter.
            Dim controlLinkExport = New Serializer.Control With {.Name = $"{group.GetRibbonGroupName}LinkExport", .Index = ctrlIndex, .Caption = $"{Programm} Export", .Type = 1, .IsLarge = 1, .IconDLL = "", .SmallIconName = "Icons\ALKIS_LinkExport16x16.png", .LargeIconName = "Icons\ALKIS_LinkExport32x32.png", .Calling = "ALKIS_WriteLink", .CallingParameters = $"{Programm.Quote("""", """")}", .ToolTipDescription = "ALKIS", .ToolTipText = "Exportiert eine Flurstücksauswahl.", .Visible = True, .Enabled = True}
            ribGroup.Controls.Add(controlLinkExport)
            ctrlIndex += 1

            ' The import button calls the same ALKIS_ReadLink routine as the read performed above,
            ' with the same quoted program name.
            Dim controlLinkImport As Serializer.Control = New Serializer.Control With {.Name = $"{group.GetRibbonGroupName}LinkImport", .Index = ctrlIndex, .Caption = $"{Programm} Import", .Type = 1, .IsLarge = 1, .IconDLL = "", .SmallIconName = "Icons\ALKIS_LinkImport16x16.png", .LargeIconName = "Icons\ALKIS_LinkImport32x32.png", .Calling = "ALKIS_ReadLink", .CallingParameters = $"{Programm.Quote("""", """")}", .ToolTipDescription = "ALKIS", .ToolTipText = "Import eine Flurstücksauswahl.", .Visible = True, .Enabled = True}
            ribGroup.Controls.Add(controlLinkImport)
            ctrlIndex += 1

        Catch ex As Exception
            Throw New Exception("Fehler beim Erzeugen der Legenden-Steuerelementen " &
                             $"der Gruppe {groupCaption.Highlight}", ex)
        End Try
    End Sub


#End Region

#Region "Close Group"

    ''' <summary>
    ''' Removes ribbon controls for groups in ExistingGroups that are absent from newGroups.
    ''' Example: existing {1, 2} and new {2, 3} remove only group 1. A null newGroups counts as
    ''' empty, so every existing group is removed.
    ''' </summary>
    Public Sub RemoveDeveloper(newGroups As List(Of Group))
        ' With no baseline there is nothing to compare against, so nothing is removed and
        ' ManagerRibbonBl is not called.
        If ExistingGroups.IsNullOrEmpty Then Return
        If newGroups.IsNullOrEmpty Then newGroups = New List(Of Group)
        For Each g In ExistingGroups.Where(Function(g1) newGroups.Exists(Function(g2) g1.GroupID = g2.GroupID) = False)
            ' Config-less groups had no developer group built, but they are still closed in
            ' ManagerRibbonBl.
            If Not g.ConfigFileName.IsNullOrEmpty Then RemoveDeveloper(g)
            Me.ManagerRibbonBl?.CloseGroup(g)
        Next
    End Sub

    ''' <summary>
    ''' Removes the group's ribbon group by name, then removes the tab when it holds at most two
    ''' groups. Failures are shown to the user and not rethrown, so the caller's loop continues with
    ''' CloseGroup.
    ''' </summary>
    Private Sub RemoveDeveloper(group As Group)
        Try
            Dim gcf = group.GetGcf
            ' Without a Gcf nothing is removed, which matches AddDeveloper building nothing in
            ' that case.
            If gcf.IsNull Then Return


            'Developer-Steuerelement entfernen
            RibbonSDK.Addin.RemoveControl(group.GetRibbonGroupName)

            'Developer-Tab entfernen, wenn leer
            Dim tab = GetRibbonTab(group)
            ' GetRibbonTab is reused for the lookup. If the tab is not registered, it returns a
            ' newly built description with one group, so the count test passes and RemoveControl
            ' is called with the tab name. Nothing, returned for an empty caption, skips this
            ' step.
            If tab.IsNotNull AndAlso tab.Groups.Count <= 2 Then RibbonSDK.Addin.RemoveControl(tab.Name)
        Catch ex As Exception
            ' Reported the same way as build errors in AddDeveloper, with the group name in the
            ' message and the original exception attached.
            Fehler.Message.Show(New Exception($"Beim Schließen der Gruppe {group.Name.Highlight} ist ein Fehler aufgetreten. Die Steuerelemente der Fachschale konnten nicht entfernt werden.", ex))
        End Try

    End Sub

#End Region

End Class
End Namespace
