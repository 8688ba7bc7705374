/*
 * Message dialog whose size follows its content. Message puts short text in a label and long text
 * in a scrolling box. Details fills a hidden pane, and the Details button toggles that pane while
 * growing or shrinking the form. IconTyp picks the system icon, and the middle and right buttons
 * close the form with their designer-set results, OK and Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CynoDor.Shared.Error.Views
{
	public partial class WarningView : Form
	{
		public enum IconType { Errors, Warning, Exclamation };

		readonly private Bitmap _expandImage;
		readonly private Bitmap _collapseImage;
		private IconType _iconType;

		public string Details { set { TbDetails.Text = value; } }
		public string Message
		{
			set
			{
				LblMessage.Text = value;
				// The label auto-sizes within a 374-pixel maximum width, so wrapped text raises
				// its height. Above 67 pixels, its designer height beside the 64-pixel image, the
				// text moves to the read-only multiline box with a vertical scroll bar.
				if (LblMessage.Height > 67)
				{
					LblMessage.Visible = false;
					TxtMessage.Visible = true;
					TxtMessage.Text = value;
				}
				else
				{
					LblMessage.Visible = true;
					TxtMessage.Visible = false;
				}
			}
		}

		public IconType IconTyp
		{
			get { return _iconType; }
			set
			{
				_iconType = value;
				SetIcon();
			}
		}

		public bool ShowCancel
		{
			get { return CmdRight.Visible; }
			set
			{
				CmdRight.Visible = value;
				if (value)
				{
					TlpButtons.ColumnStyles[2].SizeType = SizeType.AutoSize;
				}
				else
				{
					// Collapses the third column to zero width so the hidden button leaves no gap
					// at the right.
					TlpButtons.ColumnStyles[2].SizeType = SizeType.Absolute;
					TlpButtons.ColumnStyles[2].Width = 0;
				}
			}
		}

		public WarningView()
		{
			Application.EnableVisualStyles();
			try
			{
				// The arrow bitmaps are read from the resources of the assembly holding
				// ThreadExceptionDialog.
				_expandImage = new Bitmap((typeof(ThreadExceptionDialog)), "down.bmp");
				_expandImage.MakeTransparent();
				_collapseImage = new Bitmap((typeof(ThreadExceptionDialog)), "up.bmp");
				_collapseImage.MakeTransparent();
			}
			catch (System.IO.FileNotFoundException)
			{
				// Mono's System.Windows.Forms holds no down.bmp/up.bmp: there the arrows are blank.
				_expandImage = new Bitmap(16, 16);
				_collapseImage = new Bitmap(16, 16);
			}

			InitializeComponent();
			// _iconType still holds its default value, Errors, here, so a new dialog shows the
			// error icon until IconTyp is set.
			SetIcon();

			CmdDetails.Text = (" ") + "Details";
			CmdMiddle.Text = "OK";
			CmdRight.Text = "Abbrechen";

			CmdDetails.Image = _expandImage;
		}

		private void DetailsClick(Object sender, EventArgs devent)
		{
			// The form grows or shrinks by the details box height plus 8 pixels, e.g. 90 + 8 = 98
			// pixels; on collapse, the row is also set back to zero height.
			int textBoxHeight = TbDetails.Height + 8;

			if (!TbDetails.Visible)
			{
				CmdDetails.Image = _collapseImage;
				TlpDetails.RowStyles[0].SizeType = SizeType.AutoSize;
				Height += textBoxHeight;
			}
			else
			{
				CmdDetails.Image = _expandImage;
				TlpDetails.RowStyles[0].SizeType = SizeType.Absolute;
				TlpDetails.RowStyles[0].Height = 0;
				Height -= textBoxHeight;
			}
			TbDetails.Visible = !TbDetails.Visible;
		}

		private void OnButtonClick(Object s, EventArgs e)
		{
			// Both buttons share this handler; the sender's DialogResult, OK for the middle button
			// and Cancel for the right one, becomes the form's result.
			DialogResult = ((Button)s).DialogResult;
			Close();
		}

		private void SetIcon()
		{
			switch (IconTyp)
			{
				case IconType.Errors:
					PbImage.Image = SystemIcons.Error.ToBitmap();
					break;
				case IconType.Warning:
					PbImage.Image = SystemIcons.Warning.ToBitmap();
					break;
				case IconType.Exclamation:
					PbImage.Image = SystemIcons.Exclamation.ToBitmap();
					break;
			}
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			if (Visible)
			{
				using (System.Drawing.Graphics graphics = CreateGraphics())
				{
					SizeF csize = Tools.MeasureTextHelper.MeasureText(graphics, CmdDetails.Text, CmdDetails.Font);
					int newWidth = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(csize.Width)));
					newWidth += CmdDetails.Image.Width;
					// Button width = ceiling of (text width + arrow width) × 1.4, e.g. 50 + 16 =
					// 66 gives 93 pixels.
					CmdDetails.Width = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(Convert.ToSingle(newWidth) * 1.4F)));
				}

				// If the details pane is open when the form is shown, it is closed again, so the
				// dialog always opens collapsed.
				if (TbDetails.Visible)
				{
					DetailsClick(TbDetails, EventArgs.Empty);
				}
			}
			// Runs on both show and hide, putting focus on the OK button.
			CmdMiddle.Focus();
			base.OnVisibleChanged(e);
		}
	}
}
