/*
 * Reports exceptions to the user. Warning and info exceptions appear as simple message boxes. Any
 * other exception is wrapped in an Info, written to a protocol, and shown in a modal ErrorView
 * that receives the protocol file path. The overloads without a window handle use the active
 * window as owner. A zero handle shows the dialogs ownerless, centered and on top. The application
 * name from ErrorBase is the caption throughout.
 */
using System;
using System.Windows.Forms;
using CynoDor.Contracts;
using CynoDor.Shared.Error.Base;
using CynoDor.Shared.Error.Views;
using CynoDor.Shared.Tools;

namespace CynoDor.Shared.Error
{
    public class Message : ErrorBase
    {
        public Message()
        {
        }

        public Message(IAppInfo appInfo) : base(appInfo)
        {
        }

        /// <summary>
        /// Because this nested class is named MessageBox, it hides System.Windows.Forms.MessageBox
        /// inside Message, which is why the framework class is written out in full wherever it is
        /// meant.
        /// </summary>
        private class MessageBox
        {
            internal static void ShowWarning(string msg, IAppInfo appInfo, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, appInfo.AppName, hWnd);
            }

            internal static void ShowInfo(string msg, IAppInfo appInfo, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, appInfo.AppName, hWnd);
            }

            internal static void ShowWarning(string msg, string appName, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, appName, hWnd);
            }

            internal static void ShowInfo(string msg, string appName, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, appName, hWnd);
            }

            internal static void ShowError(string msg, string appName, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Hand, MessageBoxButtons.OK, appName, hWnd);
            }

            private static DialogResult Show(string msg, MessageBoxIcon icon,
                MessageBoxButtons buttons,
                string appName, IntPtr hWnd)
            {
                // Without an owner handle, ServiceNotification lets the box appear on the active
                // desktop with no parent window. Otherwise the raw handle is wrapped so it can act
                // as the owning window.
                return hWnd == IntPtr.Zero
                    ? System.Windows.Forms.MessageBox.Show(msg, appName, buttons, icon,
                        MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.ServiceNotification)
                    : System.Windows.Forms.MessageBox.Show(new FormsInterop.WindowWrapper(hWnd), msg, appName, buttons, icon, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// show a exeption
        /// </summary>
        /// <param name="ex">exception to be taken care off</param>
        public void Show(Exception ex)
        {
            // A zero handle here sends both kinds of dialog down their ownerless branch.
            var hWnd = FormsInterop.GetActiveWindow();
            Show(ex, hWnd);
        }

        public void Show(Exception ex, IntPtr hWnd)
        {
            try
            {
                // Only these two exception types bypass the protocol and the error view.
                if (ex is WarningException)
                {
                    MessageBox.ShowWarning(ex.Message, AppName, hWnd);
                }
                else if (ex is InfoException)
                {
                    MessageBox.ShowInfo(ex.Message, AppName, hWnd);
                }
                else
                {
                    // Every other exception type becomes an Info and gets the full error report.
                    Show(new Info(ex), hWnd);
                }
            }
            catch
            {
                // If building or showing any dialog throws, the fallback is a plain error box with
                // the complete exception text, no owner and an empty caption.
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        public void Show(Info info)
        {
            var hWnd = FormsInterop.GetActiveWindow();
            Show(info, hWnd);
        }

        private void Show(Info info, IntPtr hWnd)
        {
            var protocol = new Protocol(this);
            // The protocol is written before the view is built, so ProtocolFile already holds the
            // path handed to the dialog.
            protocol.Write(info);

            var errorView = new ErrorView();
            if (hWnd != IntPtr.Zero)
            {
                FormsInterop.SetOwner(errorView, hWnd);
            }
            else
            {
                // With no owner to center on, the view is centered on screen and kept topmost so
                // it is not buried behind other windows.
                errorView.StartPosition = FormStartPosition.CenterScreen;
                errorView.TopMost = true;
            }

            errorView.Info = info;
            errorView.ProtocolFile = protocol.ProtocolFile;
            errorView.Text = AppName;
            // Blocks until the user closes the view.
            errorView.ShowDialog();
        }
    }
}
