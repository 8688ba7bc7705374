using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Win.Dialogs
{
	[DesignerGenerated()]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class BaseDLG : Form
	{
		
		public BaseDLG() : base()
		{
            KeyDown += new KeyEventHandler(BaseDLG_KeyDown);

            //Dieser Aufruf ist für den Windows-Formular-Designer erforderlich.
            InitializeComponent();
        }

        [DebuggerNonUserCode()]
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

        private IContainer components;

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseDLG));
            SuspendLayout();
            AutoScaleMode = AutoScaleMode.Inherit;
            ClientSize = new System.Drawing.Size(288, 166);
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            this.Name = "BaseDLG";
            StartPosition = FormStartPosition.CenterParent;
            Text = "BaseDLG";
            ResumeLayout(false);
        }

        private void BaseDLG_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.Shift && e.KeyCode == Keys.F2)
                {
                    System.Text.StringBuilder infoLines = new System.Text.StringBuilder();
                    infoLines.AppendLine(string.Format("AssemblyName:  {0}", Win.My.MyProject.Application.Info.AssemblyName));
                    try
                    {
                        string s = System.Reflection.Assembly.GetExecutingAssembly().Location;
                        if (System.IO.File.Exists(s))
                        {
                            System.IO.FileInfo fileInfo = new System.IO.FileInfo(s);
                            var lastWriteTime = fileInfo.LastWriteTime;
                            infoLines.AppendLine(string.Format("AssemblyDate:  {0}", lastWriteTime));
                        };
                    }
                    catch (Exception)
                    {

                    }
                    infoLines.AppendLine(string.Format("Version:       {0}", Win.My.MyProject.Application.Info.Version.ToString()));
                    infoLines.AppendLine(string.Format("DirectoryPath: {0}", Win.My.MyProject.Application.Info.DirectoryPath));
                    MessageBox.ShowInfo(infoLines.ToString());
                };
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.Message);
            }
        }
    }
}
