Imports System.IO
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports GroupExporter = CynoDor.Project.Management.Client.ImExport.BL.Exporter
Imports CynoDor.Shared.Tools
Imports XmlModel = CynoDor.Project.Management.Client.ImExport.Xml

''' <summary>
''' 036 CynoDor.Management panels [F9]. Mono has no WPF: every view model and tree item of the panels
''' stands on SharedUI's ViewModelBase (a Brush field) and does not load here; groups, users, paths,
''' macros, archiving and the PDF reports read and write the SQL Server management database (EF).
''' What runs here is the import/export package: a group's XML tree written into a .geozip (with and
''' without password) and read back by the importer.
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

  <Fact>
  Public Sub GroupPackage_WrongPassword_IsNotRead()
    Dim zipFile = Export("geheim")
    Dim reader As New Importer(zipFile, "falsch")
    Assert.Null(reader.PreliminaryGroupInfo.Name)
    Assert.Contains("Die zu importierende Gruppe konnt nicht ermittelt werden.", reader.Messages)
  End Sub

End Class
