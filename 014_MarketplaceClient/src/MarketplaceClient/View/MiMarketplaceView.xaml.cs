/*
 * Code-behind for the store pane, which hosts a web browser control showing the Marketplace home
 * page and turns product links into installs. On load it adds locale, user id and product version
 * values from the view model's host reference to the query string and navigates. Navigation to the
 * product host is cancelled, and the product_id value is passed to the view model's
 * InstallProduct. After each page load the page's context menu is suppressed. The add-in sets
 * WindowInfo once the view is docked.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Navigation;
using AddinUtilities;
using MarketplaceClient.ViewModel;
using MarketplaceContentManagement.Configuration;
using MapInfo.Types;

namespace MarketplaceClient.View
{
    /// <summary>
    /// Interaction logic for MiMarketplaceView.xaml
    /// </summary>
    public partial class MiMarketplaceView : INotifyPropertyChanged
    {
        private IWindowInfo _windowInfo;

        /// <summary>
        /// Gets or sets the associated docking window's object model reference for
        /// the Marketplace user control.
        /// </summary>
        /// <value>The Add-in's docking window's object model reference.</value>
        public IWindowInfo WindowInfo
        {
            get => _windowInfo;
            set
            {
                _windowInfo = value;
                OnPropertyChanged(nameof(WindowInfo));
            }
        }

        /// <summary>
        /// Chains to the parameterless constructor, so the XAML is built before DataContext is set.
        /// </summary>
        public MiMarketplaceView(IMapInfoPro mapInfoPro) : this()
        {
            DataContext = new MiMarketplaceViewModel(mapInfoPro);
        }

        public MiMarketplaceView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Parses the home URL's existing query, so its other parameters are kept and same-named
        /// keys are overwritten; without the view model, the bare home URL is loaded.
        /// </summary>
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            var uri = new UriBuilder(AwsRepositorySettings.MarketplaceHomeUrl);

            if (DataContext is MiMarketplaceViewModel viewmodel)
            {
                var query = System.Web.HttpUtility.ParseQueryString(uri.Query);
                query["locale"] = Common.GetCurrentLanguage(viewmodel.Pro);
                query["userid"] = viewmodel.Pro.GetPbId(null);
                query["proversion"] = Common.GetMiProFullVersion(viewmodel.Pro);
                // NameValueCollection from ParseQueryString URL-encodes the values when converted
                // back to a string.
                uri.Query = query.ToString();
            }
            webViewControl.Navigate(uri.Uri);
        }

        private void WebViewControl_Navigating(object sender, NavigatingCancelEventArgs e)
        {
            Cursor = Cursors.Wait;
            // For example, a link on the product host with ?product_id=abc calls
            // InstallProduct("abc"); navigation is cancelled even when product_id is absent.
            if (e.Uri.Host == AwsRepositorySettings.ProductHost)
            {
                var viewmodel = DataContext as MiMarketplaceViewModel;
                NameValueCollection query = System.Web.HttpUtility.ParseQueryString(e.Uri.Query);
                var productId = query["product_id"];
                if (viewmodel != null && productId != null)
                    viewmodel.InstallProduct(productId);
                //navigation to the product page is prevented,
                //the product is installed instead
                e.Cancel = true;
            }
            Cursor = Cursors.Arrow;
        }


        private void WebViewControl_LoadCompleted(object sender, NavigationEventArgs e)
        {
            //the default context menu should be disabled
            var doc = webViewControl.Document;
            // No document exists yet for some loads, so there is nothing to patch.
            if (doc == null) return;
            // Late binding sets the DOM oncontextmenu handler; a handler returning false cancels
            // the menu.
            dynamic document = doc;
            document.oncontextmenu = (Func<bool>)(() => false);
        }
    }
}
