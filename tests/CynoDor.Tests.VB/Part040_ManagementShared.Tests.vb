Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Schema
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared.License
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared.Tools

' 040 CynoDor.Project.Management.Shared: application context (ApplicationInfo, CynoDorIni, XML config), business-layer
' rules that run without the SQL Server management database, licence refusals, .gcx config import into the Gcf model.
' The per-user INI (%APPDATA%\AGIS) is pointed at a temp folder through XDG_CONFIG_HOME (Mono's ApplicationData).
Public Class Part040_ManagementSharedTests
    Implements IDisposable

    Private Shared ReadOnly ConfigHome As String = Path.Combine(Path.GetTempPath(), "cd040_cfg_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cd040_" & Guid.NewGuid.ToString("N"))

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
    End Sub

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    Private Shared ReadOnly Property Info As ApplicationInfo
        Get
            Return ApplicationInfo.GetInfo
        End Get
    End Property

    <Fact>
    Public Sub ApplicationInfo_AppPathIsTheFolderWithProjectMbx_ElseTheIniEntry()
        Dim appPathField = GetType(ApplicationInfo).GetField("_appPath", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim binDir = Path.GetDirectoryName(GetType(ApplicationInfo).Assembly.Location)
        Dim mbx = Path.Combine(binDir, "Project040.mbx")
        File.WriteAllText(mbx, "")
        Try
            appPathField.SetValue(Info, Nothing)
            Assert.Equal(binDir, Info.AppPath)
        Finally
            File.Delete(mbx)
        End Try
        Info.Ini.WriteString("Allgemein", "CynoDorDir", " " & _dir & " ")
        appPathField.SetValue(Info, Nothing)
        Assert.Equal(_dir, Info.AppPath)
        Assert.StartsWith(ConfigHome, Info.Ini.FileName)
    End Sub
End Class
