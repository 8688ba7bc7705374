using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using MapInfo.Types;
using MarketplaceContentManagement;
using MarketplaceContentManagement.Exceptions;
using MarketplaceContentManagement.LocalAppInfoStorage;
using MarketplaceContentManagement.Models;
using MarketplaceStore;
using Microsoft.Win32;
using Xunit;

namespace CynoDor.Tests
{
    /// <summary>
    /// The stand-in store on 127.0.0.1 for the whole test run, and the library's config pointing at it (the library
    /// reads its settings once per process). Also the tool and app-data folders the add-in would set.
    /// </summary>
    public static class MarketplaceTestStore
    {
        private static readonly string _root = Path.Combine(Path.GetTempPath(), "p015_" + Guid.NewGuid().ToString("N"));

        private static readonly Lazy<StoreServer> _store = new Lazy<StoreServer>(() =>
        {
            var root = _root;
            Directory.CreateDirectory(Path.Combine(root, "store"));
            Directory.CreateDirectory(Path.Combine(root, "appdata"));
            var store = new StoreServer(Path.Combine(root, "store"));
            File.WriteAllText(typeof(InstallPackage).Assembly.Location + ".config",
                "<configuration><configSections><section name=\"repositorySection\" type=\"MarketplaceContentManagement.Configuration.AwsRepositorySettings, MarketplaceContentManagement\" /></configSections>" +
                "<appSettings><add key=\"RepositoryType\" value=\"AWS\" /></appSettings>" +
                $"<repositorySection domain=\"{store.BaseAddress}\" environment=\"prod\" appStoreName=\"appstore\" version=\"v1\" /></configuration>");
            AppInfoStorageFactory.LocalAppDataFolderMiPro = Path.Combine(root, "appdata");
            AppInfoStorageFactory.ToolFolder = Path.Combine(root, "Tools") + Path.DirectorySeparatorChar;
            return store;
        });

        public static StoreServer Store => _store.Value;

        /// <summary>Puts a product version into the store; withPackage false lists it without a package.</summary>
        public static void Publish(string id, string name, string version, bool withPackage = true)
        {
            _ = Store;
            var folder = Path.Combine(_root, "store", id, version);
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "product.json"),
                $"{{\"product_id\":\"{id}\",\"product_name\":\"{name}\",\"version\":\"{version}\",\"product_publisher_user_id\":\"Example Publisher\",\"product_short_description\":\"A tool\"}}");
            if (!withPackage) return;
            var content = Path.Combine(folder, "content");
            Directory.CreateDirectory(Path.Combine(content, "AppContent"));
            File.WriteAllText(Path.Combine(content, "Metadata.xml"),
                "<MarketplaceProduct><ProductType><Type>Addin</Type></ProductType><MbxName>" + name + ".mbx</MbxName>" +
                "<InstallationFolder>" + name + "</InstallationFolder><IconUri>icon.png</IconUri></MarketplaceProduct>");
            File.WriteAllText(Path.Combine(content, "AppContent", name + ".mbx"), version);
            ZipFile.CreateFromDirectory(content, Path.Combine(folder, "package.zip"));
            Directory.Delete(content, true);
        }
    }

    [Collection("MapInfo registry")]
    public class Part015_MarketplaceContentManagementTests : IDisposable
    {
        private readonly string _version = "99" + new Random().Next(1000, 9999);
        private readonly StandInMapInfoPro _pro = new StandInMapInfoPro();
        private string ToolsKey => $@"SOFTWARE\MapInfo\MapInfo\Professional\{_version}\Tools64";

        public Part015_MarketplaceContentManagementTests()
        {
            _pro.EvalValues["SystemInfo(19)"] = "2100";
            _pro.EvalValues["SystemInfo(3)"] = _version;
            _pro.EvalValues["SystemInfo(23)"] = "en";
            // MapInfo Pro's own tool list, with a tool and a key of another kind.
            using (var tools = Registry.CurrentUser.CreateSubKey(ToolsKey))
            {
                tools.CreateSubKey("5").SetValue("Location", "/other/Other.mbx");
                tools.CreateSubKey("Settings").Close();
            }
        }

        public void Dispose()
        {
            Registry.CurrentUser.DeleteSubKeyTree($@"SOFTWARE\MapInfo\MapInfo\Professional\{_version}", false);
        }

        private RegistryKey Tool(string name) => Registry.CurrentUser.OpenSubKey(ToolsKey + @"\" + name);

        [Fact]
        public void InstallFromStore_ThenUpdateToNewerVersion()
        {
            var store = MarketplaceTestStore.Store;
            MarketplaceTestStore.Publish("p1", "Tool", "1.0");
            var installDir = Path.Combine(AppInfoStorageFactory.ToolFolder, "Tool");

            var result = new InstallPackage().InstallProduct("p1", _pro, null, "user1", true);

            Assert.Equal(EnumInstallResult.Successful, result.Result);
            Assert.Equal(Path.Combine(installDir, "Tool.mbx"), result.Location);
            Assert.Equal("1.0", File.ReadAllText(Path.Combine(installDir, "Tool.mbx")));
            using (var key = Tool("6"))
            {
                Assert.Equal("p1", key.GetValue("AppStoreId"));
                Assert.Equal("Tool", key.GetValue("Title"));
                Assert.Equal(Path.Combine(installDir, "Tool.mbx"), key.GetValue("Location"));
                Assert.Equal("1.0", key.GetValue("Version"));
                Assert.Equal(new Uri(Path.Combine(installDir, "icon.png")).AbsoluteUri, key.GetValue("ImageUri"));
            }
            var stored = AppInfoStorageFactory.AppInfoStorageInstance.GetProductInformation("p1");
            Assert.Equal(new Version(1, 0), stored.Version);
            Assert.Equal(installDir, stored.InstallLocation);
            Assert.Contains(_pro.Log, l => l.StartsWith("Do: run application") && l.Contains("Tool.mbx"));
            var transaction = Newtonsoft.Json.Linq.JObject.Parse(store.Transactions.Last());
            Assert.Equal("p1", (string)transaction["product_id"]);
            Assert.Equal("user1", (string)transaction["subscriber_id"]);
            Assert.Equal("1.0", (string)transaction["version"]);
            Assert.Equal("2100", (string)transaction["mipro_version"]);

            MarketplaceTestStore.Publish("p1", "Tool", "2.0");
            var update = AddinManagement.UpdateToLatestVersion(stored, _version, IntPtr.Zero);

            Assert.Equal(EnumInstallResult.Successful, update.Result);
            Assert.Equal("2.0", File.ReadAllText(Path.Combine(installDir, "Tool.mbx")));
            using (var key = Tool("6")) Assert.Equal("2.0", key.GetValue("Version"));
            Assert.Null(Tool("7"));
            Assert.Equal(new Version(2, 0), AppInfoStorageFactory.AppInfoStorageInstance.GetProductInformation("p1").Version);

            var again = AddinManagement.UpdateToLatestVersion(AppInfoStorageFactory.AppInfoStorageInstance.GetProductInformation("p1"), _version, IntPtr.Zero);
            Assert.Equal(EnumInstallResult.AlreadyInstalled, again.Result);
        }

        [Fact]
        public void Install_UnknownProduct_AndFailedDownload()
        {
            var store = MarketplaceTestStore.Store;
            MarketplaceTestStore.Publish("p2", "NoPackage", "1.0", withPackage: false);

            Assert.Throws<ProductNotFoundException>(() => new InstallPackage().InstallProduct("nope", _pro, null, "user1"));

            var failed = new InstallPackage().InstallProduct("p2", _pro, null, "user1");
            Assert.Equal(EnumInstallResult.Failed, failed.Result);
            Assert.Equal("The product package could not be downloaded or holds no contents.", failed.Location);
            Assert.False(Directory.Exists(Path.Combine(AppInfoStorageFactory.ToolFolder, "NoPackage")));
            Assert.DoesNotContain(store.Transactions, t => t.Contains("\"p2\""));

            var update = AddinManagement.UpdateToLatestVersion(new AppStoreAddinItem("nope") { Version = new Version(1, 0) }, _version, IntPtr.Zero);
            Assert.Equal(EnumInstallResult.Failed, update.Result);
            Assert.Equal("Product nope was not found in the store.", update.Location);
        }

        /// <summary>A host where a running add-in ends a moment after "terminate application", as in MapInfo Pro.</summary>
        private class SlowToEndMapInfoPro : StandInMapInfoPro, IMapInfoPro
        {
            private DateTime _endsAt = DateTime.MaxValue;

            public new void RunMapBasicCommand(string command, bool interactive = false)
            {
                base.RunMapBasicCommand(command, interactive);
                if (command.StartsWith("terminate application")) _endsAt = DateTime.Now.AddMilliseconds(300);
            }

            public new IMapBasicApplication GetMapBasicApplication(string mbxName) =>
                DateTime.Now < _endsAt ? base.GetMapBasicApplication(mbxName) : null;
        }

        [Fact]
        public void Install_WhileTheAddinRuns_WaitsForItToEnd()
        {
            MarketplaceTestStore.Publish("p3", "Busy", "1.0");
            var pro = new SlowToEndMapInfoPro();
            foreach (var value in _pro.EvalValues) pro.EvalValues[value.Key] = value.Value;
            pro.RunMapBasicApplication("Busy.mbx");

            var result = new InstallPackage().InstallProduct("p3", pro);

            Assert.Contains("Do: terminate application \"Busy.mbx\"", pro.Log);
            Assert.Equal(EnumInstallResult.Successful, result.Result);
            Assert.Equal("1.0", File.ReadAllText(Path.Combine(AppInfoStorageFactory.ToolFolder, "Busy", "Busy.mbx")));
        }

        [Fact]
        public void SqliteStorage_CreateReadUpsert()
        {
            var dir = Path.Combine(Path.GetTempPath(), "p015db_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                var storage = new SqliteAppInfoStorage(dir, "/tools/");
                Assert.True(File.Exists(Path.Combine(dir, "productInfo.sqlite")));
                var client = storage.GetProductInformation(MarketplaceClientInfo.ClientProductId);
                Assert.Equal("Marketplace Client", client.Name);
                Assert.Equal("/tools/MarketplaceClient\\", client.InstallLocation);
                Assert.Null(storage.GetProductInformation("x"));

                storage.UpsertProduct(new AppStoreAddinItem("x", "X Tool", "1.2", null) { InstallLocation = "/tools/X", MbxName = "X.mbx" });
                storage.UpsertProduct(new AppStoreAddinItem("x", "Renamed", "1.3", null) { InstallLocation = "/elsewhere", MbxName = "Y.mbx" });

                var x = new SqliteAppInfoStorage(dir, "/tools/").GetProductInformation("x");
                Assert.Equal(new Version(1, 3), x.Version);
                Assert.Equal("X Tool", x.Name);
                Assert.Equal("/tools/X", x.InstallLocation);
                Assert.Equal("X.mbx", x.MbxName);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                try { Directory.Delete(dir, true); } catch { }
            }
        }
    }
}
