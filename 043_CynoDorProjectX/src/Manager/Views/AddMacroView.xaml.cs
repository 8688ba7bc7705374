/*
 * Code-behind for the add-macro MetroWindow; it only loads its XAML.
 */
using MahApps.Metro.Controls;
using System.Windows.Controls;

namespace CynoDor.ProjectX.Manager.Views
{
    /// <summary>
    ///     Interaction logic for AddMacroView.xaml
    /// </summary>
    public partial class AddMacroView : MetroWindow
    {
        public AddMacroView()
        {
            InitializeComponent();
        }
    }
}
