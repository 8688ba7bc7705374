Imports System.IO
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports GroupExporter = CynoDor.Project.Management.Client.ImExport.BL.Exporter
Imports CynoDor.Shared.Tools
Imports XmlModel = CynoDor.Project.Management.Client.ImExport.Xml
Imports StandInMapInfo = MapInfo.Application

''' <summary>
''' 036 CynoDor.Management panels. Mono has no WPF: every view model and tree item of the panels
''' stands on SharedUI's ViewModelBase (a Brush field) and does not load here; groups, users, paths,
''' macros, archiving and the PDF reports read and write the SQL Server management database (EF).
''' What runs here is the import/export package: a group's XML tree written into a .geozip (with and
''' without password) and read back by the importer; and the running MapInfo (COM stand-in) the macro
''' manager's theme and named-view macros are computed from.
''' </summary>
Public Class Part036_PanelsTests
  Implements IDisposable

  Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cd036p_" & Guid.NewGuid.ToString("N"))

  Public Sub New()
    Directory.CreateDirectory(_dir)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Directory.Delete(_dir, True)
    ' The exporter's temp folder comes from 040's ApplicationInfo singleton: dropped again, so other
    ' parts' tests build it with their own settings (INI folder).
    GetType(CynoDor.Project.Management.Shared.ApplicationInfo).GetField("_applicationInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' A group with a table and a macro shared with a user and a user group, as the exporter builds it.
  ''' </summary>
  Private Shared Function Tree() As XmlModel.CynoDorData
    Dim grp As New XmlModel.Group With {.GroupId = Guid.NewGuid, .Name = "Leitungen", .Order = "3"}
    grp.Tables.Tables.Add(New XmlModel.Table(Guid.NewGuid.ToString, "Kanal", "kanal.tab"))
    grp.Macros.Macros.Add(New XmlModel.Macro With {.Name = "Start", .Users = New XmlModel.MacroUsers,
                          .UserGroups = New XmlModel.MacroUserGroups})
    grp.Macros.Macros(0).Users.Users.Add(New XmlModel.MacroUser With {.Name = "meier"})
    grp.Macros.Macros(0).UserGroups.UserGroups.Add(New XmlModel.MacroUserGroup With {.Name = "Planung", .Users = New XmlModel.MacroUserGroupUsers})
    grp.Macros.Macros(0).UserGroups.UserGroups(0).Users.Users.Add(New XmlModel.MacroUserGroupUser With {.Name = "schulz"})
    Dim data As New XmlModel.CynoDorData With {.GeoZipVersion = ExporterBase.GeoZipVersion.ToString, .HasGroup = True}
    data.Groups.GroupList.Add(grp)
    Return data
  End Function

  Private Function Export(password As String) As String
    Dim settings As New ExportSettings("Leitungen") With {.ExportZipPassword = password, .DoExportMacros = False,
                                                          .DoExportFileMacros = False, .DoExportConfig = False}
    Dim zipFile = Path.Combine(_dir, settings.Filename)
    ' Without a group to load, the exporter writes the tree it holds.
    Dim exp As New GroupExporter With {.Settings = settings, .ExportingDataXmlTree = Tree()}
    exp.ExportGroup(Nothing, zipFile)
    Return zipFile
  End Function

  <Theory>
  <InlineData(Nothing)>
  <InlineData("geheim")>
  Public Sub GroupPackage_ExportToZip_ImportReadsItBack(password As String)
    Dim zipFile = Export(password)
    Assert.True(File.Exists(zipFile))
    Assert.Equal(password IsNot Nothing, Zip.UsesEncryption(zipFile))

    Dim reader As New Importer(zipFile, password)
    Assert.Equal("Leitungen", reader.PreliminaryGroupInfo.Name)
    Assert.True(reader.HasGroupData)
    Assert.Equal(New Version(1, 1), reader.ImportGeoZipVersion)
  End Sub

  ''' <summary>
  ''' A theme macro is computed from the theme layers of the running MapInfo's front map. The view model
  ''' (ManagerMacroThemeControlVM) does not load under Mono: this is the MapInfo it takes and what it asks of it.
  ''' </summary>
  <Fact>
  Public Sub ThemeMacro_RunningMapInfo_GivesTheFrontMapsThemeLayer()
    GetType(CynoDor.Gis.MapInfo.Common).GetField("_Mi", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    StandInMapInfo.Start()
    With StandInMapInfo.EvalValues
      .Add("FrontWindow()", "102")
      .Add("windowinfo(FrontWindow(), 3)", "1")
      .Add("MapperInfo(102,9)", "2")
      .Add("LayerInfo(102, 1, 1)", "Flur (Nutzung)")
      .Add("LayerInfo(102, 1, 24)", "3")
      .Add("LayerInfo(102, 2, 1)", "Flur")
      .Add("LayerInfo(102, 2, 24)", "0")
    End With

    Dim gis As IGisMain = New CynoDor.Gis.MainGis(New CynoDor.Gis.MapInfo.Application())
    Dim map = gis.GisApplication.Map(CInt(gis.GisApplication.FrontMapAlias()))
    Dim themes As New List(Of String)
    For i = 0 To map.Layers.Count - 1
      If map.Layer(i).Typ = IGisApplication.IMapper.ILayer.LayerTyp.Thematic Then themes.Add(map.Layer(i).Name)
    Next
    Assert.Equal({"Flur (Nutzung)"}, themes)
  End Sub

  <Fact>
  Public Sub GroupPackage_WrongPassword_IsNotRead()
    Dim zipFile = Export("geheim")
    Dim reader As New Importer(zipFile, "falsch")
    Assert.Null(reader.PreliminaryGroupInfo.Name)
    Assert.Contains("Die zu importierende Gruppe konnt nicht ermittelt werden.", reader.Messages)
  End Sub

  ''' <summary>
  ''' A package whose root XML is no export tree: the importer says so instead of going on silently.
  ''' </summary>
  <Fact>
  Public Sub GroupPackage_RootXmlNotAnExport_IsReported()
    Dim xmlFile = Path.Combine(_dir, "Leitungen.xml")
    File.WriteAllText(xmlFile, "<Fremd />")
    Dim files As New Zip.Entry4ZipCollection
    files.AddFile(xmlFile, "")
    Dim zipFile = Path.Combine(_dir, "Leitungen.geozip")
    Zip.Create(files, zipFile, Nothing, True)

    Dim reader As New Importer(zipFile, Nothing)
    Assert.Null(reader.PreliminaryGroupInfo.Name)
    Assert.Contains("Die Exportdatei konnte nicht gelesen werden.", reader.Messages)
  End Sub

End Class
