using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Resources;
using System.Threading;
using System.Threading.Tasks;
using CynoDor.Tools;
using Xunit;
using StandInMapInfo = MapInfo.Application;

namespace CynoDor.Tests
{
    /// <summary>
    /// 021 CynoDor, the starter: startup checks (command line, CynoDor in a running MapInfo), MapInfo control over the
    /// COM stand-in, feed items. Mono has no WPF: the login view models (CollectionView, Window) do not load here and the
    /// management database is SQL Server (first login, connection check, user, group collections): followed through
    /// the code. The per-user INI (%APPDATA%) is pointed at a temp folder through XDG_CONFIG_HOME.
    /// </summary>
    public class Part021_CynoDorTests
    {
        static Part021_CynoDorTests()
        {
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "cd021_cfg_" + Guid.NewGuid().ToString("N")));
        }

        private static string CommandArgsVersion =>
            global::CynoDor.Project.Management.Shared.Globals.AppInfo.Ini.GetString("Allgemein", "CommandArgsMapinfoVersion", "");

        /// <summary>The version the starter writes is the name of the MapInfo executable the login window then selects.</summary>
        /// <summary>
        /// Mono reads a process's name only when asked (Windows takes it with the list): a process of this busy machine
        /// that ends meanwhile makes GetMapInfoProcess throw. Such a run is repeated.
        /// </summary>
        private static bool Run(Func<bool> check)
        {
            for (var i = 0; ; i++)
            {
                try { return check(); }
                catch (Exception) when (i < 5) { }
            }
        }

        [Theory]
        [InlineData("Professional 17.5", "-miversion", "1750")]
        [InlineData("Runtime 17", "-miversion", "1700", "-runtime")]
        [InlineData("", "-miversion", "1700", "/nirgends/mapinfow.exe")]
        [InlineData("", "-miversion")]
        public void CheckArguments_WritesTheMapInfoVersionOfTheCommandLine(string expected, params string[] args)
        {
            Assert.True(Run(() => new StartBL().CheckCommandLine(args)));
            Assert.Equal(expected, CommandArgsVersion);
            if (expected == "Professional 17.5")
                Assert.Equal(expected, new MapInfoGis.MapInfoExecutable { Version = 1750, Type = MapInfoGis.MapInfoExecutable.TypeEnum.Professional }.Name);
        }

        /// <summary>
        /// A MapInfo Pro path gives its file version, "Major.Minor" read the same in a German culture; -preload is kept.
        /// A two-digit major and minor (17.50) is the version code 1750, and 17.0 is 1700.
        /// </summary>
        [Fact]
        public void CheckArguments_MapInfoProPathAndPreload_InAGermanCulture()
        {
            var dir = Path.Combine(Path.GetTempPath(), "cd021_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var exe = Path.Combine(dir, "mapinfopro.exe");
            File.Copy(typeof(StartBL).Assembly.Location, exe);   // file version 1.0.0.0
            var culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
                Assert.True(Run(() => new StartBL().CheckCommandLine(new[] { "-preload", exe })));
                Assert.Equal("Pro 1", CommandArgsVersion);
                Assert.True((bool)typeof(StartBL).Assembly.GetType("CynoDor.Globals").GetProperty("PreloadMi").GetValue(null));
                foreach (var (fileVersion, shown) in new[] { ("17.50", "Pro 17.5"), ("17.0", "Pro 17") })
                {
                    var dir2 = Directory.CreateDirectory(Path.Combine(dir, fileVersion)).FullName;
                    var mapInfoPro = AppDomain.CurrentDomain.DefineDynamicAssembly(new AssemblyName("mapinfopro"), AssemblyBuilderAccess.Save, dir2);
                    mapInfoPro.SetCustomAttribute(new CustomAttributeBuilder(typeof(AssemblyFileVersionAttribute).GetConstructor(new[] { typeof(string) }), new object[] { fileVersion + ".0.0" }));
                    mapInfoPro.DefineDynamicModule("mapinfopro.exe", "mapinfopro.exe");
                    mapInfoPro.DefineVersionInfoResource();
                    mapInfoPro.Save("mapinfopro.exe");
                    // A failing check shows its error dialog and waits there.
                    var check = Task.Run(() => Run(() => new StartBL().CheckCommandLine(new[] { Path.Combine(dir2, "mapinfopro.exe") })));
                    Assert.True(check.Wait(60000) && check.Result);
                    Assert.Equal(shown, CommandArgsVersion);
                }
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
                Directory.Delete(dir, true);
            }
        }

        /// <summary>The running MapInfo (stand-in): the MapBasic applications it runs, commands after "progress bars off".</summary>
        [Fact]
        public void MapInfoGis_FindsCynoDorInTheRunningMapInfo_AndSendsMapBasic()
        {
            StandInMapInfo.Start();
            StandInMapInfo.AppFullName = @"C:\MapInfo\Pro\MapInfoPro.exe";
            StandInMapInfo.AppVersion = "1750";
            var gis = new MapInfoGis();
            Assert.False(gis.CynoDorIsRunning());
            StandInMapInfo.Applications.Items.Add(new MapInfo.StandInMBApplication { FullName = Path.Combine(Path.GetTempPath(), "CynoDor.MBX") });
            Assert.True(gis.CynoDorIsRunning());
            Assert.Equal("Professional 17.5", MapInfoGis.CurrentMapInfoShortName);
            gis.Visible = true;
            Assert.True(gis.Visible);
            Assert.True(gis.MIdo("Set Window 1011 Max"));
            Assert.Equal(new[] { "Do: SET PROGRESSBARS OFF", "Do: Set Window 1011 Max" }, StandInMapInfo.Log);
            StandInMapInfo.Stop();
            Assert.False(new MapInfoGis().Visible);
        }

        /// <summary>Without a MapInfo process the starter resets the stored login state and goes on.</summary>
        [Fact]
        public void CheckCynoDor_WithoutMapInfo_ResetsTheLoginState()
        {
            var settings = global::CynoDor.Project.Management.Shared.Globals.AppInfo.UserSettings;
            settings.LoginType = global::CynoDor.Project.Management.Shared.CynoDorIni.LoginTypeEnum.CynoDorLogin;
            Assert.True(Run(() => new StartBL().CheckCynoDor()));
            Assert.Equal(global::CynoDor.Project.Management.Shared.CynoDorIni.LoginTypeEnum.None, settings.LoginType);
        }

        [Theory]
        [InlineData(Feed.FeedType.Information, "information.png")]
        [InlineData(Feed.FeedType.Warning, "warning.png")]
        [InlineData(Feed.FeedType.Error, "exclamation.png")]
        [InlineData((Feed.FeedType)7, "information.png")]
        public void Feed_ImageFollowsTheSeverity(Feed.FeedType type, string image)
        {
            Assert.Equal("/CynoDor;component/Images/" + image, new Feed { Type = type }.ImageSource);
            using (var resources = new ResourceReader(typeof(Feed).Assembly.GetManifestResourceStream("CynoDor.g.resources")))
                Assert.Contains("images/" + image, resources.Cast<DictionaryEntry>().Select(r => (string)r.Key));
        }
    }
}
