Imports System.IO
Imports System.Reflection
Imports CynoDor.Project2
Imports CynoDor.Project2.MITools
Imports MapInfo.Types

' 042 CynoDor.Project2 (the MapInfo Pro add-in library) on the stand-in host: projection catalogue read from the file
' MapInfo names, workspace errors classified by their message, ini values MapBasic reads and writes, the licence
' check that gives no licence here. The WMS legend's layers hold WPF view models (LayerLegendenInfo): not run on Mono.
Public Class Part042_Project2Tests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cd042_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _host As New StandInMapInfoPro()

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' 040's one ApplicationInfo keeps its per-user INI in this temp folder (Mono's ApplicationData) and is dropped afterwards.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _dir)
        ' A host that serves no automation object: 042's MapBasic goes through its .NET API.
        Global.MapInfo.Application.Stop()
        Globals.Init(_host, Nothing, Path.Combine(_dir, "CynoDor.Resources.xml"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(CynoDor.Project.Management.Shared.ApplicationInfo).GetField("_applicationInfo", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Directory.Delete(_dir, True)
    End Sub

    <Fact>
    Public Sub ProjectionParser_ReadsCategoriesAndEpsgFromTheFileMapInfoLocates()
        Dim prj = Path.Combine(_dir, "MapInfoW.prj")
        File.WriteAllLines(prj, {"""Ohne Kategorie"", 1, 0", """--- Longitude / Latitude ---""",
                                 """Longitude / Latitude (WGS 84) \p4326"", 1, 104", """Ohne Code"", 1, 0",
                                 """--- UTM ---""", """UTM Zone 32 (ETRS89) \p25832"", 8, 115, 7, 9, 0, 0.9996, 500000, 0"},
                           Text.Encoding.GetEncoding(1252))
        _host.EvalValues("LocateFile$(6)") = prj

        Dim parser As New ProjectionParser()

        Assert.Equal({"Longitude / Latitude", "UTM"}, parser.CoordSysCategories.Select(Function(c) c.Name))
        Assert.Equal({"Longitude / Latitude (WGS 84)|4326|Longitude / Latitude", "Ohne Code|0|Longitude / Latitude", "UTM Zone 32 (ETRS89)|25832|UTM"},
                     parser.CoordSysMembers.Select(Function(m) $"{m.Name}|{m.EPSG}|{m.Category.Name}"))
    End Sub

    <Theory>
    <InlineData("Tabelle Strassen ist nicht geöffnet.", 311)>
    <InlineData("Table Roads is not open.", 311)>
    <InlineData("Variable or field Roads.Name not defined.", 1)>
    <InlineData("  Layer is read-only and cannot be edited. ", 963)>
    <InlineData("Layer is read-only and cannot be edited. (2)", 0)>
    Public Sub WorkspaceLoader_ClassifiesTheInnermostMessage(message As String, code As Integer)
        Dim exType = GetType(WorkspaceLoader).GetNestedType("WorkspaceLoaderException", BindingFlags.NonPublic)
        Dim wrapped As New Exception("Workspace", New Exception(message))

        Dim ex = Activator.CreateInstance(exType, wrapped)

        Assert.Equal(code, CInt(exType.GetProperty("ErrorCode").GetValue(ex)))
    End Sub

    <Fact>
    Public Sub CloseGroupCollection_WithoutACollectionClosesAllTablesInMapInfo()
        Dim closed = New ManagementBL().CloseGroupCollection(Nothing)

        Assert.True(closed)
        Assert.Contains(_host.Log, Function(l) l.StartsWith("Do: Close All"))
    End Sub

    <Fact>
    Public Sub IniValues_WrittenByMapBasicAreReadBack()
        Dim key = "Key" & Guid.NewGuid.ToString("N")

        MapBasicEntryPoints.SetIniWert("Part042", key, "Wert 1")

        Assert.Equal("Wert 1", MapBasicEntryPoints.GetIniWert("Part042", key, "leer"))
        Assert.Equal("leer", MapBasicEntryPoints.GetIniWert("Part042", key & "x", "leer"))
    End Sub

    <Theory>
    <InlineData(CynoDor.Project.ManagementData.MacroTypeEnum.Thematische_Karte)>
    <InlineData(CynoDor.Project.ManagementData.MacroTypeEnum.Kartenansicht)>
    <InlineData(CynoDor.Project.ManagementData.MacroTypeEnum.Sonstiges)>
    Public Sub MacroButton_OfAMapMacroNeedsAMapWindow(type As CynoDor.Project.ManagementData.MacroTypeEnum)
        ' The ribbon builds a group's macro button from its menu entry (ManagerRibbonBl.AddRibbonButton).
        Dim entry As New ManagerRibbon.MenuMacro With {.Macro = New CynoDor.Project.ManagementData.Macro With {.Name = "Thema", .MacroType = type}}

        Dim button = New ManagerRibbon.MacroControl(entry, "btnThema", False, 0, "TabGruppe").RibbonControl

        Assert.Equal(CynoDor.Gis.MapInfo64.Serializer.Control.FrontWindowEnum.Map, button.RequiresFrontWindow)
        Assert.Equal("Es wird ein aktives Kartenfenster benötigt.", button.ToolTipDisabledText)
    End Sub

    <Fact>
    Public Sub MacroButton_OfAMacroNamingItsParentControl_GoesToThatDeveloperTab()
        Dim entry As New ManagerRibbon.MenuMacro With {.Macro = New CynoDor.Project.ManagementData.Macro With {.Name = "Thema", .ParentRibbonControl = "Kanal"}}

        Dim button = New ManagerRibbon.MacroControl(entry, "btnThema", False, 0, "")

        Assert.Equal("TabDeveloperKanal", button.ParentControlName)
    End Sub

    <Fact>
    Public Sub CheckLicense_GivesNoLicenceWithoutTheManagementDatabase()
        ' The licence is looked up in the management database (SQL Server), which does not run here; the check stops there
        ' (unset connection, or no server to connect to): the check gives no licence type.
        Assert.ThrowsAny(Of Exception)(Function() MapBasicEntryPoints.CheckLicense("CynoDor", Nothing, False, False))
    End Sub
End Class
