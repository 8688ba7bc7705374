/*
 * Holds the view model for a two-button message box: title, message, optional image path and both
 * button captions, with one command per button. Running either command stores which button was
 * used in MessageBoxTwoButtonsResult and then raises CloseForm, so a subscribed window can close
 * itself and the result can be read afterwards. The result stays None if the window closes without
 * a command.
 */
using System.Windows.Input;
using CynoDor.SharedUI.Commands;
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.ViewModel;

namespace CynoDor.SharedUI.Windows.MessageBox.ViewModels
{
    public class MessageBoxTwoButtonsViewModel : ViewModelBase
    {
        public enum TwoButtonsResult : byte { None = 0, Command1 = 1, Command2 = 2, }

        public delegate void CloseFormEventHandler();

        /// <summary>
        /// Raised after the result is stored. The view model holds no window reference, so the view
        /// subscribes to this event to close itself.
        /// </summary>
        public event CloseFormEventHandler CloseForm;

        private string _title;

        public string Title
        {
            get { return _title; }
            set
            {
                if (string.Equals(_title, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _title = value;
                // Property names are passed as strings and must match the property names exactly,
                // or bindings will not refresh.
                RaisePropertyChanged("Title");
            }
        }

        public bool IsImgVisible => ImgPath.IsNotEmpty();

        private string _imgPath;

        public string ImgPath
        {
            get { return _imgPath; }
            set
            {
                if (string.Equals(_imgPath, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _imgPath = value;
                // IsImgVisible is derived from ImgPath, so its change is announced as well.
                RaisePropertyChanged("IsImgVisible");
                RaisePropertyChanged("ImgPath");
            }
        }

        private string _message;

        public string Message
        {
            get { return _message; }
            set
            {
                if (string.Equals(_message, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _message = value;
                RaisePropertyChanged("Message");
            }
        }

        /// <summary>
        /// This is the default caption used when Command1Text is never set, and Command2Text works
        /// the same way.
        /// </summary>
        private string _command1Text = "Command1";
        public string Command1Text
        {
            get { return _command1Text; }
            set
            {
                if (string.Equals(_command1Text, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _command1Text = value;
                RaisePropertyChanged("Command1Text");
            }
        }

        private string _command2Text = "Command2";
        public string Command2Text
        {
            get { return _command2Text; }
            set
            {
                if (string.Equals(_command2Text, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _command2Text = value;
                RaisePropertyChanged("Command2Text");
            }
        }

        #region CommandCommand1
        private ICommand _command1;

        public ICommand Command1
        {
            get
            {
                // The command is created on first access and cached. The first lambda always
                // returns true, so this command never disables its button; the second lambda
                // records the result.
                return _command1 ??
                (_command1 =
                    new ViewModelCommand<MessageBoxTwoButtonsViewModel>(this, vm => true, vm => ExecuteCommand1()));
            }
        }
        #endregion

        #region CommandCommand2
        private ICommand _command2;

        public ICommand Command2
        {
            get
            {
                return _command2 ??
                (_command2 =
                    new ViewModelCommand<MessageBoxTwoButtonsViewModel>(this, vm => true, vm => ExecuteCommand2()));
            }
        }
        #endregion

        private TwoButtonsResult _messageBoxTwoButtonsResult = TwoButtonsResult.None;

        public TwoButtonsResult MessageBoxTwoButtonsResult
        {
            get { return _messageBoxTwoButtonsResult; }
            set
            {
                if (_messageBoxTwoButtonsResult == value)
                {
                    return;
                }
                _messageBoxTwoButtonsResult = value;
                RaisePropertyChanged("MessageBoxTwoButtonsResult");
            }
        }

        /// <summary>
        /// The result must be set before CloseForm fires, so any handler of that event already sees
        /// the chosen button.
        /// </summary>
        private void ExecuteCommand1()
        {
            MessageBoxTwoButtonsResult = TwoButtonsResult.Command1;
            CloseForm?.Invoke();
        }

        private void ExecuteCommand2()
        {
            MessageBoxTwoButtonsResult = TwoButtonsResult.Command2;
            CloseForm?.Invoke();
        }
    }
}
