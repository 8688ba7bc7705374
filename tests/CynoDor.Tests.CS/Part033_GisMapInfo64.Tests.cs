using System;
using System.IO;
using System.Linq;
using System.Reflection;
using CynoDor.Gis.MapInfo64;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Licensing;
using MapInfo.Types;
using Xunit;
using ChangeState = CynoDor.Gis.MapInfo64.Contracts.ChangeState;
using Ribbon = CynoDor.Gis.MapInfo64.Serializer.Ribbon;

namespace CynoDor.Tests
{
    // CynoDor.Gis.MapInfo64 (033): the add-in SDK, run against the MapInfo Pro stand-in (stubs/MapInfo.Types).
    // RibbonBuilder and WindowManager cannot be loaded under Mono (they hold or pass WPF types); the ribbon model, the
    // licence and the MapBasic wrappers under them are tested here.
    public class Part033_GisMapInfo64Tests
    {
        private const string RibbonXml =
            "<Ribbon><Tabs><Tab Name=\"TabHello\" Caption=\"Hello\"><Groups><Group Name=\"GrpHello\" Caption=\"DotNet\"><Controls>" +
            "<Control Name=\"BtnHello\" Caption=\"Hello World\" Type=\"Button\" Calling=\"ShowHelloWorld\" /></Controls></Group></Groups></Tab></Tabs></Ribbon>";

        private static string TempFile(string content)
        {
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            File.WriteAllText(file, content);
            return file;
        }

        [Fact]
        public void Ribbon_LoadSerializeLoad_KeepsTabsGroupsAndCommands()
        {
            var file = TempFile(RibbonXml);
            try
            {
                var ribbon = Ribbon.Load(file, "Hello");
                var again = Ribbon.Load(ribbon.Serialize(""));

                var control = again.Tabs.Single().Groups.Single().Controls.Single();
                Assert.Equal("TabHello", again.Tabs[0].Name);
                Assert.Equal("DotNet", again.Tabs[0].Groups[0].Caption);
                Assert.Equal(("BtnHello", "ShowHelloWorld"), (control.Name, control.Calling));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void Ribbon_LoadAsTheBuilderDoes_ReadsANamespacedFileAndKeepsTheAddInName()
        {
            // A ribbon file written with the default namespace (as RibbonBuilder.SaveRibbons writes it).
            var file = TempFile(Ribbon.Load(RibbonXml).Serialize("http://cynodor.de/ribbon"));
            try
            {
                var ribbon = Ribbon.Load(file, "Hello", "http://cynodor.de/ribbon", CynoDor.Gis.MapInfo64.Serializer.Control.EditionFlagsEnum.None, null);

                Assert.Equal("ShowHelloWorld", ribbon.Tabs[0].Groups[0].Controls[0].Calling);
                Assert.Equal("Hello", Ribbon.FileName);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void Ribbon_HiddenControlWrittenInLowerCase_StaysHiddenAfterSave()
        {
            var ribbon = Ribbon.Load(RibbonXml.Replace("Type=\"Button\"", "Type=\"Button\" Visible=\"false\""));

            var again = Ribbon.Load(ribbon.Serialize(""));

            Assert.False(again.Tabs[0].Groups[0].Controls[0].Visible);
        }

        [Fact]
        public void Ribbon_AddToAReferenceTabOrGroup_LeavesTheSharedReferenceRibbonUnchanged()
        {
            var reference = TempFile("<Ribbon><Tabs><Tab Name=\"TabHome\" Caption=\"Home\"><Groups><Group Name=\"GrpFile\" Caption=\"File\" />" +
                                     "</Groups></Tab></Tabs></Ribbon>");
            var file = TempFile(RibbonXml);
            var withHome = TempFile(RibbonXml.Replace("TabHello", "TabHome"));
            try
            {
                // A group for a tab that only the reference ribbon holds.
                var ribbon = Ribbon.Load(file, reference, "Hello", null);
                ribbon.AddChild(new CynoDor.Gis.MapInfo64.Serializer.Group { Name = "GrpMine", ParentControlName = "TabHome" });
                Assert.Contains(ribbon.Tabs.Single(t => t.Name == "TabHome").Groups, g => g.Name == "GrpMine");
                Assert.Equal("GrpFile", Ribbon.MiTabs.Single(t => t.Name == "TabHome").Groups.Single().Name);

                // A control for a reference group, in a ribbon that holds a tab of the same name.
                var other = Ribbon.Load(withHome, reference, "Hello", null);
                other.AddChild(new CynoDor.Gis.MapInfo64.Serializer.Control { Name = "BtnMine", ParentControlName = "GrpFile" });
                Assert.Contains(other.Tabs.Single(t => t.Name == "TabHome").Groups.Single(g => g.Name == "GrpFile").Controls, c => c.Name == "BtnMine");
                Assert.Null(Ribbon.MiTabs.Single(t => t.Name == "TabHome").Groups.Single().Controls?.FirstOrDefault());
            }
            finally
            {
                Ribbon.MiTabs = null;
                File.Delete(reference);
                File.Delete(file);
                File.Delete(withHome);
            }
        }

        [Fact]
        public void Serializer_NodesWithoutChildLists_HaveNoChildren()
        {
            Assert.Empty(new CynoDor.Gis.MapInfo64.Serializer.Group().Children);
            Assert.Empty(new CynoDor.Gis.MapInfo64.Serializer.MiniToolbar().Children);
            Assert.Empty(new CynoDor.Gis.MapInfo64.Serializer.Tab().Children);
            Assert.Empty(new Ribbon().Children);
        }

        [Fact]
        public void ChangeState_CombinedChanges_KeepTheirOwnMembers()
        {
            var changes = ChangeState.Visibility | ChangeState.IsLarge;

            Assert.Equal(new[] { ChangeState.Visibility, ChangeState.IsLarge }, CynoDor.Gis.MapInfo64.Extensions.Extensions.GetFlags(changes));
        }

        [Fact]
        public void SerializerV1_Format10_BecomesTheCurrentModel()
        {
            var file = TempFile("<Ribbon><Tabs><Tab Name=\"TabOld\" Caption=\"Alt\" Index=\"2\"><Groups><Group Name=\"GrpOld\" Caption=\"G\">" +
                                "<Controls><Control Name=\"BtnOld\" Caption=\"B\" Calling=\"DoOld\" /></Controls></Group></Groups></Tab></Tabs></Ribbon>");
            try
            {
                var ribbon = new Ribbon(CynoDor.Gis.MapInfo64.SerializerV1.Ribbon.Load(file));

                Assert.Equal(("TabOld", 2), (ribbon.Tabs[0].Name, ribbon.Tabs[0].Index));
                Assert.Equal("DoOld", ribbon.Tabs[0].Groups[0].Controls[0].Calling);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void Licence_MissingMalformedExpiredOrForeign_IsRefused()
        {
            // Missing: no key in the ribbon XML gives no licence, which CheckRibbonXmlLicense refuses.
            Assert.Null(Ribbon.Load(RibbonXml).License);
            // Malformed: a key that does not decode cannot be read as a licence.
            Assert.ThrowsAny<Exception>(() => Ribbon.Load(RibbonXml.Replace("<Ribbon>", "<Ribbon><LicenseKey>abc</LicenseKey>")).License);
            // Expired or issued for another add-in.
            Assert.Throws<LicenseExpiredException>(() => RibbonSdkLicense.GetLicense("4711", "Hello", DateTime.Today.AddDays(-1)).CheckLicense("Hello"));
            Assert.Throws<LicenseInvalidException>(() => RibbonSdkLicense.GetLicense("4711", "Other", null).CheckLicense("Hello"));
        }

        [Fact]
        public void MapInfoGis_SendsMapBasicAndReadsTheHostsAnswers()
        {
            var host = new StandInMapInfoPro();
            host.EvalValues["NumTables()"] = "3";
            var gis = new MapInfoGis(host);

            gis.Print("say \"hi\"");
            gis.EndApplication("Tool");

            Assert.Equal(3, gis.EvalInt("NumTables()"));
            Assert.Equal(-1, gis.EvalInt("FrontWindow()", -1));
            Assert.Contains("Do: Print \"say \"\"hi\"\"\"", host.Log);
            Assert.Contains("Do: Terminate Application \"Tool.mbx\"", host.Log);
        }

        [Fact]
        public void AddInBase_Initialize_TakesTheMapBasicApplicationAndPrintsToTheHost()
        {
            var host = new StandInMapInfoPro();
            host.EvalValues["SystemInfo(19)"] = "2100"; // MapInfo Pro 21.0, build 40
            host.EvalValues["SystemInfo(18)"] = "40";
            host.RunMapBasicApplication(@"/addins/Tool.mbx").GetGlobalVariable("VersionAddIn").Value = "1.2";
            var addin = new CynoDor.Gis.MapInfo64.AddIn.MapInfoProAddInBase();

            addin.Initialize(host, @"/addins/Tool.mbx");
            addin.Print("ready");

            Assert.Equal(("Tool", "1.2"), (addin.Name, addin.Version));
            Assert.Equal("/addins/Tool.mbx", addin.ThisApplication.MbxFileName);
            Assert.Equal("Do: print \"ready\"", host.Log.Last());
        }

        [Fact]
        public void Protocol_Write_AppendsTheErrorToTheLog()
        {
            var log = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
            // The log normally lies under CommonApplicationData; the test points it at a temp file.
            typeof(Protocol).GetField("_protocolFileName", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, log);
            try
            {
                Protocol.Write(new InvalidOperationException("Ribbon kaputt"));

                var lines = File.ReadAllLines(log, System.Text.Encoding.GetEncoding(1252));
                Assert.StartsWith("Datum;Uhrzeit;", lines[0]);
                Assert.Contains("Ribbon kaputt", lines[1]);
            }
            finally
            {
                typeof(Protocol).GetField("_protocolFileName", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
                File.Delete(log);
            }
        }
    }
}
