using System.Windows.Controls;

namespace CynoDor.ProjectX.Manager.Views
{
    /// <summary>
    ///     Interaction logic for MacroView.xaml: the selected macro's group and actions, shown for
    ///     ManagerControlViewModel.CurrentMakro.
    /// </summary>
    public partial class MacroView : UserControl
    {
        public MacroView()
        {
            // Caliburn.Micro conventions match each button's x:Name to a same-named MacroViewModel
            // method.
            InitializeComponent();
        }
    }
}
