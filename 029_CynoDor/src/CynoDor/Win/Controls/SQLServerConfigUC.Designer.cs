using System;
using System.Windows.Forms;
using Infragistics.Win;


namespace CynoDor.Win.Controls
{
	
	public partial class SQLServerConfigUC : UserControl
	{
		#region " Vom Komponenten-Designer generierter Code "
		private System.ComponentModel.IContainer components;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("GroupBox1")]
		private System.Windows.Forms.GroupBox _GroupBox1;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("rdoSQL")]
		private System.Windows.Forms.RadioButton _rdoSQL;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("rdoWin")]
		private System.Windows.Forms.RadioButton _rdoWin;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("txtUserID")]
		private Infragistics.Win.UltraWinEditors.UltraTextEditor _txtUserID;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("lblUserID")]
		private System.Windows.Forms.Label _lblUserID;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("lblPassword")]
		private System.Windows.Forms.Label _lblPassword;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("txtPwd")]
		private Infragistics.Win.UltraWinEditors.UltraTextEditor _txtPwd;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("cmbServer")]
		private CynoDor.Win.Controls.SQLServerChooser _cmbServer;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("cmbDatabase")]
		private CynoDor.Win.Controls.SQLDataBaseChooser _cmbDatabase;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("Label2")]
		private System.Windows.Forms.Label _Label2;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("Label1")]
		private System.Windows.Forms.Label _Label1;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("btnHelp")]
		private CynoDor.Win.Controls.HelpButton _btnHelp;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("btnCancel")]
		private CynoDor.Win.Controls.Button _btnCancel;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("btnOk")]
		private CynoDor.Win.Controls.Button _btnOk;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("lblCaption")]
		private System.Windows.Forms.Label _lblCaption;
		[global::System.Runtime.CompilerServices.AccessedThroughProperty("lblErrorMsg")]
		private System.Windows.Forms.Label _lblErrorMsg;

		[global::System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		
		[global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CynoDor.Win.Controls.SQLServerConfigUC));
			Infragistics.Win.Appearance Appearance1 = new Infragistics.Win.Appearance();
			this.GroupBox1 = new System.Windows.Forms.GroupBox();
			this.rdoSQL = new System.Windows.Forms.RadioButton();
			this.rdoWin = new System.Windows.Forms.RadioButton();
			this.txtUserID = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.lblUserID = new System.Windows.Forms.Label();
			this.lblPassword = new System.Windows.Forms.Label();
			this.txtPwd = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.lblCaption = new System.Windows.Forms.Label();
			this.lblErrorMsg = new System.Windows.Forms.Label();
			this.btnHelp = new CynoDor.Win.Controls.HelpButton(this.components);
			this.btnCancel = new CynoDor.Win.Controls.Button(this.components);
			this.btnOk = new CynoDor.Win.Controls.Button(this.components);
			this.cmbServer = new CynoDor.Win.Controls.SQLServerChooser();
			this.cmbDatabase = new CynoDor.Win.Controls.SQLDataBaseChooser();
			this.GroupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.txtUserID).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.txtPwd).BeginInit();
			this.SuspendLayout();

			//'GroupBox1
			//
			resources.ApplyResources(this.GroupBox1, "GroupBox1");
			this.GroupBox1.Controls.Add(this.rdoSQL);
			this.GroupBox1.Controls.Add(this.rdoWin);
			this.GroupBox1.Controls.Add(this.txtUserID);
			this.GroupBox1.Controls.Add(this.lblUserID);
			this.GroupBox1.Controls.Add(this.lblPassword);
			this.GroupBox1.Controls.Add(this.txtPwd);
			this.GroupBox1.Name = "GroupBox1";
			this.GroupBox1.TabStop = false;

			//'rdoSQL
			//
			resources.ApplyResources(this.rdoSQL, "rdoSQL");
			this.rdoSQL.Name = "rdoSQL";
			this.rdoSQL.TabStop = true;
			this.rdoSQL.UseVisualStyleBackColor = true;

			//'rdoWin
			//
			resources.ApplyResources(this.rdoWin, "rdoWin");
			this.rdoWin.Name = "rdoWin";
			this.rdoWin.TabStop = true;
			this.rdoWin.UseVisualStyleBackColor = true;

			//'txtUserID
			//
			resources.ApplyResources(this.txtUserID, "txtUserID");
			this.txtUserID.Name = "txtUserID";

			//'lblUserID
			//
			resources.ApplyResources(this.lblUserID, "lblUserID");
			this.lblUserID.Name = "lblUserID";

			//'lblPassword
			//
			resources.ApplyResources(this.lblPassword, "lblPassword");
			this.lblPassword.Name = "lblPassword";

			//'txtPwd
			//
			resources.ApplyResources(this.txtPwd, "txtPwd");
			this.txtPwd.Name = "txtPwd";
			this.txtPwd.PasswordChar = global::Microsoft.VisualBasic.Strings.ChrW(42);

			//'Label2
			//
			resources.ApplyResources(this.Label2, "Label2");
			this.Label2.Name = "Label2";

			//'Label1
			//
			resources.ApplyResources(this.Label1, "Label1");
			this.Label1.Name = "Label1";

			//'lblCaption
			//
			resources.ApplyResources(this.lblCaption, "lblCaption");
			this.lblCaption.Name = "lblCaption";

			//'lblErrorMsg
			//
			resources.ApplyResources(this.lblErrorMsg, "lblErrorMsg");
			this.lblErrorMsg.ForeColor = global::System.Drawing.Color.Red;
			this.lblErrorMsg.Name = "lblErrorMsg";

			//
			//btnHelp
			//
			resources.ApplyResources(btnHelp, "btnHelp");
			Appearance1.Image = CynoDor.Win.Controls.PictureButton.PicIndex.Help;
			this.btnHelp.Appearance = Appearance1;
			this.btnHelp.HelpDirectory = "C:\\Users\\jdoe.EXAMPLE\\AppData\\Local\\Microsoft\\VisualStudio\\9.0\\ProjectAssemblies" + "\\ke92pev_01";
			this.btnHelp.HelpFileName = null;
			this.btnHelp.ImageTransparentColor = global::System.Drawing.Color.White;
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Padding = new global::System.Drawing.Size(1, 0);
			this.btnHelp.ShowFocusRect = false;
			this.btnHelp.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Help;
			this.btnHelp.TopicID = 0;
			this.btnHelp.UseOsThemes = DefaultableBoolean.True;

			//'btnCancel
			//
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.ShowFocusRect = false;
			this.btnCancel.UseOsThemes = DefaultableBoolean.True;


			//'btnOk
			//
			resources.ApplyResources(this.btnOk, "btnOk");
			this.btnOk.DialogResult = global::System.Windows.Forms.DialogResult.OK;
			this.btnOk.Name = "btnOk";
			this.btnOk.ShowFocusRect = false;
			this.btnOk.UseOsThemes = DefaultableBoolean.True;
			
			//'cmbServer
			//
			resources.ApplyResources(this.cmbServer, "cmbServer");
			this.cmbServer.FormattingEnabled = true;
			this.cmbServer.Items.AddRange(new object[] {
            resources.GetString("cmbServer.Items")});
			this.cmbServer.Name = "cmbServer";
			this.cmbServer.ServerName = "";
			
			//'cmbDatabase
			//
			resources.ApplyResources(this.cmbDatabase, "cmbDatabase");
			this.cmbDatabase.DBaseName = "";
			this.cmbDatabase.FormattingEnabled = true;
			this.cmbDatabase.Items.AddRange(new object[] {
            resources.GetString("cmbDatabase.Items")});
			this.cmbDatabase.Name = "cmbDatabase";
			this.cmbDatabase.UserID = null;
			this.cmbDatabase.UserPwd = null;
			
			//'SQLServerConfigUC
			//
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.lblErrorMsg);
			this.Controls.Add(this.lblCaption);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.GroupBox1);
			this.Controls.Add(this.cmbServer);
			this.Controls.Add(this.cmbDatabase);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Label1);
			this.MinimumSize = new System.Drawing.Size(255, 306);
			this.Name = "SQLServerConfigUC";
			this.GroupBox1.ResumeLayout(false);
			this.GroupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.txtUserID).EndInit();
			((System.ComponentModel.ISupportInitialize)this.txtPwd).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		internal virtual System.Windows.Forms.GroupBox GroupBox1 {
			get { return this._GroupBox1; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._GroupBox1 = value; }
		}
		internal virtual System.Windows.Forms.RadioButton rdoSQL {
			get { return this._rdoSQL; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
			    EventHandler handler = this.RdoSqlCheckedChanged;
			    
			    RadioButton temp = this._rdoSQL;

                if (temp != null)
                {
                    temp.CheckedChanged -= handler;
                }
			    this._rdoSQL = value;
			    temp = this._rdoSQL;

			    if (temp != null)
			    {
			        temp.CheckedChanged += handler;
			    }
			}
		}
		internal virtual System.Windows.Forms.RadioButton rdoWin {
			get { return this._rdoWin; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._rdoWin = value; }
		}
		internal virtual Infragistics.Win.UltraWinEditors.UltraTextEditor txtUserID {
			get { return this._txtUserID; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = TxtUserIDAfterExitEditMode;
			
				Infragistics.Win.UltraWinEditors.UltraTextEditor temp = this._txtUserID;

				if (temp != null)
				{
					temp.AfterExitEditMode -= handler;
				}
				this._txtUserID = value;
				temp = this._txtUserID;

				if (temp != null)
				{
					temp.AfterExitEditMode += handler;
				}
			}
		}
		internal virtual System.Windows.Forms.Label lblUserID {
			get { return this._lblUserID; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._lblUserID = value; }
		}
		internal virtual System.Windows.Forms.Label lblPassword {
			get { return this._lblPassword; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._lblPassword = value; }
		}
		internal virtual Infragistics.Win.UltraWinEditors.UltraTextEditor txtPwd {
			get { return this._txtPwd; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = TxtPwdAfterExitEditMode;
				Infragistics.Win.UltraWinEditors.UltraTextEditor temp = this._txtPwd;

				if (temp != null)
				{
					temp.AfterExitEditMode -= handler;
				}
				this._txtPwd = value;
				temp = this._txtPwd;

				if (temp != null)
				{
					temp.AfterExitEditMode += handler;
				}
			}
		}
		internal virtual CynoDor.Win.Controls.SQLServerChooser cmbServer {
			get { return this._cmbServer; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				SQLServerChooser.ServerNameChangedEventHandler handler = this.CmbServerServerNameChanged;

				SQLServerChooser temp = this._cmbServer;

				if (temp != null)
				{
					temp.ServerNameChanged -= handler;
				}
				this._cmbServer = value;
				temp = this._cmbServer;

				if (temp != null)
				{
					temp.ServerNameChanged += handler;
				}
			}
		}
		internal virtual CynoDor.Win.Controls.SQLDataBaseChooser cmbDatabase {
			get { return this._cmbDatabase; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(CmbDatabaseDropDown);

				SQLDataBaseChooser.BackgroundWorkerBusyEventHandler handler1 = new SQLDataBaseChooser.BackgroundWorkerBusyEventHandler(DatabaseBackgroundWorkerBusy);
				SQLDataBaseChooser.backgroundWorkerRunCompleteEventHandler handler2 = new SQLDataBaseChooser.backgroundWorkerRunCompleteEventHandler(DatabaseBackgroundWorkerReady);
				SQLDataBaseChooser temp = this._cmbDatabase;

				if (temp != null)
				{
					temp.DropDown -= handler;
					temp.BackgroundWorkerBusy -= handler1;
					temp.backgroundWorkerRunComplete -= handler2;
				}

				this._cmbDatabase = value;
				temp = this._cmbDatabase;

				if (temp != null)
				{
					temp.DropDown += handler;
					temp.BackgroundWorkerBusy += handler1;
					temp.backgroundWorkerRunComplete += handler2;
				}
			}
		}
		internal virtual System.Windows.Forms.Label Label2 {
			get { return this._Label2; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._Label2 = value; }
		}
		internal virtual System.Windows.Forms.Label Label1 {
			get { return this._Label1; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._Label1 = value; }
		}
		internal virtual CynoDor.Win.Controls.HelpButton btnHelp {
			get { return this._btnHelp; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._btnHelp = value; }
		}
		internal virtual CynoDor.Win.Controls.Button btnCancel {
			get { return this._btnCancel; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(BtnCancelClick);
				CynoDor.Win.Controls.Button temp = this._btnCancel;

				if (temp != null)
				{
					temp.Click -= handler;
				}
				this._btnCancel = value;
				temp = this._btnCancel;

				if (temp != null)
				{
					temp.Click += handler;
				}
			}
		}
		internal virtual CynoDor.Win.Controls.Button btnOk {
			get { return this._btnOk; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				EventHandler handler = new EventHandler(BtnOkClick);
				CynoDor.Win.Controls.Button temp = this._btnOk;

				if (temp != null)
				{
					temp.Click -= handler;
				}
				this._btnOk = value;
				temp = this._btnOk;

				if (temp != null)
				{
					temp.Click += handler;
				}
			}
		}
		public virtual System.Windows.Forms.Label lblCaption {
			get { return this._lblCaption; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._lblCaption = value; }
		}
		internal virtual System.Windows.Forms.Label lblErrorMsg {
			get { return this._lblErrorMsg; }
			[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set { this._lblErrorMsg = value; }
		}

		#endregion
	}
}
