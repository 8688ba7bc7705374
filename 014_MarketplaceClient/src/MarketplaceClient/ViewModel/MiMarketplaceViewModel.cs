/*
 * Holds the host reference for the view and starts product installs as host background tasks.
 */
using MarketplaceContentManagement.Configuration;
using MapInfo.Types;
using Microsoft.Win32;
using System.Windows;


namespace MarketplaceClient.ViewModel
{
    public class MiMarketplaceViewModel
    {
        public readonly IMapInfoPro Pro;

        public MiMarketplaceViewModel(IMapInfoPro pro)
        {
            Pro = pro;
        }

        public void InstallProduct(string productId)
        {
            // CurrentDispatcher is the calling thread's dispatcher; when called from the
            // Navigating handler, that is the view's UI thread.
            var installer = new MarketplaceContentManagement.ProductInstallTask(productId, Pro, System.Windows.Threading.Dispatcher.CurrentDispatcher);
            Pro.BackgroundTasks.AddTask(installer, true);
        }
    }
}
