/*
 * Reports an exception to the user. A WarningException or InfoException becomes a simple OK
 * message box with a warning or information icon. Any other exception is wrapped in an Info,
 * written to a protocol and shown in a modal ErrorView that can open the protocol file. The owner
 * is the active window unless a handle is passed, and the caption is AppName from the base class.
 * If reporting fails, a bare error message box with the exception text is shown instead.
 */
using System;
using System.Windows.Forms;
using CynoDor.Contracts;
using CynoDor.Shared.Error.Base;
using CynoDor.Shared.Error.Views;
using CynoDor.Shared.Tools;
using MessageBox = System.Windows.Forms.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;


namespace CynoDor.Shared.Error
{
    public class Message : Base.ErrorBase
    {
        #region ctor & dtor

        public Message()
        {   }

        public Message(IAppInfo appInfo)
            : base(appInfo)
        {   }

        #endregion

        #region public methods

        /// <summary>
        /// The owner comes from FormsInterop.GetActiveWindow; a zero handle makes the dialog
        /// centered and top-most instead of owned.
        /// </summary>
        public void Show(Exception ex)
        {
            var hWnd = FormsInterop.GetActiveWindow();
            Show(ex, hWnd);
        }

        public void Show(Exception ex, IntPtr hWnd)
        {
            // Any failure while reporting, such as writing the protocol or building the dialog, is
            // caught here and replaced by an uncaptioned error box showing ex.ToString().
            try
            {
                // Only these two concrete types get a short box; a plain BaseException or any
                // other exception takes the full dialog path.
                if (ex is WarningException)
                    MessageBoxH.ShowWarning(ex.Message, AppName, hWnd);
                else if (ex is InfoException)
                    MessageBoxH.ShowInfo(ex.Message, AppName, hWnd);
                else
                    Show(new Info(ex), hWnd);
            }
            catch (Exception)
            {
                MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        public void Show(Info info)
        {
            var hWnd = FormsInterop.GetActiveWindow();
            Show(info, hWnd);
        }

        #endregion

        #region private methods

        private void Show(Info info, IntPtr hWnd)
        {
            // The protocol is written first so its file path can be handed to the view, where F1
            // or a click on the image opens it.
            var protocol = new Protocol(this);
            protocol.Write(info);

            var errorView = new ErrorView();
            if (hWnd != IntPtr.Zero)
                FormsInterop.SetOwner(errorView, hWnd);
            else
            {
                // With no owner, centering and TopMost keep the dialog visible in front of other
                // windows.
                errorView.StartPosition = FormStartPosition.CenterScreen;
                errorView.TopMost = true;
            }
           
            errorView.Info = info;
            errorView.ProtocolFile = protocol.ProtocolFile;
            errorView.Text = AppName;
            errorView.ShowDialog();

        }

        #endregion

        private class MessageBoxH
        {
            internal static void ShowWarning(string msg, IAppInfo appInfo, IntPtr hWnd)
            {
                Show(msg,
                    MessageBoxIcon.Warning,
                    MessageBoxButtons.OK,
                    appInfo.AppName,
                    hWnd
                );
            }

            internal static void ShowInfo(string msg, IAppInfo appInfo, IntPtr hWnd)
            {
                Show(msg,
                    MessageBoxIcon.Information,
                    MessageBoxButtons.OK,
                    appInfo.AppName,
                    hWnd
                );
            }

            internal static void ShowWarning(string msg, string appName, IntPtr hWnd)
            {
                Show(msg,
                    MessageBoxIcon.Warning,
                    MessageBoxButtons.OK,
                    appName,
                    hWnd
                );
            }

            internal static void ShowInfo(string msg, string appName, IntPtr hWnd)
            {
                Show(msg,
                    MessageBoxIcon.Information,
                    MessageBoxButtons.OK,
                    appName,
                    hWnd
                );
            }

            internal static void ShowError(string msg, string appName, IntPtr hWnd)
            {
                Show(msg,
                    MessageBoxIcon.Error,
                    MessageBoxButtons.OK,
                    appName,
                    hWnd
                );
            }

            /// <summary>
            /// MessageBox.Show does not accept an owner together with
            /// MessageBoxOptions.ServiceNotification, so the owner branch wraps the handle and the
            /// ownerless branch uses ServiceNotification; in both the first button is the default.
            /// </summary>
            private static DialogResult Show(
                    string msg, MessageBoxIcon icon, 
                    MessageBoxButtons buttons, string appName, IntPtr hWnd)
            {
                if (hWnd != IntPtr.Zero)
                    return MessageBox.Show(new FormsInterop.WindowWrapper(hWnd),
                       msg, appName, buttons, icon, MessageBoxDefaultButton.Button1);
                else
                    return MessageBox.Show(
                        msg,
                        appName,
                        buttons,
                        icon,
                        MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.ServiceNotification
                    );
            }
        }
    }

}
