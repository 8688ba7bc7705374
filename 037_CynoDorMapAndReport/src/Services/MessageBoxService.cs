/*
 * Adapts the WPF MessageBox to IMessageBoxService using the app's own enums. The shorter Show
 * overloads fill in defaults and pass to the four-argument overload. That overload converts
 * MessageOptions to a MessageBoxButton and MessageIcon to a MessageBoxImage, shows the box, and
 * turns the WPF result back into a MessageResult.
 */
using CynoDor.MapAndReport.Services.Contracts;
using System.Windows;

namespace CynoDor.MapAndReport.Services
{
    class MessageBoxService : IMessageBoxService
    {
        /// <summary>
        /// With no icon or options given, the box shows the information icon and a single OK
        /// button.
        /// </summary>
        public MessageResult Show(string message, string title)
        {
            return Show(message, title, MessageIcon.Information, MessageOptions.Okay);
        }

        public MessageResult Show(string message, string title, MessageIcon icon)
        {
            return Show(message, title, icon, MessageOptions.Okay);
        }

        /// <summary>
        /// Example: Show("Delete?", "Confirm", MessageOptions.YesNo) shows the information icon
        /// with Yes and No buttons.
        /// </summary>
        public MessageResult Show(string message, string title, MessageOptions option)
        {
            return Show(message, title, MessageIcon.Information, option);
        }

        public MessageResult Show(string message, string title, MessageIcon icon, MessageOptions option)
        {
            // The call blocks until the user closes the box, so the switch below sees the final
            // button.
            var result = MessageBox.Show(message, title, this.GetButton(option), this.GetImage(icon));
            switch (result)
            {
                case System.Windows.MessageBoxResult.None:
                    return MessageResult.None;
                case System.Windows.MessageBoxResult.OK:
                    return MessageResult.Okay;
                case System.Windows.MessageBoxResult.Cancel:
                    return MessageResult.Cancel;
                case System.Windows.MessageBoxResult.Yes:
                    return MessageResult.Yes;
                case System.Windows.MessageBoxResult.No:
                    return MessageResult.No;
                // Any WPF result without a case here is reported as Okay.
                default:
                    return MessageResult.Okay;
            }
        }

        /// <summary>
        /// Information uses Asterisk and Error uses Hand; None, and any value without a case, shows
        /// no image.
        /// </summary>
        private MessageBoxImage GetImage(MessageIcon icon)
        {
            switch (icon)
            {
                case MessageIcon.Information:
                    return MessageBoxImage.Asterisk;
                case MessageIcon.Question:
                    return MessageBoxImage.Question;
                case MessageIcon.Warning:
                    return MessageBoxImage.Exclamation;
                case MessageIcon.Error:
                    return MessageBoxImage.Hand;
                default:
                    return MessageBoxImage.None;
            }
        }

        /// <summary>
        /// None, Cancel and ContinueClose have no case here, so each of them falls to a single OK
        /// button.
        /// </summary>
        private System.Windows.MessageBoxButton GetButton(MessageOptions icon)
        {
            switch (icon)
            {
                case MessageOptions.Okay:
                    return System.Windows.MessageBoxButton.OK;
                case MessageOptions.OkayCancel:
                    return System.Windows.MessageBoxButton.OKCancel;
                case MessageOptions.YesNoCancel:
                    return System.Windows.MessageBoxButton.YesNoCancel;
                case MessageOptions.YesNo:
                    return System.Windows.MessageBoxButton.YesNo;
                default:
                    return System.Windows.MessageBoxButton.OK;
            }
        }
    }
}
