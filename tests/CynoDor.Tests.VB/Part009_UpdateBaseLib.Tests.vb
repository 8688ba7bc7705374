Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports CynoDor.Contracts.Update
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.UpdateBaseLib
Imports CynoDor.UpdateBaseLib.Model
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.UpdateBaseLib.UpdateService
Imports CynoDor.UpdateBaseLib.ViewModel

' 009 CynoDor.UpdateBase.Lib: update check and download against the stand-in UpdateService (stubs/UpdateService),
' version numbers, client config, progress workers. UpdateInfoModel(Collection) derive from 045's WPF ViewModelBase
' and do not load under Mono; they are not touched here.
Public Class Part009_UpdateBaseLibTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cd009_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
        Config.ApplicationPath = _dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>An update zip as the service offers it: a file under Files/, optionally the Metainfo under MetaInfo/.</summary>
    Private Function MakeZip(folder As String, name As String, messageTip As String) As String
        Dim content As String = Path.Combine(_dir, "content_" & name)
        Directory.CreateDirectory(Path.Combine(content, "Files"))
        Directory.CreateDirectory(Path.Combine(content, "MetaInfo"))
        Dim files As New List(Of String) From {Path.Combine(content, "Files", "CynoDor.Management.exe")}
        IO.File.WriteAllText(files(0), New String("x"c, 300000))
        If messageTip IsNot Nothing Then
            Dim meta As New Metainfo With {.MessageTip = messageTip}
            meta.FilesToDelete.Add("old.dll")
            files.Add(Path.Combine(content, "MetaInfo", "Metainfo.xml"))
            Metainfo.Serialize(files(1), meta)
        End If
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, name)
        CynoDor.Shared.Tools.Zip.Create(files, content, file, True)
        Return file
    End Function

    Private Function StartService(zips As String) As UpdateService.UpdateServiceHost
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim host As New UpdateService.UpdateServiceHost(zips, $"http://127.0.0.1:{port}/")
        Config.Client.UpdateServiceUrl = host.ServiceUri.ToString
        Return host
    End Function

    <Fact>
    Public Sub UpdateCheck_FindsNewestVersionAndUpdateInfos()
        Dim zips As String = Path.Combine(_dir, "zips")
        MakeZip(zips, "UpdateProject.Project 64_7.0To7.5.zip", Nothing)
        MakeZip(zips, "UpdateProject.Project 64_8.0To8.1.zip", "Neu in 8.1")
        Directory.CreateDirectory(Config.Client.GetUpdateDirectory)
        VersionInfo.Serialize(Config.Client.GetVersionInfoFilename, New VersionInfo With {.Version = "8.0.0.0", .Type = "Final"})

        Using StartService(zips)
            Dim worker As New UpdateWorker(Of ClientCynoDorInfo)(Nothing)
            Dim customerId As String = Guid.NewGuid.ToString
            worker.Init(True, "Project", customerId, "srv", "db")
            If worker.UpdatingState = UpdatingStates.NetworkNotAvailable Then
                ' A machine without a network interface: the worker does not ask the service; ask through its Info.
                worker.Info.Init(True, "Project", customerId, "srv", "db", worker.MinimumStage)
            End If

            Assert.Null(worker.RequestError)
            Assert.Equal("8.0", worker.Info.InstalledVersion("Project 64").ShortDisplay)
            Assert.Equal("8.1", worker.Info.NewestVersion("Project 64").ShortDisplay)
            Assert.Equal("8.1", worker.Info.Info.NewestVersion)
            Assert.True(worker.NewUpdateAvailable)
            Assert.Contains("8.1", worker.GetDetailedUpdateMessage())

            Using client = Globals.UpdateServiceClient
                Dim infos = client.GetUpdateInfos2("Project", "Project 64", "8.0", Guid.NewGuid, worker.MinimumStage)
                Assert.Equal("UpdateProject.Project 64_8.0To8.1.zip", Assert.Single(infos)._Filename)
                Assert.Equal("Neu in 8.1", infos(0)._UpdateMessage)
                Assert.Null(client.GetNewestVersion2("Project", "Project 64", "8.1", Guid.NewGuid, "srv", "db", worker.MinimumStage))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheck_ReportsTheUpdateOfAnAppNotFirstInTheConfig()
        ' CynoDor's own component is "Project", behind "Project 64" of the app Project in the built-in config.
        Dim zips As String = Path.Combine(_dir, "zips")
        MakeZip(zips, "UpdateCynoDor.Project_8.0To8.1.zip", "Neu in 8.1")
        Directory.CreateDirectory(Config.Client.GetUpdateDirectory)
        VersionInfo.Serialize(Config.Client.GetVersionInfoFilename, New VersionInfo With {.Version = "8.0.0.0", .Type = "Final"})

        Using StartService(zips)
            Dim worker As New UpdateWorker(Of ClientCynoDorInfo)(Nothing)
            Dim customerId As String = Guid.NewGuid.ToString
            worker.Init(True, "CynoDor", customerId, "srv", "db")
            If worker.UpdatingState = UpdatingStates.NetworkNotAvailable Then worker.Info.Init(True, "CynoDor", customerId, "srv", "db", worker.MinimumStage)
            Assert.Equal("8.1", worker.Info.Info.NewestVersion)
            ' As 042's MapBasic entry point asks: no new request, the newest version of the last check.
            worker.Init(False, "CynoDor", customerId, "srv", "db")
            Assert.True(worker.NewUpdateAvailable)
            Assert.Contains("8.1", worker.GetDetailedUpdateMessage())
        End Using
    End Sub

    <Fact>
    Public Sub Download_WorkerFinishesAfterTheFileIsComplete()
        Dim zips As String = Path.Combine(_dir, "zips")
        Dim source As String = MakeZip(zips, "UpdateProject.Project 64_8.0To8.1.zip", "Neu in 8.1")

        Using StartService(zips)
            Dim uri As Uri
            Using client = Globals.UpdateServiceClient
                uri = Assert.Single(client.GetUpdateFile2("Project", "Project 64", "8.0", Guid.NewGuid, UpdateStage.Manipulation))
            End Using
            Dim downloader As New FileDownloader(uri, "Project 64", 0)
            Dim finished As New Threading.ManualResetEvent(False)
            Dim lengthAtFinish As Long = -1
            AddHandler downloader.RunWorkerCompleted, Sub(s, e)
                                                          lengthAtFinish = New FileInfo(downloader.DestinationFile).Length
                                                          finished.Set()
                                                      End Sub
            downloader.RunWorkerAsync()
            Assert.True(finished.WaitOne(30000))

            Assert.Null(downloader.Result)
            Assert.Equal(Path.Combine(Config.Client.GetDownloadDirectory("Project 64"), Path.GetFileName(source)), downloader.DestinationFile)
            Assert.Equal(New FileInfo(source).Length, lengthAtFinish)
            Assert.Equal("Neu in 8.1", UpdateClientHelper.GetMetaInfoFromZipFile(downloader.DestinationFile).MessageTip)
            Assert.Equal("old.dll", Assert.Single(UpdateClientHelper.GetMetaInfoFromZipFile(downloader.DestinationFile).FilesToDelete))
        End Using
    End Sub

    <Fact>
    Public Sub Download_NoServer_FinishesTheBarAndFails()
        Dim downloader As New FileDownloader(New Uri("http://127.0.0.1:1/UpdateProject.Project 64_8.0To8.1.zip"), "Project 64", 0)
        Dim infos As New List(Of ProgressInfo)
        AddHandler downloader.ProgressChanged, Sub(s, e)
                                                   SyncLock infos
                                                       infos.Add(CType(e.UserState, ProgressInfo))
                                                   End SyncLock
                                               End Sub
        Assert.Throws(Of Exception)(Sub() downloader.RunWorkerSync())
        Assert.Equal(ProgressMessageTypes.FinishProgressBar, infos.Last().MessageType)
    End Sub

    <Theory>
    <InlineData("b1.2", UpdateStage.Beta, "1.2", "1.2 (Beta)", "B1.2")>
    <InlineData("R2.0.1", UpdateStage.ReleaseCandidate, "2.0.1", "2.0.1(RC)", "R2.0.1")>
    <InlineData("1.2.0.5", UpdateStage.Final, "1.2.0.5", "1.2.0.5", "1.2.0.5")>
    Public Sub VersionNumber2_ParsesStageAndDisplays(text As String, stage As UpdateStage, shortDisplay As String, withStage As String, stageFirst As String)
        Dim v As New VersionNumber2(text)
        Assert.Equal(stage, v.Stage)
        Assert.Equal(shortDisplay, v.ShortDisplay)
        Assert.Equal(withStage, v.VersionWithStage)
        Assert.Equal(stageFirst, v.StageWithVersion)
    End Sub

    <Fact>
    Public Sub VersionNumber_ComparesNumericallyAndRejectsBadText()
        Assert.Equal(1, New VersionNumber("1.10").CompareTo(New VersionNumber("1.9")))
        Assert.Equal(-1, New VersionNumber("1.2.3.4").CompareTo(New VersionNumber("1.2.3.5")))
        Assert.Equal(0, New VersionNumber2("B1.2").CompareTo(New VersionNumber("1.2.0.0")))
        Assert.Equal("1.2.0.0", New VersionNumber("1.2").FullDisplay)
        Assert.True(New VersionNumber("1.2.3.9").IsBuildUpdate(New VersionNumber("1.2.3.1")))
        Assert.False(New VersionNumber("1.3").IsBuildUpdate(New VersionNumber("1.2")))
        Assert.Throws(Of ArgumentException)(Function() New VersionNumber("1"))
        Assert.Throws(Of ArgumentException)(Function() New VersionNumber("1.x"))
    End Sub

    <Fact>
    Public Sub ClientConfig_DefaultsPathsAndXmlRoundTrip()
        Dim c = ClientConfig.Deserialize(Nothing, Path.Combine(_dir, "missing.xml"))
        Assert.Equal("CynoDor_Update", c.UpdateFolder)
        Assert.Contains("CynoDor.UpdateBase.Lib.dll", c.InstallerFiles)
        Assert.Equal(Path.Combine(_dir, "CynoDor_Update", "Version.xml"), c.GetVersionInfoFilename)
        Assert.Equal(Path.Combine(_dir, "UpdateClient.log"), c.GetLogFilePath)
        Assert.Equal(Path.Combine(_dir, "CynoDor_Update", "Download"), c.GetDownloadDirectory("Customer"))
        Assert.Equal(Path.Combine(_dir, "CynoDor_Update"), c.GetDownloadDirectory("Project 64"))
        Assert.Equal(Path.Combine(_dir, "CynoDor_Update", "Extracted"), c.GetExtractionDirectory)
        Assert.Equal(Path.Combine(_dir, "CynoDor_Update", "UpdateProject.Project 64_7.8To8.0.zip"), c.GetZipFileName("Project", "Project 64", "7.8", "8.0"))

        c.UpdateFolder = "Upd"
        c.UpdateServiceUrl = "http://127.0.0.1:1/UpdateService"
        Dim file As String = Path.Combine(_dir, "client.xml")
        Using s = IO.File.Create(file)
            Call New XmlSerializer(GetType(ClientConfig)).Serialize(s, c)
        End Using
        Dim back = ClientConfig.Deserialize(Nothing, file)
        Assert.Equal("Upd", back.UpdateFolder)
        Assert.Equal(c.UpdateServiceUrl, back.UpdateServiceUrl)
        Assert.Equal(c.InstallerFiles, back.InstallerFiles)
        Assert.Equal("Kunden", back.GetFolder("Customer"))

        IO.File.WriteAllText(file, "<ClientConfig><UpdateFolder>")
        Assert.Null(ClientConfig.Deserialize(Nothing, file))
    End Sub

    <Theory>
    <InlineData("UpdateProject.Project 64_7.8To8.0.zip", "8.0", UpdateStage.Final)>
    <InlineData("C:\Upd\UpdateProject.Customer_1.0ToB8.1.2.zip", "8.1.2", UpdateStage.Beta)>
    <InlineData("readme.zip", Nothing, Nothing)>
    Public Sub TargetVersion_FromZipFileName(name As String, version As String, stage As UpdateStage)
        Dim v = UpdateClientHelper.GetTargetVersionFromFilename(name)
        If version Is Nothing Then
            Assert.Null(v)
        Else
            Assert.Equal(version, v.ShortDisplay)
            Assert.Equal(stage, v.Stage)
        End If
    End Sub

    Private Class StatusWorker
        Inherits WaitingWorkerBase
        Protected Overrides Sub DoWorking()
            RaiseUpdateStatus("Dateien werden entpackt")
            RaiseSetAbortMessage("abgebrochen")
        End Sub
    End Class

    Private Class FailingBarWorker
        Inherits ProgressBarWorkerBase
        Public Sub New(outer As ProgressingWorkerBase)
            MyBase.New(outer)
        End Sub
        Protected Overrides Sub DoWorking()
            RaiseProgressStart(10, "Kopieren")
            RaiseProgressIncrease()
            Throw New IOException("belegt")
        End Sub
    End Class

    <Fact>
    Public Sub ProgressWorkers_ReportStatusAbortAndPassThrough()
        Dim worker As New StatusWorker
        Dim infos As New List(Of ProgressInfo)
        AddHandler worker.ProgressChanged, Sub(s, e) infos.Add(CType(e.UserState, ProgressInfo))
        worker.RunWorkerSync()
        Assert.Equal(New ProgressMessageTypes() {ProgressMessageTypes.ChangeWaitingText, ProgressMessageTypes.FinishWaiting}, infos.Select(Function(i) i.MessageType).ToArray)
        Assert.Equal(New String() {"Dateien werden entpackt", "abgebrochen"}, infos.Select(Function(i) i.Description).ToArray)

        ' A nested worker reports through the outer one; its failure lands in Result when run as a worker.
        infos.Clear()
        Dim inner As New FailingBarWorker(worker)
        Dim finished As New Threading.ManualResetEvent(False)
        AddHandler inner.RunWorkerCompleted, Sub(s, e) finished.Set()
        inner.RunWorkerAsync()
        Assert.True(finished.WaitOne(10000))
        Assert.IsType(Of IOException)(inner.Result)
        Assert.Throws(Of IOException)(Sub() inner.RunWorkerSync())
        Assert.Equal(New ProgressMessageTypes() {ProgressMessageTypes.StartProgressBar, ProgressMessageTypes.IncreaseProgessBar}, infos.Take(2).Select(Function(i) i.MessageType).ToArray)
        Assert.Equal(10, infos(0).Maximum)
    End Sub

End Class
