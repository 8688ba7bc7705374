/*
 * Error dialog built on WarningView with the cancel button hidden. An Info object fills both the
 * short message and the full details, and clicking the image or pressing F1 opens the protocol
 * file.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using CynoDor.Shared.Error.Base;

namespace CynoDor.Shared.Error.Views
{
	/// <summary>
	/// Dialog displaying an error.
	/// </summary>
	internal class ErrorView : WarningView
	{
		/// <summary>
		/// Set message.
		/// </summary>
		public Info Info
		{
			set
			{
				if (value == null)
				{
					return;
				}
				// Short text without the stack goes to the label, and the full text with the stack
				// goes to the details pane; a null Info leaves both unchanged.
				Message = value.GetMessage(Info.StackDetail.None);
				Details = value.GetMessage(Info.StackDetail.Full);
			}
		}

		[DefaultValue("")]
		public string ProtocolFile { get; set; }

		public ErrorView() : base()
		{
			KeyDown += ErrorDlgKeyUp;
			PbImage.Click += PbImageClick;
			ShowCancel = false;
		}

		void PbImageClick(object sender, EventArgs e)
		{
			OpenProtocol();
		}

		void ErrorDlgKeyUp(object sender, KeyEventArgs e)
		{
			if (e.KeyCode != Keys.F1)
			{
				return;
			}

			OpenProtocol();
			e.Handled = true;
		}

		private void OpenProtocol()
		{
			if (string.IsNullOrEmpty(ProtocolFile))
			{
				return;
			}
			// Process.Start hands the path to the shell, which opens it with the program
			// associated with its extension.
			Process.Start(ProtocolFile);
		}
	}
}
