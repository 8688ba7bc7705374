/*
 * WPF code-behind whose constructor just builds the user control's visual tree from its XAML
 * markup.
 */
using System.Windows.Controls;
using CynoDor.ProjectX.Search.Controls;

namespace CynoDor.ProjectX.Search.Views
{
    /// <summary>
    ///     Interaction logic for SearchColumnControlView.xaml
    /// </summary>
    public partial class SearchColumnControlView : UserControl
    {
        public SearchColumnControlView()
        {
            // Named XAML elements stay null until this call returns.
            InitializeComponent();
        }
    }
}
