using System.Windows.Input;
using CynoDor.ViewModels;

namespace CynoDor.Views
{
   public partial class ShellView
   {
      public ShellView() { InitializeComponent(); }

      private void OnKeyDown(object sender, KeyEventArgs e) { (DataContext as ShellViewModel)?.KeyPressed(e.Key); }
   }
}
