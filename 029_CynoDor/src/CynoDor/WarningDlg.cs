/*
 * A message dialog with three rows: a picture row holding a system icon and the message, a button
 * row with Details, OK and Cancel, and a details pane that starts hidden. Setting Message chooses
 * between an auto-sized label and a scrollable read-only text box by the label's resulting height.
 * Setting Details fills the pane, and DetailsClick shows or hides it while growing or shrinking
 * the form by the pane's height. OK and Cancel both close the form through OnButtonClick, each
 * with its own DialogResult. The button properties re-attach their click handlers on every
 * assignment, so InitializeComponent has to run before the constructor sets texts and the icon.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using MeasureTextHelper = CynoDor.Shared.Tools.MeasureTextHelper;
using TextboxUnfocusable = CynoDor.Shared.Error.Views.TextboxUnfocusable;

namespace CynoDor
{
    [DesignerGenerated]
    [ComVisible(false)]
    public class WarningDlg : Form
    {
        public enum IconType
        {
            Errors = 0,
            Warning = 1,
            Exclamation = 2
        }

        private IContainer components;

        /// <summary>
        /// Arrow images for the Details button: _expandImage is shown while the pane is hidden and
        /// _collapseImage while it is open.
        /// </summary>
        private readonly Bitmap _expandImage;

        private readonly Bitmap _collapseImage;

        private IconType _iconType;

        private Button _CmdDetails;

        private TableLayoutPanel _TlpOverarching;

        private TableLayoutPanel _TlpButtons;

        private Button _CmdRight;

        private Button _CmdMiddle;

        private TableLayoutPanel _TlpPicture;

        private Label _LblMessage;

        private TextboxUnfocusable _TxtMessage;

        private RichTextBox _TbDetails;

        private TableLayoutPanel _TlpDetails;

        private PictureBox _PbImage;

        public WarningDlg()
        {
            // Visual styles must be enabled before any control is created for the themed look to
            // apply to them.
            Application.EnableVisualStyles();
            try
            {
                // The arrows are loaded as embedded resources of the assembly that holds
                // ThreadExceptionDialog; MakeTransparent with no argument clears the colour of the
                // bitmap's lower-left pixel.
                _expandImage = new Bitmap(typeof(ThreadExceptionDialog), "down.bmp");
                _expandImage.MakeTransparent();
                _collapseImage = new Bitmap(typeof(ThreadExceptionDialog), "up.bmp");
                _collapseImage.MakeTransparent();
            }
            catch (System.IO.FileNotFoundException)
            {
                // Mono's System.Windows.Forms holds no down.bmp/up.bmp: there the arrows are blank.
                _expandImage = new Bitmap(16, 16);
                _collapseImage = new Bitmap(16, 16);
            }
            // This has to come first, because SetIcon and the text assignments below use PbImage
            // and the buttons, which are null until it runs.
            InitializeComponent();
            // _iconType still holds its default, Errors, so the dialog shows the error icon until
            // IconTyp is set.
            SetIcon();
            CmdDetails.Text = " " + "Details";
            CmdMiddle.Text = "OK";
            CmdRight.Text = "Abbrechen";
            // The pane starts hidden, so the button starts with the expand arrow; DetailsClick
            // swaps between the two images.
            CmdDetails.Image = (Image)_expandImage;
        }

        private Button CmdDetails
        {
            get
            {
                return _CmdDetails;
            }

            // Synchronized makes the setter lock on this form instance, so the detach and attach
            // steps of two concurrent assignments cannot interleave.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Detaching the handler from the old button before attaching it to the new one
                // leaves exactly one subscription, even when the same button is assigned twice.
                EventHandler value2 = DetailsClick;
                Button cmdDetails = _CmdDetails;
                if (cmdDetails != null)
                {
                    cmdDetails.Click -= value2;
                }

                _CmdDetails = value;
                cmdDetails = _CmdDetails;
                if (cmdDetails != null)
                {
                    cmdDetails.Click += value2;
                }
            }
        }

        private TableLayoutPanel TlpOverarching
        {
            get
            {
                return _TlpOverarching;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TlpOverarching = value;
            }
        }

        private TableLayoutPanel TlpButtons
        {
            get
            {
                return _TlpButtons;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TlpButtons = value;
            }
        }

        private Button CmdRight
        {
            get
            {
                return _CmdRight;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // OK and Cancel share OnButtonClick, which reads the result from whichever button
                // raised the click.
                EventHandler value2 = OnButtonClick;
                Button cmdRight = _CmdRight;
                if (cmdRight != null)
                {
                    cmdRight.Click -= value2;
                }

                _CmdRight = value;
                cmdRight = _CmdRight;
                if (cmdRight != null)
                {
                    cmdRight.Click += value2;
                }
            }
        }

        private Button CmdMiddle
        {
            get
            {
                return _CmdMiddle;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler value2 = OnButtonClick;
                Button cmdMiddle = _CmdMiddle;
                if (cmdMiddle != null)
                {
                    cmdMiddle.Click -= value2;
                }

                _CmdMiddle = value;
                cmdMiddle = _CmdMiddle;
                if (cmdMiddle != null)
                {
                    cmdMiddle.Click += value2;
                }
            }
        }

        private TableLayoutPanel TlpPicture
        {
            get
            {
                return _TlpPicture;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TlpPicture = value;
            }
        }

        private Label LblMessage
        {
            get
            {
                return _LblMessage;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _LblMessage = value;
            }
        }

        private TextboxUnfocusable TxtMessage
        {
            get
            {
                return _TxtMessage;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TxtMessage = value;
            }
        }

        private RichTextBox TbDetails
        {
            get
            {
                return _TbDetails;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TbDetails = value;
            }
        }

        internal virtual TableLayoutPanel TlpDetails
        {
            get
            {
                return _TlpDetails;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _TlpDetails = value;
            }
        }

        protected virtual PictureBox PbImage
        {
            get
            {
                return _PbImage;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _PbImage = value;
            }
        }

        public string Details
        {
            set
            {
                // Write-only; the text lands in the read-only rich text box and is seen only after
                // the Details button opens the pane.
                TbDetails.Text = value;
            }
        }

        public string Message
        {
            set
            {
                // The label gets the text first, since its height after the assignment decides
                // which control shows the message.
                LblMessage.Text = value;
                // A label taller than 67 pixels, its designed height, hands the text to the
                // scrollable text box that shares its table cell; the label keeps the text but is
                // hidden, so only one of the two is visible.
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
            get
            {
                return _iconType;
            }

            set
            {
                // The picture changes at once through SetIcon; a value outside the three enum
                // members leaves the previous image in place, because SetIcon has no default case.
                _iconType = value;
                SetIcon();
            }
        }

        public bool ShowCancel
        {
            get
            {
                return CmdRight.Visible;
            }

            set
            {
                // Hiding the button alone would leave its column in place; pinning column 2 to an
                // absolute width of 0 collapses it, and the 100-percent first column then pushes
                // OK to the right edge.
                CmdRight.Visible = value;
                if (value)
                {
                    // Showing the button again returns its column to AutoSize so that it takes the
                    // button's width.
                    TlpButtons.ColumnStyles[2].SizeType = SizeType.AutoSize;
                    return;
                }

                TlpButtons.ColumnStyles[2].SizeType = SizeType.Absolute;
                TlpButtons.ColumnStyles[2].Width = 0f;
            }
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The designer container is released only for an explicit dispose; base.Dispose
                // sits in finally so the form is torn down even if that call throws.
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

        /// <summary>
        /// Designer layout for the outer one-column table, which holds the picture row, the button
        /// row and the details row in that order, with layout suspended until every property is
        /// set. LblMessage and TxtMessage sit in the same cell, and the Message setter keeps only
        /// one of them visible. AcceptButton and CancelButton both name CmdRight.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            CmdDetails = new Button();
            TlpOverarching = new TableLayoutPanel();
            TlpButtons = new TableLayoutPanel();
            CmdRight = new Button();
            CmdMiddle = new Button();
            TlpPicture = new TableLayoutPanel();
            LblMessage = new Label();
            TxtMessage = new TextboxUnfocusable();
            PbImage = new PictureBox();
            TlpDetails = new TableLayoutPanel();
            TbDetails = new RichTextBox();
            TlpOverarching.SuspendLayout();
            TlpButtons.SuspendLayout();
            TlpPicture.SuspendLayout();
            ((ISupportInitialize)PbImage).BeginInit();
            TlpDetails.SuspendLayout();
            SuspendLayout();
            //CmdDetails
            CmdDetails.ImageAlign = ContentAlignment.MiddleLeft;
            CmdDetails.Location = new Point(5, 5);
            CmdDetails.Margin = new Padding(0);
            CmdDetails.Name = "CmdDetails";
            CmdDetails.Size = new Size(86, 24);
            CmdDetails.TabIndex = 4;
            //TlpOverarching
            TlpOverarching.AutoSize = true;
            TlpOverarching.ColumnCount = 1;
            TlpOverarching.ColumnStyles.Add(new ColumnStyle());
            TlpOverarching.Controls.Add(TlpButtons, 0, 1);
            TlpOverarching.Controls.Add(TlpPicture, 0, 0);
            TlpOverarching.Controls.Add(TlpDetails, 0, 2);
            TlpOverarching.Dock = DockStyle.Fill;
            TlpOverarching.Location = new Point(0, 0);
            TlpOverarching.Margin = new Padding(0);
            TlpOverarching.MinimumSize = new Size(279, 50);
            TlpOverarching.Name = "TlpOverarching";
            TlpOverarching.RowCount = 3;
            TlpOverarching.RowStyles.Add(new RowStyle());
            TlpOverarching.RowStyles.Add(new RowStyle());
            TlpOverarching.RowStyles.Add(new RowStyle());
            TlpOverarching.Size = new Size(450, 117);
            TlpOverarching.TabIndex = 8;
            //TlpButtons
            TlpButtons.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            TlpButtons.AutoSize = true;
            TlpButtons.ColumnCount = 3;
            TlpOverarching.SetColumnSpan(TlpButtons, 2);
            TlpButtons.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            TlpButtons.ColumnStyles.Add(new ColumnStyle());
            TlpButtons.ColumnStyles.Add(new ColumnStyle());
            TlpButtons.Controls.Add(CmdRight, 2, 0);
            TlpButtons.Controls.Add(CmdMiddle, 1, 0);
            TlpButtons.Controls.Add(CmdDetails, 0, 0);
            TlpButtons.Location = new Point(3, 99);
            TlpButtons.Name = "TlpButtons";
            TlpButtons.Padding = new Padding(5);
            TlpButtons.RowCount = 1;
            TlpButtons.RowStyles.Add(new RowStyle());
            TlpButtons.Size = new Size(444, 34);
            TlpButtons.TabIndex = 8;
            //CmdRight
            CmdRight.AutoSize = true;
            CmdRight.DialogResult = DialogResult.Cancel;
            CmdRight.Location = new Point(353, 5);
            CmdRight.Margin = new Padding(5, 0, 0, 0);
            CmdRight.Name = "CmdRight";
            CmdRight.Size = new Size(86, 24);
            CmdRight.TabIndex = 2;
            //CmdMiddle
            CmdMiddle.AutoSize = true;
            CmdMiddle.DialogResult = DialogResult.OK;
            CmdMiddle.Location = new Point(262, 5);
            CmdMiddle.Margin = new Padding(0);
            CmdMiddle.Name = "CmdMiddle";
            CmdMiddle.Size = new Size(86, 24);
            CmdMiddle.TabIndex = 1;
            //TlpPicture
            TlpPicture.AutoSize = true;
            TlpPicture.BackColor = SystemColors.Window;
            TlpPicture.ColumnCount = 2;
            TlpPicture.ColumnStyles.Add(new ColumnStyle());
            TlpPicture.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            TlpPicture.Controls.Add(LblMessage, 1, 0);
            TlpPicture.Controls.Add(TxtMessage, 1, 0);
            TlpPicture.Controls.Add(PbImage, 0, 0);
            TlpPicture.Dock = DockStyle.Fill;
            TlpPicture.Location = new Point(0, 0);
            TlpPicture.Margin = new Padding(0);
            TlpPicture.Name = "TlpPicture";
            TlpPicture.Padding = new Padding(0, 0, 0, 6);
            TlpPicture.RowCount = 1;
            TlpPicture.RowStyles.Add(new RowStyle());
            TlpPicture.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
            TlpPicture.Size = new Size(450, 96);
            TlpPicture.TabIndex = 4;
            //LblMessage
            LblMessage.AutoSize = true;
            LblMessage.Dock = DockStyle.Fill;
            LblMessage.Location = new Point(383, 3);
            LblMessage.Margin = new Padding(3, 3, 3, 0);
            LblMessage.MaximumSize = new Size(374, 0);
            LblMessage.Name = "LblMessage";
            LblMessage.Size = new Size(64, 67);
            LblMessage.TabIndex = 0;
            LblMessage.TextAlign = ContentAlignment.MiddleLeft;
            //TxtMessage
            TxtMessage.BackColor = Color.White;
            TxtMessage.BorderStyle = BorderStyle.None;
            TxtMessage.Dock = DockStyle.Fill;
            TxtMessage.Location = new Point(3, 73);
            TxtMessage.Margin = new Padding(3, 3, 3, 0);
            TxtMessage.Multiline = true;
            TxtMessage.Name = "TxtMessage";
            TxtMessage.ReadOnly = true;
            TxtMessage.ScrollBars = ScrollBars.Vertical;
            TxtMessage.Size = new Size(374, 17);
            TxtMessage.TabIndex = 0;
            TxtMessage.Visible = false;
            //PbImage
            PbImage.Location = new Point(3, 3);
            PbImage.Name = "PbImage";
            PbImage.Size = new Size(64, 64);
            PbImage.SizeMode = PictureBoxSizeMode.CenterImage;
            PbImage.TabIndex = 5;
            PbImage.TabStop = false;
            //TlpDetails
            TlpDetails.ColumnCount = 1;
            TlpDetails.ColumnStyles.Add(new ColumnStyle());
            TlpDetails.Controls.Add(TbDetails, 0, 0);
            TlpDetails.Dock = DockStyle.Fill;
            TlpDetails.Location = new Point(0, 136);
            TlpDetails.Margin = new Padding(0);
            TlpDetails.Name = "TlpDetails";
            TlpDetails.Padding = new Padding(10, 0, 10, 10);
            TlpDetails.RowCount = 1;
            TlpDetails.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            TlpDetails.RowStyles.Add(new RowStyle(SizeType.Absolute, 189f));
            TlpDetails.RowStyles.Add(new RowStyle(SizeType.Absolute, 189f));
            TlpDetails.Size = new Size(450, 100);
            TlpDetails.TabIndex = 9;
            //TbDetails
            TbDetails.BorderStyle = BorderStyle.None;
            TbDetails.Dock = DockStyle.Fill;
            TbDetails.Location = new Point(10, 0);
            TbDetails.Margin = new Padding(0);
            TbDetails.Name = "TbDetails";
            TbDetails.ReadOnly = true;
            TbDetails.Size = new Size(440, 90);
            TbDetails.TabIndex = 7;
            TbDetails.TabStop = false;
            TbDetails.Text = "";
            TbDetails.Visible = false;
            //WarningDlg
            AcceptButton = CmdRight;
            AutoScaleMode = AutoScaleMode.Inherit;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            CancelButton = CmdRight;
            ClientSize = new Size(450, 117);
            Controls.Add(TlpOverarching);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "WarningDlg";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            TlpOverarching.ResumeLayout(false);
            TlpOverarching.PerformLayout();
            TlpButtons.ResumeLayout(false);
            TlpButtons.PerformLayout();
            TlpPicture.ResumeLayout(false);
            TlpPicture.PerformLayout();
            ((ISupportInitialize)PbImage).EndInit();
            TlpDetails.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();
        }

        private void DetailsClick(object sender, EventArgs devent)
        {
            // The form changes height by the pane's height plus 8 pixels; with the designed
            // 90-pixel box that is 98. checked makes an overflow throw instead of wrapping around.
            int num = checked(TbDetails.Height + 8);
            if (!TbDetails.Visible)
            {
                CmdDetails.Image = (Image)_collapseImage;
                // Opening lets row 0 size to the box again; closing pins the row to 0 so the empty
                // row takes no space once the form has shrunk.
                TlpDetails.RowStyles[0].SizeType = SizeType.AutoSize;
                Height = checked(Height + num);
            }
            else
            {
                CmdDetails.Image = (Image)_expandImage;
                TlpDetails.RowStyles[0].SizeType = SizeType.Absolute;
                TlpDetails.RowStyles[0].Height = 0f;
                Height = checked(Height - num);
            }

            // Visibility flips only after the resize, so the branch taken above reflects the state
            // from before the click.
            TbDetails.Visible = !TbDetails.Visible;
        }

        private void OnButtonClick(object s, EventArgs e)
        {
            // The sender is cast to Button, so this handler works only when a button raised the
            // event; the form takes that button's result, e.g. Cancel for CmdRight.
            DialogResult = ((Button)s).DialogResult;
            Close();
        }

        private void SetIcon()
        {
            switch (IconTyp)
            {
                case IconType.Errors:
                    // ToBitmap makes a new bitmap on each call, and the picture box centres it
                    // without scaling.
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
                Graphics graphics = CreateGraphics();
                try
                {
                    // Width is the text width rounded up, plus the arrow width, scaled by 1.4 and
                    // rounded up again; e.g. a 40.2-pixel text and a 16-pixel arrow give (41 + 16)
                    // × 1.4 = 79.8, so the button is 80 pixels wide.
                    SizeF sizeF = MeasureTextHelper.MeasureText(graphics, CmdDetails.Text, CmdDetails.Font);
                    int num = checked((int)Math.Round(Math.Ceiling(sizeF.Width)));
                    num = checked(num + CmdDetails.Image.Width);
                    CmdDetails.Width = checked((int)Math.Round(Math.Ceiling(num * 1.4f)));
                }
                finally
                {
                    if (graphics != null)
                    {
                        ((IDisposable)graphics).Dispose();
                    }
                }

                // If the pane is open at this point, DetailsClick closes it and takes its height
                // back off the form, so the dialog appears with the pane collapsed.
                if (TbDetails.Visible)
                {
                    DetailsClick(TbDetails, EventArgs.Empty);
                }
            }

            // This runs when the form hides as well as when it shows, and it runs before
            // base.OnVisibleChanged raises the VisibleChanged event.
            CmdMiddle.Focus();
            base.OnVisibleChanged(e);
        }
    }
}
