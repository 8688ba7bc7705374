/*
 * Builds a fixed, topmost Yes/No prompt whose text, positions and sizes come from the form's
 * resources. The Yes and No buttons carry DialogResult.Yes and DialogResult.No. The optional help
 * button points at a help topic ID. Both constructors build the controls and then size the form's
 * width from the label.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace CynoDor.Win.Dialogs
{
    [DesignerGenerated, ComVisible(false)]
    public class SaveChangesDLG : BaseDLG
    {
        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("Label1")]
        private Label _Label1;
        [AccessedThroughProperty("btnYes")]
        private Controls.Button _btnYes;
        [AccessedThroughProperty("btnNo")]
        private Controls.Button _btnNo;
        [AccessedThroughProperty("btnHelp")]
        private Controls.HelpButton _btnHelp;

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(SaveChangesDLG));
            Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
            Label1 = new System.Windows.Forms.Label();
            btnYes = new CynoDor.Win.Controls.Button(components);
            btnNo = new CynoDor.Win.Controls.Button(components);
            btnHelp = new CynoDor.Win.Controls.HelpButton(components);
            SuspendLayout();
            componentResourceManager.ApplyResources(Label1, "Label1");
            Label1.Name = "Label1";
            componentResourceManager.ApplyResources(btnYes, "btnYes");
            btnYes.DialogResult = System.Windows.Forms.DialogResult.Yes;
            btnYes.Name = "btnYes";
            btnYes.ShowFocusRect = false;
            btnYes.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            componentResourceManager.ApplyResources(btnNo, "btnNo");
            btnNo.DialogResult = System.Windows.Forms.DialogResult.No;
            btnNo.Name = "btnNo";
            btnNo.ShowFocusRect = false;
            btnNo.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            componentResourceManager.ApplyResources(btnHelp, "btnHelp");
            appearance.Image = CynoDor.Win.Controls.PictureButton.PicIndex.Help;
            btnHelp.Appearance = appearance;
            btnHelp.HelpFileName = null;
            btnHelp.ImageTransparentColor = System.Drawing.Color.White;
            btnHelp.Name = "btnHelp";
            btnHelp.Padding = new Size(1, 0);
            btnHelp.ShowFocusRect = false;
            btnHelp.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Help;
            btnHelp.TopicID = 0;
            btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            componentResourceManager.ApplyResources(this, "$this");
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(btnHelp);
            Controls.Add(btnNo);
            Controls.Add(btnYes);
            Controls.Add(Label1);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Name = "SaveChangesDLG";
            SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            TopMost = true;
            ResumeLayout(false);
            PerformLayout();
        }

        internal virtual Label Label1
        {
            get
            {
                return this._Label1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._Label1 = value;
            }
        }

        internal virtual CynoDor.Win.Controls.Button btnYes
        {
            get
            {
                return this._btnYes;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._btnYes = value;
            }
        }

        internal virtual CynoDor.Win.Controls.Button btnNo
        {
            get
            {
                return this._btnNo;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._btnNo = value;
            }
        }

        public virtual CynoDor.Win.Controls.HelpButton btnHelp
        {
            get
            {
                return this._btnHelp;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._btnHelp = value;
            }
        }

        public SaveChangesDLG()
            : base()
        {
            InitializeComponent();
            InitWidth();
        }

        public SaveChangesDLG(int helpID)
        {
            InitializeComponent();
            // A topic ID of 0 stands for no help, so the button is hidden. For example, helpID 0
            // makes it invisible and helpID 42 shows it.
            btnHelp.TopicID = helpID;
            btnHelp.Visible = btnHelp.TopicID != 0;
            InitWidth();
        }

        private void InitWidth()
        {
            // Must run after InitializeComponent, because the label's width comes from the
            // resources. A 300-pixel label gives a 324-pixel form, leaving 24 pixels for margins
            // and borders. checked makes an overflow throw instead of wrapping.
            Width = checked(Label1.Width + 24);
        }
    }
}
