using System;
using System.IO;
using AddinUtilities;
using MapInfo.Types;
using Microsoft.Win32;
using Xunit;

namespace CynoDor.Tests
{
    [Collection("MapInfo registry")]
    public class Part007_AddinUtilitiesTests
    {
        [Fact]
        public void SystemInfo_AndFolders_AskTheHost()
        {
            var pro = new StandInMapInfoPro();
            pro.EvalValues["SystemInfo(19)"] = "2100";
            pro.EvalValues["SystemInfo(3)"] = "2100";
            pro.EvalValues["SystemInfo(23)"] = "de";
            pro.EvalValues["GetFolderPath$(-2)"] = "/home/u/appdata";

            Assert.Equal("2100", pro.GetMiProFullVersion());
            Assert.Equal("2100", pro.GetMiProMajorVersion());
            Assert.Equal("de", pro.GetCurrentLanguage());
            Assert.Equal("/home/u/appdata", Common.GetLocalAppDataDirForMiPro(pro));
            Assert.Equal(new[] { "Eval: SystemInfo(19)", "Eval: SystemInfo(3)", "Eval: SystemInfo(23)", "Eval: GetFolderPath$(-2)" }, pro.Log);
        }

        [Fact]
        public void ToolDirectory_IsTheParentOfTheApplicationFolder()
        {
            var pro = new StandInMapInfoPro();
            var mbx = Path.Combine(Path.GetTempPath(), "Tools", "Marketplace", "MarketplaceClient.mbx");
            var app = pro.RunMapBasicApplication(mbx);
            Assert.Equal(Path.Combine(Path.GetTempPath(), "Tools") + Path.DirectorySeparatorChar, Common.GetToolDirectory(app));
        }

        [Fact]
        public void Terminate_AndNotification_SendToTheHost()
        {
            var pro = new StandInMapInfoPro();
            pro.TerminateMapBasicApplication("Tool.mbx");
            pro.ShowNotificationInPro("Installed");
            Assert.Equal(new[] { "Do: terminate application \"Tool.mbx\"", "Notification: MapInfo Marketplace: Installed" }, pro.Log);
        }

        [Fact]
        public void DeviceId_RoundTripsThroughTheRegistry()
        {
            const string root = @"Software\MapInfo\MapInfo\Professional";
            object before;
            using (var key = Registry.CurrentUser.CreateSubKey(root)) before = key.GetValue("DeviceID");
            try
            {
                var id = Guid.NewGuid();
                Common.DeviceId = id;
                using (var key = Registry.CurrentUser.OpenSubKey(root)) Assert.Equal(id.ToString(), key.GetValue("DeviceID"));
                Assert.Equal(id, Common.DeviceId);
            }
            finally
            {
                using (var key = Registry.CurrentUser.OpenSubKey(root, true))
                    if (before == null) key.DeleteValue("DeviceID", false); else key.SetValue("DeviceID", before);
            }
        }
    }
}
