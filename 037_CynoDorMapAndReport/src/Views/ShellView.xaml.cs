/*
 * Code-behind for the shell window; it only loads its XAML content.
 */
namespace CynoDor.MapAndReport.Views {
    public partial class ShellView {
        public ShellView() {
            InitializeComponent();
        }
    }
}
