using System.Linq;
using CynoDor.RibbonSDK.ViewModel;
using MapInfo.Types;
using Xunit;

namespace CynoDor.Tests
{
    // CynoDor.RibbonSDK (018 src/RibbonSDK + 038 src/RibbonSDK/ViewModel). The add-in base Addin cannot be loaded under
    // Mono (it holds a WPF element); the view model under the add-ins' docked windows is tested here.
    public class Part018_RibbonSDKTests
    {
        [Fact]
        public void ViewModelMain_FollowsTheHostsWindows()
        {
            var host = new StandInMapInfoPro();
            var map = host.Windows.Add("Karte", WindowType.Mapper);
            host.Windows.Add("Browser", WindowType.Browser);
            var vm = new ViewModelMain(host);
            var layout = host.Windows.Add("Layout", WindowType.Layout);

            host.Events.RaiseWindowCreated(layout);
            // A bound view reads the selection again on its change notice.
            vm.PropertyChanged += (s, e) => _ = vm.SelectedMapInfoWindow;
            host.Events.RaisePreviewWindowClosing(map);

            Assert.Equal(new[] { "Browser", "Layout" }, vm.MapInfoWindows.Select(w => w.Name));
            Assert.Equal("Browser", vm.SelectedMapInfoWindow.Name);
            Assert.Null(new ViewModelMain(new StandInMapInfoPro()).SelectedMapInfoWindow);
        }
    }
}
