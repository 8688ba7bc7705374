using System;
using System.Windows.Forms;
using CynoDor.Shared.Error.Base;
using CynoDor.Shared.Tools;
using CynoDor.Shared.Error.Views;
using CynoDor.Contracts;

namespace CynoDor.Shared.Error
{
	/// <summary>
	///  User interface for displaying error message.
	/// </summary>
	public class Message : ErrorBase
	{

		/// <summary>
		/// This nested class hides System.Windows.Forms.MessageBox inside Message, so the framework
		/// dialog is always called by its full name.
		/// </summary>
		private class MessageBox
		{
			internal static void ShowWarning(string msg, IAppInfo appInfo, IntPtr hWnd)
			{
				Show(msg, MessageBoxIcon.Warning, MessageBoxButtons.OK, appInfo.AppName, hWnd);
			}

			internal static void ShowInfo(string msg, IAppInfo appInfo, IntPtr hWnd)
			{
				Show(msg, MessageBoxIcon.Information, MessageBoxButtons.OK, appInfo.AppName, hWnd);
			}

			internal static void ShowWarning(string msg, string appName, IntPtr hWnd)
			{
				Show(msg, MessageBoxIcon.Warning, MessageBoxButtons.OK, appName, hWnd);
			}

			internal static void ShowInfo(string msg, string appName, IntPtr hWnd)
			{
				Show(msg, MessageBoxIcon.Information, MessageBoxButtons.OK, appName, hWnd);
			}

			internal static void ShowError(string msg, string appName, IntPtr hWnd)
			{
				Show(msg, MessageBoxIcon.Error, MessageBoxButtons.OK, appName, hWnd);
			}


			private static DialogResult Show(string msg, MessageBoxIcon icon, MessageBoxButtons buttons, string appName, IntPtr hWnd)
			{
				// Without an owner, ServiceNotification is used instead. That option cannot be
				// combined with an owner window, which is why the two calls differ.
				if (hWnd == IntPtr.Zero)
				{
					return System.Windows.Forms.MessageBox.Show(msg, appName, buttons, icon, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification);
				}
				else
				{
					Tools.FormsInterop.WindowWrapper mww = new Tools.FormsInterop.WindowWrapper(hWnd);
					DialogResult dr = System.Windows.Forms.MessageBox.Show(
						mww,
						msg,
						appName,
						buttons,
						icon,
						MessageBoxDefaultButton.Button1);
					return dr;
				}
			}
		}

		#region Constructor

		/// <summary>
		///  UI for displaying an error message
		/// </summary>
		public Message() { }

		/// <summary>
		///  UI for displaying an error message.
		/// </summary>
		/// <param name="appInfo">Application informations.</param>
		public Message(IAppInfo appInfo) : base(appInfo) { }

		#endregion Constructor

		#region Methods

		/// <summary>
		///  Displays an error message is relative to the foremost window.
		/// </summary>
		/// <param name="ex">Exception to be displayed.</param>
		public void Show(Exception ex)
		{
			IntPtr hWnd = FormsInterop.GetActiveWindow();
			Show(ex, hWnd);
		}

		/// <summary>
		///  Shows an error message relative to a selected window.
		/// </summary>
		/// <param name="ex">Exception to be displayed.</param>
		/// <param name="hWnd">Dialog owner.</param>
		public void Show(Exception ex, IntPtr hWnd)
		{
			try
			{
				// Warnings and infos are shown as plain boxes and never reach the log; only other
				// exceptions are written by Protocol.
				if (ex is WarningException)
				{
					MessageBox.ShowWarning(ex.Message, AppName, hWnd);
					return;
				}

				if (ex is InfoException)
				{
					MessageBox.ShowInfo(ex.Message, AppName, hWnd);
					return;
				}

				Info info = new Info(ex);
				Show(info, hWnd);
			}
			catch
			{
				// This is the fallback when building or showing the dialog fails. It shows the raw
				// exception text without an owner or a title.
				System.Windows.Forms.MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		///  Shows an Info object as MessageBox.
		/// </summary>
		/// <param name="info">Info object with information for message.</param>
		public void Show(Info info)
		{
			IntPtr hWnd = FormsInterop.GetActiveWindow();
			Show(info, hWnd);
		}

		/// <summary>
		///  Shows an Info object as MessageBox.
		/// </summary>
		/// <param name="info">Info object with information for message.</param>
		/// <param name="hWnd">handle for window owner.</param>
		private void Show(Info info, IntPtr hWnd)
		{
			// Logging comes first, so the entry exists before the modal dialog blocks and F1 in
			// the dialog can open the file.
			Protocol log = new Protocol(this);
			log.Write(info);

			ErrorView ev = new ErrorView();
			// With no owner, the dialog is centered and kept on top so it is not hidden behind
			// other windows.
			if (hWnd != IntPtr.Zero)
			{
				FormsInterop.SetOwner(ev, hWnd);
			}
			else
			{
				// Dialog as Window
				ev.StartPosition = FormStartPosition.CenterScreen;
				ev.TopMost = true;
			}

			ev.Info = info;
			ev.ProtocolFile = log.ProtocolFile;
			ev.Text = AppName;
			// Blocks until the user closes the dialog.
			ev.ShowDialog();
		}
		#endregion Methods
	}
}
