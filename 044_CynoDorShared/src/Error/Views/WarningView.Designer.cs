using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CynoDor.Shared.Error.Views
{
	partial class WarningView
	{
		/// <summary>
		/// Designer variable used to keep track of non-visual components.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Disposes resources used by the form.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private System.Windows.Forms.Button CmdDetails;
		private System.Windows.Forms.TableLayoutPanel TlpOverarching;
		private System.Windows.Forms.TableLayoutPanel TlpButtons;
		private System.Windows.Forms.Button CmdRight;
		private System.Windows.Forms.Button CmdMiddle;
		private System.Windows.Forms.TableLayoutPanel TlpPicture;
		private System.Windows.Forms.Label LblMessage;
		private TextboxUnfocusable TxtMessage;
		private System.Windows.Forms.RichTextBox TbDetails;
		internal System.Windows.Forms.TableLayoutPanel TlpDetails;
		protected System.Windows.Forms.PictureBox PbImage;

		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.CmdDetails = new System.Windows.Forms.Button();
			this.TlpOverarching = new System.Windows.Forms.TableLayoutPanel();
			this.TlpButtons = new System.Windows.Forms.TableLayoutPanel();
			this.CmdRight = new System.Windows.Forms.Button();
			this.CmdMiddle = new System.Windows.Forms.Button();
			this.TlpPicture = new System.Windows.Forms.TableLayoutPanel();
			this.LblMessage = new System.Windows.Forms.Label();
			this.TxtMessage = new TextboxUnfocusable();
			this.PbImage = new System.Windows.Forms.PictureBox();
			this.TlpDetails = new System.Windows.Forms.TableLayoutPanel();
			this.TbDetails = new System.Windows.Forms.RichTextBox();
			this.TlpOverarching.SuspendLayout();
			this.TlpButtons.SuspendLayout();
			this.TlpPicture.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PbImage)).BeginInit();
			this.TlpDetails.SuspendLayout();
			this.SuspendLayout();
			//
			// CmdDetails
			//
			this.CmdDetails.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.CmdDetails.Location = new System.Drawing.Point(5, 5);
			this.CmdDetails.Margin = new System.Windows.Forms.Padding(0);
			this.CmdDetails.Name = "CmdDetails";
			this.CmdDetails.Size = new System.Drawing.Size(86, 24);
			this.CmdDetails.TabIndex = 4;
			this.CmdDetails.Click += new System.EventHandler(this.DetailsClick);
			//
			// TlpOverarching
			//
			this.TlpOverarching.AutoSize = true;
			this.TlpOverarching.ColumnCount = 1;
			this.TlpOverarching.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TlpOverarching.Controls.Add(this.TlpButtons, 0, 1);
			this.TlpOverarching.Controls.Add(this.TlpPicture, 0, 0);
			this.TlpOverarching.Controls.Add(this.TlpDetails, 0, 2);
			this.TlpOverarching.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TlpOverarching.Location = new System.Drawing.Point(0, 0);
			this.TlpOverarching.Margin = new System.Windows.Forms.Padding(0);
			this.TlpOverarching.MinimumSize = new System.Drawing.Size(279, 50);
			this.TlpOverarching.Name = "TlpOverarching";
			this.TlpOverarching.RowCount = 3;
			this.TlpOverarching.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TlpOverarching.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TlpOverarching.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TlpOverarching.Size = new System.Drawing.Size(450, 117);
			this.TlpOverarching.TabIndex = 8;
			//
			// TlpButtons
			//
			this.TlpButtons.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right));
			this.TlpButtons.AutoSize = true;
			this.TlpButtons.ColumnCount = 3;
			this.TlpOverarching.SetColumnSpan(this.TlpButtons, 2);
			this.TlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TlpButtons.Controls.Add(this.CmdRight, 2, 0);
			this.TlpButtons.Controls.Add(this.CmdMiddle, 1, 0);
			this.TlpButtons.Controls.Add(this.CmdDetails, 0, 0);
			this.TlpButtons.Location = new System.Drawing.Point(3, 99);
			this.TlpButtons.Name = "TlpButtons";
			this.TlpButtons.Padding = new System.Windows.Forms.Padding(5);
			this.TlpButtons.RowCount = 1;
			this.TlpButtons.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TlpButtons.Size = new System.Drawing.Size(444, 34);
			this.TlpButtons.TabIndex = 8;
			//
			// CmdRight
			//
			this.CmdRight.AutoSize = true;
			this.CmdRight.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CmdRight.Location = new System.Drawing.Point(353, 5);
			this.CmdRight.Margin = new System.Windows.Forms.Padding(5, 0, 0, 0);
			this.CmdRight.Name = "CmdRight";
			this.CmdRight.Size = new System.Drawing.Size(86, 24);
			this.CmdRight.TabIndex = 2;
			this.CmdRight.Click += new System.EventHandler(this.OnButtonClick);
			//
			// CmdMiddle
			//
			this.CmdMiddle.AutoSize = true;
			this.CmdMiddle.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.CmdMiddle.Location = new System.Drawing.Point(262, 5);
			this.CmdMiddle.Margin = new System.Windows.Forms.Padding(0);
			this.CmdMiddle.Name = "CmdMiddle";
			this.CmdMiddle.Size = new System.Drawing.Size(86, 24);
			this.CmdMiddle.TabIndex = 1;
			this.CmdMiddle.Click += new System.EventHandler(this.OnButtonClick);
			//
			// TlpPicture
			//
			this.TlpPicture.AutoSize = true;
			this.TlpPicture.BackColor = System.Drawing.SystemColors.Window;
			this.TlpPicture.ColumnCount = 2;
			this.TlpPicture.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TlpPicture.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TlpPicture.Controls.Add(this.LblMessage, 1, 0);
			this.TlpPicture.Controls.Add(this.TxtMessage, 1, 0);
			this.TlpPicture.Controls.Add(this.PbImage, 0, 0);
			this.TlpPicture.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TlpPicture.Location = new System.Drawing.Point(0, 0);
			this.TlpPicture.Margin = new System.Windows.Forms.Padding(0);
			this.TlpPicture.Name = "TlpPicture";
			this.TlpPicture.Padding = new System.Windows.Forms.Padding(0, 0, 0, 6);
			this.TlpPicture.RowCount = 1;
			this.TlpPicture.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TlpPicture.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.TlpPicture.Size = new System.Drawing.Size(450, 96);
			this.TlpPicture.TabIndex = 4;
			//
			// LblMessage
			//
			this.LblMessage.AutoSize = true;
			this.LblMessage.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LblMessage.Location = new System.Drawing.Point(383, 3);
			this.LblMessage.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
			this.LblMessage.MaximumSize = new System.Drawing.Size(374, 0);
			this.LblMessage.Name = "LblMessage";
			this.LblMessage.Size = new System.Drawing.Size(64, 67);
			this.LblMessage.TabIndex = 0;
			this.LblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// TxtMessage
			//
			this.TxtMessage.BackColor = System.Drawing.Color.White;
			this.TxtMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.TxtMessage.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TxtMessage.Location = new System.Drawing.Point(3, 73);
			this.TxtMessage.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
			this.TxtMessage.Multiline = true;
			this.TxtMessage.Name = "TxtMessage";
			this.TxtMessage.ReadOnly = true;
			this.TxtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.TxtMessage.Size = new System.Drawing.Size(374, 17);
			this.TxtMessage.TabIndex = 0;
			this.TxtMessage.Visible = false;
			//
			// PbImage
			//
			this.PbImage.Location = new System.Drawing.Point(3, 3);
			this.PbImage.Name = "PbImage";
			this.PbImage.Size = new System.Drawing.Size(64, 64);
			this.PbImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.PbImage.TabIndex = 5;
			this.PbImage.TabStop = false;
			//
			// TlpDetails
			//
			this.TlpDetails.ColumnCount = 1;
			this.TlpDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TlpDetails.Controls.Add(this.TbDetails, 0, 0);
			this.TlpDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TlpDetails.Location = new System.Drawing.Point(0, 136);
			this.TlpDetails.Margin = new System.Windows.Forms.Padding(0);
			this.TlpDetails.Name = "TlpDetails";
			this.TlpDetails.Padding = new System.Windows.Forms.Padding(10, 0, 10, 10);
			this.TlpDetails.RowCount = 1;
			this.TlpDetails.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TlpDetails.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 189F));
			this.TlpDetails.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 189F));
			this.TlpDetails.Size = new System.Drawing.Size(450, 100);
			this.TlpDetails.TabIndex = 9;
			//
			// TbDetails
			//
			this.TbDetails.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.TbDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TbDetails.Location = new System.Drawing.Point(10, 0);
			this.TbDetails.Margin = new System.Windows.Forms.Padding(0);
			this.TbDetails.Name = "TbDetails";
			this.TbDetails.ReadOnly = true;
			this.TbDetails.Size = new System.Drawing.Size(440, 90);
			this.TbDetails.TabIndex = 7;
			this.TbDetails.TabStop = false;
			this.TbDetails.Text = "";
			this.TbDetails.Visible = false;
			//
			// WarningView
			//
			this.AcceptButton = this.CmdRight;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.CancelButton = this.CmdRight;
			this.ClientSize = new System.Drawing.Size(450, 117);
			this.Controls.Add(this.TlpOverarching);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "WarningView";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.TlpOverarching.ResumeLayout(false);
			this.TlpOverarching.PerformLayout();
			this.TlpButtons.ResumeLayout(false);
			this.TlpButtons.PerformLayout();
			this.TlpPicture.ResumeLayout(false);
			this.TlpPicture.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PbImage)).EndInit();
			this.TlpDetails.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
