/*
 * Shows an exception or an error Info to the user. WarningException and InfoException become a
 * plain message box with an exclamation or information icon. Any other exception is wrapped in an
 * Info, and a Protocol is built whose ProtocolFile goes to an ErrorDlg. Overloads without a handle
 * use the calling thread's active window as owner; with a zero handle, boxes use
 * ServiceNotification and dialogs open centered and topmost. The title comes from IApplicationInfo
 * or, when that is null, from the project's application info.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using CynoDor.Fehler.Base;

namespace CynoDor.Fehler
{
    [global::System.Runtime.InteropServices.ComVisible(false)]public class Message
    {
        /// <summary>
        /// This nested class hides System.Windows.Forms.MessageBox inside Message, so the framework
        /// box is called by its full name here.
        /// </summary>
        private class MessageBox
        {
            internal static void ShowWarning(string msg, IApplicationInfo appInfo, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, appInfo, hWnd);
            }

            internal static void ShowInfo(string msg, IApplicationInfo appInfo, IntPtr hWnd)
            {
                Show(msg, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, appInfo, hWnd);
            }

            static DialogResult Show(string msg, MessageBoxIcon icon, MessageBoxButtons buttons,
                IApplicationInfo appInfo, IntPtr hWnd)
            {
                DialogResult result = Show(msg, icon, buttons, GetAppName(appInfo), hWnd);
                return result;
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
                Show(msg, MessageBoxIcon.Error, MessageBoxButtons.OK, appName, hWnd);
            }

            static DialogResult Show(string msg, MessageBoxIcon icon, MessageBoxButtons buttons, string appName, IntPtr hWnd)
            {
                DialogResult result;

                // An owner and ServiceNotification are never combined, because MessageBox.Show
                // rejects an owner together with that option.
                if (!(hWnd == IntPtr.Zero))
                {
                    result = System.Windows.Forms.MessageBox.Show(
                        new FormsInterop.WindowWrapper(hWnd), msg, appName, buttons, icon, MessageBoxDefaultButton.Button1);
                }
                else
                {
                    result = System.Windows.Forms.MessageBox.Show(msg, appName, buttons, icon, MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.ServiceNotification);
                    //
                    // MessageBoxOptions.ServiceNotification
                    // syncronize with task bar, set window on top
                    //
                }

                return result;
            }
        }

        public Message()
        {
        }

        public static void Show(Exception ex)
        {
            // Passes an empty name, so the box title is empty rather than the project title.
            Show(ex, "");
        }

        public static void Show(Exception ex, IApplicationInfo appInfo)
        {
            // GetActiveWindow returns zero where user32 can't be loaded, which leads to the
            // unowned, centered and topmost path.
            IntPtr hWnd = FormsInterop.GetActiveWindow();
            Show(ex, GetAppName(appInfo), hWnd);
        }

        public static void Show(Exception ex, IApplicationInfo appInfo, IntPtr hWnd)
        {
            Show(ex, GetAppName(appInfo), hWnd);
        }

        public static void Show(Info info, IApplicationInfo appInfo)
        {
            IntPtr hWnd = FormsInterop.GetActiveWindow();
            Show(info, GetAppName(appInfo), hWnd);
        }
        public static void Show(Info info, IApplicationInfo appInfo, IntPtr hWnd)
        {
            // The Protocol is built before the dialog, so its ProtocolFile path is ready for F1
            // and the image click.
            Protocol prot = new Protocol(info, appInfo);
            ErrorDlg errorDlg = new ErrorDlg();

            if (hWnd != IntPtr.Zero)
            {
                // The owner is set at the Win32 level through FormsInterop, so a window that isn't
                // a Form can own the dialog.
                FormsInterop.SetOwner(errorDlg, hWnd);
            }
            else
            {
                errorDlg.StartPosition = FormStartPosition.CenterScreen;
                errorDlg.TopMost = true;
            }

            errorDlg.Info = info;
            errorDlg.ProtocolFile = prot.ProtocolFile;
            errorDlg.Text = GetAppName(appInfo);

            errorDlg.ShowDialog();
        }

        public static void Show(Exception ex, string appName)
        {
            IntPtr hWnd = FormsInterop.GetActiveWindow();
            Show(ex, appName, hWnd);
        }

        public static void Show(Exception ex, string appName, IntPtr hWnd)
        {
            // If showing fails at any step, including Protocol or the dialog, the catch falls back
            // to a plain box with ex.ToString(), which includes the stack trace.
            try
            {
                // Warnings and infos show only their Message text, with no stack and no protocol.
                if (ex is WarningException)
                {
                    MessageBox.ShowWarning(ex.Message, appName, hWnd);
                }
                else if (ex is InfoException)
                {
                    MessageBox.ShowInfo(ex.Message, appName, hWnd);
                }
                else
                {
                    Info info = new Info(ex);
                    Show(info, appName, hWnd);
                }
            }
            catch (Exception)
            {
                // 
                // allgemeiner Messagebox, wenn Message.Show nicht mehr 
                // geht
                //
                System.Windows.Forms.MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        static void Show(Info info, string appName, IntPtr hWnd)
        {
            // Unlike the IApplicationInfo overload, Protocol gets null application info here, and
            // the title is appName as given.
            Protocol prot = new Protocol(info, null);
            ErrorDlg errorDlg = new ErrorDlg();

            if (hWnd != IntPtr.Zero)
            {
                FormsInterop.SetOwner(errorDlg, hWnd);
            }
            else
            {
                errorDlg.StartPosition = FormStartPosition.CenterScreen;
                errorDlg.TopMost = true;
            }

            errorDlg.Info = info;
            errorDlg.ProtocolFile = prot.ProtocolFile;
            errorDlg.Text = appName;

            errorDlg.ShowDialog();
        }        
        
        static string GetAppName(IApplicationInfo appInfo)
        {
            string value;

            if (appInfo != null)
            {
                value = appInfo.AppName;
            }
            else
            {
                // My.MyProject.Application.Info.Title supplies the fallback title.
                value = My.MyProject.Application.Info.Title;
            }

            return value;
        }
    }
}
