/*
 * Dialog form with an icon, a message area, OK/Cancel buttons and a collapsible details box, laid
 * out by nested TableLayoutPanels. Short messages appear in a label, while long ones switch to a
 * scrollable read-only textbox. Clicking Details grows or shrinks the form by the height of the
 * details box. Each time the form becomes visible, the Details button is resized to its text and
 * the details are collapsed again. The buttons close the form with their own DialogResult.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using CynoDor.Shared.Tools;

namespace CynoDor.Shared.Error.Views
{
    public class WarningView : Form
    {
        public enum IconType
        {
            Errors = 0,
            Warning = 1,
            Exclamation = 2
        }

        private readonly Bitmap _expandImage;

        private readonly Bitmap _collapseImage;

        private WarningView.IconType _iconType;

        private Button CmdDetails;

        private TableLayoutPanel TlpOverarching;

        private TableLayoutPanel TlpButtons;

        private Button CmdRight;

        private Button CmdMiddle;

        private TableLayoutPanel TlpPicture;

        private Label LblMessage;

        private TextboxUnfocusable TxtMessage;

        private RichTextBox TbDetails;

        internal TableLayoutPanel TlpDetails;

        protected PictureBox PbImage;

        public string Details
        {
            set { TbDetails.Text = value; }
        }

        public string Message
        {
            set
            {
                LblMessage.Text = value;

                // The label auto-sizes with a maximum width of 374, so setting Text first yields
                // its wrapped height. Up to 67 pixels, its designed height, the label stays;
                // otherwise the textbox takes over.
                if (LblMessage.Height <= 67)
                {
                    LblMessage.Visible = true;
                    TxtMessage.Visible = false;
                    return;
                }

                LblMessage.Visible = false;
                TxtMessage.Visible = true;
                TxtMessage.Text = value;
            }
        }

        public WarningView.IconType IconTyp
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
                    // Column 2 holds CmdRight. Collapsing that column to zero width when Cancel is
                    // hidden leaves OK at the right edge.
                    TlpButtons.ColumnStyles[2].SizeType = SizeType.AutoSize;
                }
                else
                {
                    TlpButtons.ColumnStyles[2].SizeType = SizeType.Absolute;
                    TlpButtons.ColumnStyles[2].Width = 0.0f;
                }
            }
        }

        private IContainer components = null;

        public WarningView()
        {
            Application.EnableVisualStyles();
            // The arrow bitmaps are loaded from the resources stored alongside
            // ThreadExceptionDialog in the Windows Forms assembly.
            _expandImage = new Bitmap(typeof (ThreadExceptionDialog), "down.bmp");
            _expandImage.MakeTransparent();
            _collapseImage = new Bitmap(typeof (ThreadExceptionDialog), "up.bmp");
            _collapseImage.MakeTransparent();
            InitializeComponent();
            // _iconType still holds its default, Errors, so every new view starts with the error
            // icon.
            SetIcon();
            CmdDetails.Text = " " + "Details";
            CmdMiddle.Text = "OK";
            CmdRight.Text = "Abbrechen";
            CmdDetails.Image = (Image) _expandImage;
        }

        private void DetailsClick(object sender, EventArgs devent)
        {
            // Visibility is read here and only toggled at the end. For example, a 90-pixel details
            // box changes the form height by 98.
            int num = TbDetails.Height + 8;
            if (!TbDetails.Visible)
            {
                CmdDetails.Image = (Image) _collapseImage;
                TlpDetails.RowStyles[0].SizeType = SizeType.AutoSize;
                Height = Height + num;
            }
            else
            {
                CmdDetails.Image = (Image) _expandImage;
                TlpDetails.RowStyles[0].SizeType = SizeType.Absolute;
                TlpDetails.RowStyles[0].Height = 0.0f;
                Height = Height - num;
            }
            TbDetails.Visible = !TbDetails.Visible;
        }

        private void OnButtonClick(object s, EventArgs e)
        {
            DialogResult = ((Button) s).DialogResult;
            Close();
        }

        private void SetIcon()
        {
            WarningView.IconType iconType = IconTyp;
            switch (iconType)
            {
                case WarningView.IconType.Errors:
                    PbImage.Image = (Image) SystemIcons.Error.ToBitmap();
                    break;
                case WarningView.IconType.Warning:
                    PbImage.Image = (Image) SystemIcons.Warning.ToBitmap();
                    break;
                case WarningView.IconType.Exclamation:
                    PbImage.Image = (Image) SystemIcons.Exclamation.ToBitmap();
                    break;
            }
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            if (Visible)
            {
                using (Graphics graphics = CreateGraphics())
                {
                    SizeF sizeF = MeasureTextHelper.MeasureText(graphics, CmdDetails.Text, CmdDetails.Font);
                    // For example, text 40 pixels wide and a 16-pixel image give ceil(56 × 1.4) =
                    // 79 pixels of button width.
                    int num = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(sizeF.Width)));
                    CmdDetails.Width =
                        Convert.ToInt32(Math.Ceiling(Convert.ToDouble(Convert.ToSingle(num + CmdDetails.Image.Width) * 1.4f)));
                }
                // Details left open from an earlier showing are collapsed, restoring the compact
                // height.
                if (TbDetails.Visible)
                    DetailsClick(TbDetails, EventArgs.Empty);
            }
            CmdMiddle.Focus();
            base.OnVisibleChanged(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// LblMessage and TxtMessage share cell (1,0) of TlpPicture, with only one visible at a
        /// time, and TbDetails starts hidden.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.CmdDetails = new System.Windows.Forms.Button();
            this.TlpOverarching = new System.Windows.Forms.TableLayoutPanel();
            this.TlpButtons = new System.Windows.Forms.TableLayoutPanel();
            this.CmdRight = new System.Windows.Forms.Button();
            this.CmdMiddle = new System.Windows.Forms.Button();
            this.TlpPicture = new System.Windows.Forms.TableLayoutPanel();
            this.LblMessage = new System.Windows.Forms.Label();
            this.TxtMessage = new CynoDor.Shared.Error.Views.TextboxUnfocusable();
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
            this.TlpButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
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
