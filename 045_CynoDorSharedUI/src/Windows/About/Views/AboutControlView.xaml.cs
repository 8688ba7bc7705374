/*
 * Hosts the About view model in a user control and forwards row-adding calls to it. The
 * parameterless constructor describes the entry assembly, and the other constructor describes the
 * given one.
 */
using System.Reflection;
using System.Windows.Controls;
using CynoDor.SharedUI.Windows.About.ViewModels;

namespace CynoDor.SharedUI.Windows.About.Views
{
    public partial class AboutControlView : UserControl
    {
        public AboutControlView()
        {
            InitializeComponent();
            DataContext = new AboutViewModel();
        }

        public AboutControlView(Assembly assembly)
        {
            InitializeComponent();
            DataContext = new AboutViewModel(assembly);
        }

        /// <summary>
        /// Each forwarder casts DataContext, so replacing it with another type makes these calls
        /// throw InvalidCastException.
        /// </summary>
        public void AddInfo(string key, string value)
        {
            ((AboutViewModel)DataContext).AddInfoItem(key, value);
        }

        public void AddSeparator()
        {
            ((AboutViewModel)DataContext).AddSeparator();
        }

        public void AddDirectoryPath()
        {
            ((AboutViewModel)DataContext).AddDirectoryPath();
        }

        public void AddSystemAndSupportInfo()
        {
            ((AboutViewModel)DataContext).AddSystemAndSupportInfo();
        }
    }
}
