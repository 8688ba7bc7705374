Imports System.IO
Imports System.Reflection
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.Project.Management.Shared
Imports CynoDor.UpdateBaseLib

' 006 CynoDor.UpdateInstaller: the install steps of UpdateInstaller.DoWorking on a temporary application folder.
' DoWorking itself reads the installed versions from the SQL Server management database (GetCynoDorMetaData) and
' lists the zips as UpdateInfoModelCollection (045's WPF ViewModelBase), neither of which runs here; its steps
' (lock, extract and move, Metainfo deletions, unlock) are called one by one as DoWorking calls them.
' ApplicationInfo.Debug reads WPF's design mode: the test gives it the Debug that writes nothing.
Public Class Part006_UpdateInstallerTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cd006_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _app As String = Path.Combine(_dir, "app")

    Shared Sub New()
        ' The per-user INI in the temp folder Part040's tests give it (XDG_CONFIG_HOME).
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(Part040_ManagementSharedTests).TypeHandle)
    End Sub

    Public Sub New()
        Directory.CreateDirectory(_app)
        SetField(ApplicationInfo.GetInfo, "_appPath", _app)
        SetField(ApplicationInfo.GetInfo, "_debug", New CynoDor.Project.Management.Shared.Debug(CynoDorIni.DebugTypeEnum.None, ""))
        Config.ApplicationPath = _app
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetField(ApplicationInfo.GetInfo, "_appPath", Nothing)
        SetField(ApplicationInfo.GetInfo, "_logPath", Nothing)
        Directory.Delete(_dir, True)
    End Sub

    Private Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    Private Sub Write(relative As String, text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(_app, relative)))
        File.WriteAllText(Path.Combine(_app, relative), text)
    End Sub

    Private Function Read(relative As String) As String
        Return File.ReadAllText(Path.Combine(_app, relative))
    End Function

    <Fact>
    Public Sub Install_LocksExtractsMovesDeletesInsideTheAppOnlyAndUnlocks()
        Write("Project.mbx", "alt")
        Write("CynoDor.Management.exe", "alt")
        Write("old.dll", "alt")
        File.WriteAllText(Path.Combine(_dir, "outside.dll"), "bleibt")

        ' The downloaded update zip: Files/ goes into the application folder, MetaInfo/ tells what to delete.
        Dim content As String = Path.Combine(_dir, "content")
        Directory.CreateDirectory(Path.Combine(content, "Files", "Sub"))
        Directory.CreateDirectory(Path.Combine(content, "MetaInfo"))
        File.WriteAllText(Path.Combine(content, "Files", "CynoDor.Management.exe"), "neu")
        File.WriteAllText(Path.Combine(content, "Files", "Sub", "neu.dll"), "neu")
        Dim meta As New Metainfo
        meta.FilesToDelete.AddRange({"old.dll", Path.Combine("..", "outside.dll")})
        Metainfo.Serialize(Path.Combine(content, "MetaInfo", "Metainfo.xml"), meta)
        Dim zip As String = Path.Combine(Config.Client.GetDownloadDirectory("Project 64"), "UpdateProject.Project 64_8.0To8.1.zip")
        Directory.CreateDirectory(Path.GetDirectoryName(zip))
        Dim entries As New CynoDor.Shared.Tools.Zip.Entry4ZipCollection
        entries.AddDirectory(content, "")
        CynoDor.Shared.Tools.Zip.Create(entries, zip, Nothing, True)

        Dim installer As New CynoDor.UpdateInstaller.UpdateInstaller

        Part040_ManagementSharedTests.CallPrivate(installer, "CheckCallingApplicationAndLock")
        Assert.False(File.Exists(Path.Combine(_app, "Project.mbx")))
        Assert.Equal("alt", Read("Project.sic"))
        Assert.Equal("alt", Read("CynoDor.Management.sic"))

        Part040_ManagementSharedTests.CallPrivate(installer, "Extract", zip)
        Assert.Equal("neu", Read("CynoDor.Management.exe"))
        Assert.Equal("neu", Read(Path.Combine("Sub", "neu.dll")))

        Dim args As Object() = {New List(Of String) From {zip}, False}
        Part040_ManagementSharedTests.CallPrivate(installer, "DoMetainfoInstructions", args)
        Assert.False(File.Exists(Path.Combine(_app, "old.dll")))
        Assert.Equal("bleibt", File.ReadAllText(Path.Combine(_dir, "outside.dll")))
        Assert.True(CBool(args(1)))   ' the file outside the application path is a warning

        Part040_ManagementSharedTests.CallPrivate(installer, "UnLockApplication")
        Assert.Equal("alt", Read("Project.mbx"))                 ' not replaced: back from its .sic
        Assert.Equal("neu", Read("CynoDor.Management.exe"))      ' replaced: the new one stays
        Assert.Empty(Directory.GetFiles(_app, "*.sic"))
    End Sub

End Class
