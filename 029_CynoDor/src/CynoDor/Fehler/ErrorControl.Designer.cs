using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;


namespace CynoDor.Fehler
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	[global::System.Runtime.InteropServices.ComVisible(false)]
	public partial class ErrorControl : System.Windows.Forms.UserControl
	{

	//UserControl overrides dispose to clean up the component list.
	[System.Diagnostics.DebuggerNonUserCode()]
	protected override void Dispose(bool disposing)
	{
		try {
			if (disposing && components != null) {
				components.Dispose();
			}
		} finally {
			base.Dispose(disposing);
		}
	}

	//Required by the Windows Form Designer
	private System.ComponentModel.IContainer components;

	//NOTE: The following procedure is required by the Windows Form Designer
	//It can be modified using the Windows Form Designer.  
	//Do not modify it using the code editor.
	[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
	{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ErrorControl));
			this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.txtMessage = new System.Windows.Forms.TextBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnDetails = new System.Windows.Forms.Button();
			this.PictureBox1 = new System.Windows.Forms.PictureBox();
			this.txtDetail = new System.Windows.Forms.TextBox();
			this.TableLayoutPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.PictureBox1).BeginInit();
			this.SuspendLayout();
			//
			//TableLayoutPanel1
			//
			resources.ApplyResources(this.TableLayoutPanel1, "TableLayoutPanel1");
			this.TableLayoutPanel1.Controls.Add(this.txtMessage, 1, 0);
			this.TableLayoutPanel1.Controls.Add(this.btnClose, 4, 1);
			this.TableLayoutPanel1.Controls.Add(this.btnDetails, 0, 1);
			this.TableLayoutPanel1.Controls.Add(this.PictureBox1, 0, 0);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			//
			//txtMessage
			//
			this.TableLayoutPanel1.SetColumnSpan(this.txtMessage, 3);
			resources.ApplyResources(this.txtMessage, "txtMessage");
			this.txtMessage.Name = "txtMessage";
			//
			//btnClose
			//
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			//
			//btnDetails
			//
			this.TableLayoutPanel1.SetColumnSpan(this.btnDetails, 2);
			resources.ApplyResources(this.btnDetails, "btnDetails");
			this.btnDetails.Name = "btnDetails";
			this.btnDetails.UseVisualStyleBackColor = true;
			//
			//PictureBox1
			//
			resources.ApplyResources(this.PictureBox1, "PictureBox1");
			this.PictureBox1.Name = "PictureBox1";
			this.PictureBox1.TabStop = false;
			//
			//txtDetail
			//
			resources.ApplyResources(this.txtDetail, "txtDetail");
			this.txtDetail.Name = "txtDetail";
			//
			//ErrorControl
			//
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.TableLayoutPanel1);
			this.Name = "ErrorControl";
			this.TableLayoutPanel1.ResumeLayout(false);
			this.TableLayoutPanel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.PictureBox1).EndInit();
			this.ResumeLayout(false);

	}

	private TableLayoutPanel _TableLayoutPanel1;

	private TableLayoutPanel TableLayoutPanel1 {
		get {
			return _TableLayoutPanel1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set {
			_TableLayoutPanel1 = value;
		}
	}

	private Button _btnClose;

	private Button btnClose {
		get {
			return _btnClose;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set {
			_btnClose = value;
		}
	}

	private TextBox _txtMessage;

	private TextBox txtMessage {
		get {
			return _txtMessage;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set {
			_txtMessage = value;
		}
	}

	private TextBox _txtDetail;

	private TextBox txtDetail {
		get {
			return _txtDetail;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set {
			_txtDetail = value;
		}
	}

	private Button _btnDetails;

	private Button btnDetails {
		get {
			return _btnDetails;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set {
			EventHandler value_Click = this.BtnDetailsClick;
			Button withEventsField__btnDetails = _btnDetails;
			if (withEventsField__btnDetails != null) {
				withEventsField__btnDetails.Click -= value_Click;
			}
			_btnDetails = value;
			withEventsField__btnDetails = _btnDetails;
			if (withEventsField__btnDetails != null) {
				withEventsField__btnDetails.Click += value_Click;
			}
		}
	}

	private PictureBox _PictureBox1;

	private PictureBox PictureBox1 {
		get {
			return _PictureBox1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set {
			EventHandler value_Click = this.PictureBox1_Click;
			PictureBox withEventsField__PictureBox1 = _PictureBox1;
			if (withEventsField__PictureBox1 != null) {
				withEventsField__PictureBox1.Click -= value_Click;
			}
			_PictureBox1 = value;
			withEventsField__PictureBox1 = _PictureBox1;
			if (withEventsField__PictureBox1 != null) {
				withEventsField__PictureBox1.Click += value_Click;
			}
		}
	}
}
}
