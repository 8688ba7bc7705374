/*
 * Does the same forwarding as the user control, but in a MahApps window. Only the assembly
 * constructor requests rounded corners from the window manager and creates the view model.
 */
using System.Reflection;
using CynoDor.SharedUI.Windows.About.ViewModels;
using CynoDor.SharedUI.Windows.TaskDialog;
using MahApps.Metro.Controls;

namespace CynoDor.SharedUI.Windows.About.Views
{
    public partial class AboutView : MetroWindow
    {
        /// <summary>
        /// No DataContext is set here, so one must be assigned before any Add method is called;
        /// otherwise the cast yields null and the call fails.
        /// </summary>
        public AboutView()
        {
            InitializeComponent();
        }

        public AboutView(Assembly assembly)
        {
            InitializeComponent();
            SafeNativeMethods.SetRoundedCorners(this, NativeMethods.DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND);
            DataContext = new AboutViewModel(assembly);
        }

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
