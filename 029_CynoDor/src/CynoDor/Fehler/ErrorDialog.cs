/*
 * Hosts the error control in a dialog without minimize, maximize or a taskbar entry. Info and
 * ProtocolFile pass straight through to the control. On Load the control fills its message and
 * details text, so both properties must be set before the dialog is shown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace CynoDor.Fehler
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	[global::System.Runtime.InteropServices.ComVisible(false)]
	public class ErrorDialog : Form
	{

		//Form überschreibt den Löschvorgang der Komponentenliste.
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

		//Für den Windows Form-Designer erforderlich.
		private System.ComponentModel.IContainer components;

		//Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
		//Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
		//Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        [System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ErrorDialog));
            this.ErrorControl = new CynoDor.Fehler.ErrorControl();
            this.SuspendLayout();
            //
            //ErrorControl
            //
            resources.ApplyResources(this.ErrorControl, "ErrorControl");
            this.ErrorControl.Info = null;
            this.ErrorControl.Name = "ErrorControl";
            //
            //ErrorDialog
            //
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ErrorControl);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ErrorDialog";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);

		}
		private CynoDor.Fehler.ErrorControl ErrorControl;


		public ErrorDialog()
		{
            Resize += ErrorDialogResize;
            Load += ErrorDialogLoad;
            InitializeComponent();
            Application.EnableVisualStyles();

			// -------------------------------------------
			// neu für Detailanzeige
			Icon = SystemIcons.Error;

            // Enter presses the control's Close button, which closes the dialog with OK.
            AcceptButton = ErrorControl.AcceptButton;
		}

		public Info Info
		{
			get { return ErrorControl.Info; }
			set { ErrorControl.Info = value; }
		}

		
		public string ProtocolFile
		{
			get { return ErrorControl.ProtocolFile; }
			set { ErrorControl.ProtocolFile = value; }
		}

		private void ErrorDialogResize(object sender, EventArgs e)
		{
			// Width stays free, while height snaps to MinimumSize, which the control's Details
			// toggle sets to 168 or 398.
			Height = MinimumSize.Height;
		}
		
		private void ErrorDialogLoad(object sender, EventArgs e)
		{
            ErrorControl.ShowMessage();
            ErrorControl.ShowDetails();
		}
	}
}
