using MahApps.Metro.Controls;
using System.Windows.Controls;

namespace CynoDor.ProjectX.Manager.Views
{
    /// <summary>
    ///     Interaction logic for ManagerView.xaml
    /// </summary>
    public partial class ManagerView
    {
        /// <summary>
        /// Window type comes from the partial XAML declaration, so no base class is repeated here.
        /// </summary>
        public ManagerView()
        {
            InitializeComponent();
        }
    }
}
