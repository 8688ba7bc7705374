using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using CynoDor.Tools;
using CynoDor.ViewModels;

namespace CynoDor.Views
{
   /// <summary>The login control: its buttons and the password box hand over to LoginControlViewModel.</summary>
   public partial class LoginControlView
   {
      public LoginControlView() { InitializeComponent(); }

      private LoginControlViewModel Model => DataContext as LoginControlViewModel;

      private void OnPasswordChanged(object sender, RoutedEventArgs e) { Model.Password = PasswordBox.Password; }

      private void OnHeaderClick(object sender, MouseButtonEventArgs e) { Model.ClickHeader(); }

      private void OnChangePassword(object sender, RoutedEventArgs e) { Model.ChangePassword(); }

      /// <summary>A program's button: its AppInfo (Tag) with the item chosen beside it (CommandParameter).</summary>
      private void OnApp(object sender, RoutedEventArgs e)
      {
         var button = (Button)sender;
         var appInfo = (AppInfo)button.Tag;
         appInfo.SelectedItem = button.CommandParameter;
         Model.AppSelectionChanged(appInfo);
      }
   }
}
