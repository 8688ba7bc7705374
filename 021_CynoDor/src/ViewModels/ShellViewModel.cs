/*
 * View model of the login window. It creates the login control's view model, sets the window
 * title, and passes key presses on to that child, which does nothing when it is null.
 */
using System.Windows.Input;

namespace CynoDor.ViewModels
{
   internal sealed class ShellViewModel : BaseWindowViewModel
   {
      /*-------------------------------------------------------------------------------------*\
      |*							Konstruktoren
      \*_____________________________________________________________________________________*/
      public ShellViewModel()
      {
         LoginControl = new LoginControlViewModel();
         DisplayName = "CynoDor Login";
      }
      /*-------------------------------------------------------------------------------------*\
      |*							Eigenschaften
      \*_____________________________________________________________________________________*/
      private LoginControlViewModel _loginControl;
      public LoginControlViewModel LoginControl
      {
         get => _loginControl;
         set
         {
            // Assigning the same instance again raises no PropertyChanged, so bound views are not
            // refreshed needlessly.
            if (Equals(_loginControl, value)) return;
            _loginControl = value;
            OnPropertyChanged(nameof(LoginControl));
         }
      }
      /*-------------------------------------------------------------------------------------*\
      |*							Methoden
      \*_____________________________________________________________________________________*/
      public void KeyPressed(Key key) { LoginControl?.KeyPressed(key); }
   }
}
