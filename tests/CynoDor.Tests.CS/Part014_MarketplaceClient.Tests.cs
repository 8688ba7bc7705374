using System.Linq;
using MapInfo.Types;
using MarketplaceClient.ViewModel;
using MarketplaceContentManagement;
using Xunit;

namespace CynoDor.Tests
{
    // The add-in class itself (MarketplaceClientAddin) holds a WPF element in its base class, so it cannot be loaded
    // under Mono; its view model can.
    [Collection("MapInfo registry")]
    public class Part014_MarketplaceClientTests
    {
        [Fact]
        public void InstallProduct_QueuesTheInstallTaskForTheStoreProduct()
        {
            MarketplaceTestStore.Publish("p14", "Mapper", "3.1");
            var pro = new StandInMapInfoPro();

            new MiMarketplaceViewModel(pro).InstallProduct("p14");

            var task = Assert.IsType<ProductInstallTask>(pro.BackgroundTasks.Tasks.Single());
            Assert.Equal("Installing Mapper", task.Name);
            Assert.Equal(TaskStatus.NotStarted, task.CurrentStatus);
            Assert.Contains("BackgroundTask Installing Mapper (start)", pro.Log);
        }
    }
}
