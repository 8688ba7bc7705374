using System.IO;
using System.Linq;
using CynoDor.Gis.MapInfo64.AddIn;
using MapInfo.Types;
using Xunit;
using Ribbon = CynoDor.Gis.MapInfo64.Serializer.Ribbon;

namespace CynoDor.Tests
{
    // CynoDor.AddIn (022): the main add-in. Its class (on the RibbonSDK base) and its views hold WPF types and cannot be
    // loaded under Mono; the ribbon file it ships is read here where the add-in base looks for it.
    public class Part022_AddInTests
    {
        [Fact]
        public void RibbonFile_OfProjectMbx_HoldsACommandForEachHandleCommandCase()
        {
            var host = new StandInMapInfoPro();
            host.EvalValues["SystemInfo(19)"] = "2100";
            host.EvalValues["SystemInfo(18)"] = "40";
            host.RunMapBasicApplication("/mapinfo/Project.mbx");
            var addin = new MapInfoProAddInBase();
            addin.Initialize(host, "/mapinfo/Project.mbx");
            // RibbonBaseFileName (<Name>.Resources.xml) in the folder the add-in's assemblies stand in.
            var file = Path.Combine(new CynoDor.RibbonSDK.ApplicationInfo(addin.Name, null).CurrentDirectory, addin.Name + ".Resources.xml");

            var ribbon = Ribbon.Load(file, addin.Name);

            var controls = ribbon.Tabs.Single().Groups.SelectMany(g => g.Controls).ToList();
            Assert.Equal(new[]
                {
                    "AddMacro", "CloseAll", "CloseGroupCollection", "ExecuteMacro", "ModifyMacros", "ReloadGroupCollection",
                    "RestoreDefaultTableStyle", "SaveAll", "SaveDefaultTableStyle", "SaveGroupCollection", "ShowContactSupport",
                    "ShowGroupCollectionChooser", "ShowGroupSwitcher", "ShowMacroManager", "ShowManagementInfo",
                    "ShowRelationpathWindow", "StartAccessOverview", "StartManagement", "StartTeamViewer", "WindowManager"
                },
                controls.Select(c => c.Calling).OrderBy(c => c, System.StringComparer.Ordinal));
            Assert.Equal("1", controls.Single(c => c.Calling == "WindowManager").CallingParameters);
            // No key is shipped: the ribbon licence check refuses it.
            Assert.Null(ribbon.License);
        }
    }
}
