using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceModel;
using CynoDor.Licensing;
using CynoDor.RibbonDesigner;
using CynoDor.Shared.Error;
using Xunit;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;

namespace CynoDor.Tests
{
    // RibbonDesigner (050). Its view items (MiUi*VI, tree, property grid) derive from SharedUI's
    // TreeViewItemViewModel and hold BitmapImages: they do not load under Mono (no PresentationCore), so the tree
    // view items' properties are not tested here. The file handling and the licence check under them are.
    public class Part050_RibbonDesignerTests
    {
        private const string RibbonXml =
            "<Ribbon xmlns=\"urn:cynodor:tools\"><Tabs><Tab Name=\"TabTools\" Caption=\"Tools\"><Groups><Group Name=\"GrpEdit\" Caption=\"Edit\"><Controls>" +
            "<Control Name=\"BtnSplit\" Caption=\"Split\" Type=\"ToolButton\" Calling=\"SplitLine\" CommandId=\"1701\" DrawMode=\"33\" " +
            "SmallIconName=\"split_16.png\" LargeIconName=\"split_32.png\" RequiresSelection=\"True\" RequiresTable=\"Roads\" />" +
            "</Controls></Group></Groups></Tab></Tabs></Ribbon>";

        [Fact]
        public void AddInFile_OpenChangeSave_KeepsTreeCommandsImagesRequirementsAndNamespace()
        {
            var dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            var file = Path.Combine(dir, "Tools.Resources.xml");
            File.WriteAllText(file, RibbonXml);
            try
            {
                var addIn = new AddInFile();
                addIn.Open(file);
                Assert.Equal("Tools", addIn.AddInName);
                Assert.Equal("urn:cynodor:tools", addIn.Namespace);
                var button = addIn.Ribbon.Tabs.Single().Groups.Single().Controls.Single();
                Assert.Equal("SplitLine", button.Calling);
                Assert.Equal(Control.BoolEnum.True, button.RequiresSelection);

                // What the property grid writes into the model is saved.
                button.Caption = "Split line";
                button.RequiresEditable = Control.BoolEnum.True;
                addIn.Save();

                var again = new AddInFile();
                again.Open(file);
                Assert.Equal("urn:cynodor:tools", again.Namespace);
                var saved = again.Ribbon.Tabs.Single().Groups.Single().Controls.Single();
                Assert.Equal(("Split line", Control.TypeEnum.ToolButton, 1701, 33), (saved.Caption, saved.Type, saved.CommandId, saved.DrawMode));
                Assert.Equal(("split_16.png", "split_32.png"), (saved.SmallIconName, saved.LargeIconName));
                Assert.Equal((Control.BoolEnum.True, Control.BoolEnum.True, "Roads"), (saved.RequiresSelection, saved.RequiresEditable, saved.RequiresTable));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void CheckLicense_RefusesWithoutLicence_FromTheServiceStandIn_AndWithoutService()
        {
            var address = new Uri("http://127.0.0.1:" + new Random().Next(20000, 30000) + "/LicenseService/");
            // The stand-in runs in its own process: Mono's WCF service side leaves a completed TransactionScope on
            // the pool thread, which breaks later tests of this process.
            var exe = typeof(CynoDor.LicenseService.LicenseService).Assembly.Location;
            var mono = Type.GetType("Mono.Runtime") != null;
            var start = new ProcessStartInfo(mono ? "mono" : exe, (mono ? "\"" + exe + "\" " : "") + address)
                { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
            using (var host = Process.Start(start))
            try
            {
                host.StandardOutput.ReadLine(); // written once it listens
                var service = new ChannelFactory<RibbonDesigner.LicenseService.ILicenseService>(new BasicHttpBinding(), new EndpointAddress(address)).CreateChannel();
                // The service answered (no customer for the key): refused for want of a licence.
                var refused = Assert.Throws<InfoException>(() => Licensing.Licensing.CheckLicense(service));
                Assert.Contains(CheckLicenseResultEnum.NoLicense.ToString(), refused.Message);
            }
            finally
            {
                host.StandardInput.Close();
                host.WaitForExit(10000);
            }
            // No service configured (the test host has no endpoint "LicenseService.ILicenseService"): refused as well.
            Assert.Throws<InfoException>(() => Licensing.Licensing.CheckLicense(null));
            Assert.Equal(LicenseTypeEnum.None, Licensing.Licensing.CurrentLicense.LicenseType);
        }
    }
}
