/*
 * WPF user control whose content comes from its XAML markup; the code-behind only loads it.
 */
using System.Windows.Controls;

namespace CynoDor.ProjectX.Manager.Views
{
    /// <summary>
    /// AddMacroControlView.xaml 的交互逻辑
    /// </summary>
    public partial class AddMacroControlView : UserControl
    {
        public AddMacroControlView()
        {
            // Builds the elements declared in the XAML, so named elements stay null until this
            // runs.
            InitializeComponent();
        }
    }
}
