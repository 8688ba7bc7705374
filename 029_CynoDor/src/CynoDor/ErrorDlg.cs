/*
 * Specializes the inherited warning dialog for errors. Setting Info fills the short message and
 * the full-stack details from one Info object, and the Cancel button is hidden. Pressing F1 or
 * clicking the image opens the file named in ProtocolFile with its associated program.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using CynoDor.Fehler;

namespace CynoDor
{
	[global::System.Runtime.InteropServices.ComVisible(false)]
	public class ErrorDlg : WarningDlg
	{
		private string _protocolFile;

		public Info Info
		{
			set
			{
				// A null Info is ignored, so any earlier message and details text stays.
				if (value != null)
				{
					this.Message = value.GetMessage(Info.StackDetail.None);
					Details = value.GetMessage(Info.StackDetail.Full);
				}
			}
		}

		[DefaultValue("")]
		public string ProtocolFile
		{
			get { return _protocolFile; }
			set { _protocolFile = value; }
		}

		public ErrorDlg()
		{
			KeyDown += ErrorDlg_KeyUp;
			ShowCancel = false;
		}

		private void PbImage_Click(object sender, EventArgs e)
		{
			OpenProtocol();
		}

		private void ErrorDlg_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.F1)
			{
				OpenProtocol();
				e.Handled = true;
			}
		}

		private void OpenProtocol()
		{
			if (!string.IsNullOrEmpty(ProtocolFile))
			{
				Process.Start(ProtocolFile);
			}
		}

		protected override PictureBox PbImage
		{
			get { return base.PbImage; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Moving the Click handler from the old picture box to the new one stops clicks on
				// a replaced image from opening the protocol.
				PictureBox oldImage = base.PbImage;
				if (oldImage != null)
				{
					oldImage.Click -= PbImage_Click;
				}
				base.PbImage = value;
				PictureBox newImage = base.PbImage;
				if (newImage != null)
				{
					newImage.Click += PbImage_Click;
				}
			}
		}
	}
}
