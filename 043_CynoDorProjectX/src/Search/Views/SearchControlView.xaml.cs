using System.Windows.Controls;

namespace CynoDor.ProjectX.Search.Views
{
    /// <summary>
    ///     Interaction logic for SearchControlView.xaml
    /// </summary>
    public partial class SearchControlView : UserControl
    {
        public SearchControlView()
        {
            // Caliburn.Micro conventions match each button's x:Name to a same-named view-model
            // method.
            InitializeComponent();
        }
    }
}
