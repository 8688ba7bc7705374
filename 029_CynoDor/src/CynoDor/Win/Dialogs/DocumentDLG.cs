/*
 * Edits one row of a DataView whose column 1 holds the path of a file, a folder or a link, and
 * builds an editor for each further column. On Load, InitializeControls lays out the labels and
 * editors through InitializeMainPanel. It then reads the row's path, picks the radio button that
 * matches the type InOut reports, and lets InitializeNewFile refresh the preview picture, launch
 * label, tooltips and window icon. The _doc value carries the current type and full path between
 * the radio, browse, launch and preview code. Controls added to pnlMain are collected into
 * EditableControls, and OK's EditRow writes them back into the row by matching each control's Tag
 * to a column name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using CynoDor.Tools;
using TextBox = CynoDor.Win.Controls.TextBox;

namespace CynoDor.Win.Dialogs
{

    /// <summary>
    /// Keeps this dialog type hidden from COM clients.
    /// </summary>
    [ComVisible(false)]
    public class DocumentDLG : BaseDLG 
    {
        /// <summary>
        /// LaunchFile calls this with the full path first; setting handled to true stops the
        /// default Process.Start.
        /// </summary>
        public delegate void TabFileHandlerDelegate(string fileName, ref bool handled);
        /// <summary>
        /// Check-box validation receives the control, the Validating arguments, the dialog's own
        /// view by ref (so the handler may replace it) and the column name taken from the control's
        /// Tag.
        /// </summary>
        public delegate void ValidateCheckBoxEventHandler(ref CheckBox c, CancelEventArgs e, ref DataView dTableView, string dataColumn);
        /// <summary>
        /// Text-box validation has the same shape as the check-box handler; setting e.Cancel keeps
        /// focus in the control, as usual for Validating.
        /// </summary>
        public delegate void ValidateTextBoxEventHandler(ref TextBox t, CancelEventArgs e, ref DataView dTableView, string dataColumn);

        /// <summary>
        /// Raised for txtFile and generated text boxes. Date pickers also hook TextBoxValidating,
        /// but the cast to TextBox fails for them and no event is raised.
        /// </summary>
        public event ValidateTextBoxEventHandler ValidateTextBox;
        /// <summary>
        /// Raised only for generated check boxes, and only when the dialog is editable.
        /// </summary>
        public event ValidateCheckBoxEventHandler ValidateCheckBox;

        //***************
        //*** Designer ***
        //***************
        private IContainer components;
        /// <summary>
        /// Holds the preview panel and the main panel; PnlMain2Resize keeps its height tied to the
        /// form.
        /// </summary>
        internal Panel pnlScroll;
        /// <summary>
        /// Holds the OK, Delete and Close/Help sub-panels; hiding a sub-panel is how a button is
        /// removed.
        /// </summary>
        internal Panel pnlButtons;
        internal Panel pnlClose;
        internal CynoDor.Win.Controls.Button btnClose;
        internal CynoDor.Win.Controls.HelpButton btnHelp;
        internal ToolTip ToolTips;
        internal Panel pnlDelete;
        internal Panel pnlOK;
        internal Label lblFile;

        /// <summary>
        /// Backing fields for the properties below. Assign through the property so that event
        /// handlers move with the control.
        /// </summary>
        private CynoDor.Win.Controls.Button _btnOK;
        private CynoDor.Win.Controls.Button _btnDelete;
        private PictureBox _picBox;
        private TextBox _txtFile;
        private LinkLabel _lblExecute;
        private PictureBox _picIcon;
        private Panel _pnlMain;
        private RadioButton _rbtFolder;
        private RadioButton _rbtFile;
        private RadioButton _rbtLink;
        private FolderBrowserDialog _folderBrowserDlg;
        private OpenFileDialog _openFileDialog1;
        private CynoDor.Win.Controls.PictureButton _btnBrowse;
        private Panel _pnlPreview;

        //***********************
        //*** Private Members ***
        //***********************
        private DocumentData _docData = new DocumentData();

        /// <summary>
        /// The current entry's type and full path. Typ comes from InOut.GetFileType or from the
        /// checked radio button, and FullName from GetAbsolutePath or the browse dialogs.
        /// </summary>
        private InOut.FileTypeProps _doc;
        /// <summary>
        /// Set only after the user confirms Delete; callers read it through DeleteItem.
        /// </summary>
        private bool _deleteItem;
        /// <summary>
        /// Used only to measure label text widths in InitializeMainPanel.
        /// </summary>
        private Graphics _graphics;
        /// <summary>
        /// Width of the widest radio button. The launch icon and label are centred in the space to
        /// the right of the radio buttons.
        /// </summary>
        private int _longestRadiobutton;
        /// <summary>
        /// Height divided by width of the preview image, set by SetBoxSize; it stays 0 until the
        /// first image is loaded.
        /// </summary>
        private double _factor;
        /// <summary>
        /// True once the size check in TryToLoadPicture has passed for the current file; browsing
        /// to a new file resets it.
        /// </summary>
        private bool _isPictureInitialized;
        /// <summary>
        /// Set at the end of InitializeControls, so radio-button changes during setup do not call
        /// InitializeNewFile too early.
        /// </summary>
        private bool _isInitialized;
        private Icon _defaultIcon;
        /// <summary>
        /// Form size captured at load; browsing restores it, and TryToLoadPicture takes its width.
        /// </summary>
        private Size _size;
        /// <summary>
        /// True when either the caller or the DataView forbids edits.
        /// </summary>
        private bool _readOnly;
        /// <summary>
        /// When false, a resize of the preview panel only repositions the launch label and does not
        /// rescale the image.
        /// </summary>
        private bool _resizeImageAllowed;
        /// <summary>
        /// Columns that get no editor. The constructor replaces this list with the caller's list,
        /// and InitializeMainPanel adds the first primary-key column to it.
        /// </summary>
        private readonly List<string> _protectedColumns = new List<string>();
        /// <summary>
        /// Column that gets no editor; it is compared without regard to case.
        /// </summary>
        private readonly string _gisKeyColName;
        private readonly TabFileHandlerDelegate _tabFileHandler;
        private List<Control> _editableControls;

        //***************************
        //*** Structs and Classes ***
        //***************************
        public struct DocumentData
        {
            /// <summary>
            /// Window title; text from the first "(" on is cut off in InitializeControls.
            /// </summary>
            public string Caption;
            /// <summary>
            /// Base folder. Relative paths in column 1 are resolved against it and stored relative
            /// to it.
            /// </summary>
            public string Path;
            /// <summary>
            /// Used as the prefix of the browse dialog titles.
            /// </summary>
            public string Title;
            /// <summary>
            /// A new row starts with an empty path and no Delete button.
            /// </summary>
            public bool IsNew;
            /// <summary>
            /// Index of the edited row within DTTableView.
            /// </summary>
            public int Index;
            /// <summary>
            /// Combined with DTTableView.AllowEdit; if either is false the dialog is read-only.
            /// </summary>
            public bool AllowEdits;
            /// <summary>
            /// Must have at least three columns. Column 1 holds the path, and the last column never
            /// gets an editor.
            /// </summary>
            public DataView DTTableView;
            /// <summary>
            /// Combined with DTTableView.AllowDelete to decide whether Delete is shown.
            /// </summary>
            public bool AllowDelete;
        }

        //********************
        //*** Constructors ***
        //********************
        public DocumentDLG()
        {
            // Load is hooked before the designer runs, so InitializeControls always runs when the
            // form first shows.
            Load += DocumentDLGLoad;
            InitializeComponent();
        }

        /// <summary>
        /// Only stores the caller's values; all layout waits for Load, when the handle and control
        /// sizes exist.
        /// </summary>
        public DocumentDLG(DocumentData docData, TabFileHandlerDelegate tabFileHandler, List<string> protectedColumns, string gisKeyColName)
        {
            Load += DocumentDLGLoad;
            InitializeComponent();
            // The caller's list is kept by reference, so the primary-key column added later also
            // appears in the caller's list.
            _protectedColumns = protectedColumns;
            _gisKeyColName = gisKeyColName;
            _docData = docData;
            _tabFileHandler = tabFileHandler;
        }

        /// <summary>
        /// Disposes the designer container, which owns the buttons, tooltips and text box created
        /// with it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //*************************
        //*** Control Properties ***
        //*************************
        internal virtual CynoDor.Win.Controls.Button btnOK
        {
            get { return _btnOK; }
            // The old control's handler is detached before the new one is attached, so swapping
            // the control never leaves a handler on a stale button or attached twice. The other
            // event-wired properties below follow the same pattern.
            set
            {
                if (_btnOK != null)
                    _btnOK.Click -= BtnOKClick;
                _btnOK = value;
                if (_btnOK != null)
                    _btnOK.Click += BtnOKClick;
            }
        }

        internal virtual CynoDor.Win.Controls.Button btnDelete
        {
            get { return _btnDelete; }
            set
            {
                if (_btnDelete != null)
                    _btnDelete.Click -= BtnDeleteClick;
                _btnDelete = value;
                if (_btnDelete != null)
                    _btnDelete.Click += BtnDeleteClick;
            }
        }

        internal virtual PictureBox picBox
        {
            get { return _picBox; }
            set
            {
                if (_picBox != null)
                    _picBox.Click -= PicBoxClick;
                _picBox = value;
                if (_picBox != null)
                    _picBox.Click += PicBoxClick;
            }
        }

        internal virtual TextBox txtFile
        {
            // TextChanged hides the preview parts at once, and leaving edit mode runs
            // InitializeNewFile to rebuild them for the new path.
            get { return _txtFile; }
            set
            {
                if (_txtFile != null)
                {
                    _txtFile.TextChanged -= TxtFileTextChanged;
                    _txtFile.AfterExitEditMode -= TxtFileLostFocus;
                }
                _txtFile = value;
                if (_txtFile != null)
                {
                    _txtFile.TextChanged += TxtFileTextChanged;
                    _txtFile.AfterExitEditMode += TxtFileLostFocus;
                }
            }
        }

        internal virtual LinkLabel lblExecute
        {
            get { return _lblExecute; }
            set
            {
                if (_lblExecute != null)
                    _lblExecute.LinkClicked -= LblExecuteLinkClicked;
                _lblExecute = value;
                if (_lblExecute != null)
                    _lblExecute.LinkClicked += LblExecuteLinkClicked;
            }
        }

        internal virtual PictureBox picIcon
        {
            get { return _picIcon; }
            set
            {
                if (_picIcon != null)
                    _picIcon.Click -= PicIconClick;
                _picIcon = value;
                if (_picIcon != null)
                    _picIcon.Click += PicIconClick;
            }
        }

        /// <summary>
        /// The ControlAdded handler is attached when the designer assigns this panel, before any
        /// child is added. That is why txtFile ends up in EditableControls.
        /// </summary>
        internal virtual Panel pnlMain
        {
            get { return _pnlMain; }
            set
            {
                if (_pnlMain != null)
                    _pnlMain.ControlAdded -= PnlMainControlAdded;
                _pnlMain = value;
                if (_pnlMain != null)
                    _pnlMain.ControlAdded += PnlMainControlAdded;
            }
        }

        public virtual RadioButton RbtFolder
        {
            get { return _rbtFolder; }
            set
            {
                // Every radio button's CheckedChanged leads to
                // RadiobuttonSettingsAndInitializations once that button becomes checked.
                if (_rbtFolder != null)
                    _rbtFolder.CheckedChanged -= RadioButtonFolderChanged;
                _rbtFolder = value;
                if (_rbtFolder != null)
                    _rbtFolder.CheckedChanged += RadioButtonFolderChanged;
            }
        }

        public virtual RadioButton RbtFile
        {
            get { return _rbtFile; }
            set
            {
                if (_rbtFile != null)
                    _rbtFile.CheckedChanged -= RadioButtonFileChanged;
                _rbtFile = value;
                if (_rbtFile != null)
                    _rbtFile.CheckedChanged += RadioButtonFileChanged;
            }
        }

        /// <summary>
        /// Plain properties; the browse dialogs need no event wiring.
        /// </summary>
        public virtual FolderBrowserDialog FolderBrowserDlg
        {
            get { return _folderBrowserDlg; }
            set { _folderBrowserDlg = value; }
        }

        public virtual OpenFileDialog OpenFileDialog1
        {
            get { return _openFileDialog1; }
            set { _openFileDialog1 = value; }
        }

        public virtual RadioButton RbtLink
        {
            get { return _rbtLink; }
            set
            {
                if (_rbtLink != null)
                    _rbtLink.CheckedChanged -= RadioButtonLinkChanged;
                _rbtLink = value;
                if (_rbtLink != null)
                    _rbtLink.CheckedChanged += RadioButtonLinkChanged;
            }
        }

        public virtual CynoDor.Win.Controls.PictureButton BtnBrowse
        {
            get { return _btnBrowse; }
            set
            {
                if (_btnBrowse != null)
                    _btnBrowse.Click -= BtnBrowseClick;
                _btnBrowse = value;
                if (_btnBrowse != null)
                    _btnBrowse.Click += BtnBrowseClick;
            }
        }

        public virtual Panel PnlPreview
        {
            get { return _pnlPreview; }
            set
            {
                // Resizing the preview panel repositions the launch label and may rescale the
                // image.
                if (_pnlPreview != null)
                    _pnlPreview.Resize -= PnlPreviewResize;
                _pnlPreview = value;
                if (_pnlPreview != null)
                    _pnlPreview.Resize += PnlPreviewResize;
            }
        }

        /// <summary>
        /// The debugger steps over the designer code.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(DocumentDLG));
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            this.lblFile = new Label();
            this.pnlScroll = new Panel();
            this.PnlPreview = new Panel();
            this.picBox = new PictureBox();
            this.pnlMain = new Panel();
            this.BtnBrowse = new CynoDor.Win.Controls.PictureButton(this.components);
            this.lblExecute = new LinkLabel();
            this.picIcon = new PictureBox();
            this.RbtFolder = new RadioButton();
            this.RbtLink = new RadioButton();
            this.RbtFile = new RadioButton();
            this.txtFile = new TextBox(this.components);
            this.pnlButtons = new Panel();
            this.pnlClose = new Panel();
            this.btnHelp = new CynoDor.Win.Controls.HelpButton(this.components);
            this.btnClose = new CynoDor.Win.Controls.Button(this.components);
            this.pnlDelete = new Panel();
            this.btnDelete = new CynoDor.Win.Controls.Button(this.components);
            this.pnlOK = new Panel();
            this.btnOK = new CynoDor.Win.Controls.Button(this.components);
            this.ToolTips = new ToolTip(this.components);
            this.FolderBrowserDlg = new FolderBrowserDialog();
            this.OpenFileDialog1 = new OpenFileDialog();
            this.pnlScroll.SuspendLayout();
            this.PnlPreview.SuspendLayout();
            ((ISupportInitialize)this.picBox).BeginInit();
            this.pnlMain.SuspendLayout();
            ((ISupportInitialize)this.picIcon).BeginInit();
            ((ISupportInitialize)this.txtFile).BeginInit();
            this.pnlButtons.SuspendLayout();
            this.pnlClose.SuspendLayout();
            this.pnlDelete.SuspendLayout();
            this.pnlOK.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblFile
            // 
            resources.ApplyResources(this.lblFile, "lblFile");
            this.lblFile.Name = "lblFile";
            // 
            // pnlScroll
            // 
            resources.ApplyResources(this.pnlScroll, "pnlScroll");
            this.pnlScroll.Controls.Add(this.PnlPreview);
            this.pnlScroll.Controls.Add(this.pnlMain);
            this.pnlScroll.Name = "pnlScroll";
            // 
            // PnlPreview
            // 
            this.PnlPreview.Controls.Add(this.picBox);
            resources.ApplyResources(this.PnlPreview, "PnlPreview");
            this.PnlPreview.Name = "PnlPreview";
            // 
            // picBox
            // 
            resources.ApplyResources(this.picBox, "picBox");
            this.picBox.Cursor = Cursors.Hand;
            this.picBox.Name = "picBox";
            this.picBox.TabStop = false;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.BtnBrowse);
            this.pnlMain.Controls.Add(this.lblExecute);
            this.pnlMain.Controls.Add(this.picIcon);
            this.pnlMain.Controls.Add(this.RbtFolder);
            this.pnlMain.Controls.Add(this.RbtLink);
            this.pnlMain.Controls.Add(this.RbtFile);
            this.pnlMain.Controls.Add(this.txtFile);
            this.pnlMain.Controls.Add(this.lblFile);
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Name = "pnlMain";
            // 
            // BtnBrowse
            // 
            resources.ApplyResources(this.BtnBrowse, "BtnBrowse");
            appearance2.Image = resources.GetObject("Appearance2.Image");
            this.BtnBrowse.Appearance = appearance2;
            this.BtnBrowse.ImageTransparentColor = Color.White;
            this.BtnBrowse.Name = "BtnBrowse";
            this.BtnBrowse.Padding = new Size(1, 0);
            this.BtnBrowse.ShowFocusRect = false;
            this.BtnBrowse.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // lblExecute
            // 
            resources.ApplyResources(this.lblExecute, "lblExecute");
            this.lblExecute.Name = "lblExecute";
            this.lblExecute.TabStop = true;
            // 
            // picIcon
            // 
            this.picIcon.BackColor = SystemColors.Control;
            this.picIcon.Cursor = Cursors.Hand;
            resources.ApplyResources(this.picIcon, "picIcon");
            this.picIcon.Name = "picIcon";
            this.picIcon.TabStop = false;
            // 
            // RbtFolder
            // 
            resources.ApplyResources(this.RbtFolder, "RbtFolder");
            this.RbtFolder.Name = "RbtFolder";
            this.RbtFolder.UseVisualStyleBackColor = true;
            // 
            // RbtLink
            // 
            resources.ApplyResources(this.RbtLink, "RbtLink");
            this.RbtLink.Name = "RbtLink";
            this.RbtLink.UseVisualStyleBackColor = true;
            // 
            // RbtFile
            // 
            resources.ApplyResources(this.RbtFile, "RbtFile");
            this.RbtFile.Checked = true;
            this.RbtFile.Name = "RbtFile";
            this.RbtFile.TabStop = true;
            this.RbtFile.UseVisualStyleBackColor = true;
            // 
            // txtFile
            // 
            resources.ApplyResources(this.txtFile, "txtFile");
            resources.ApplyResources(appearance1, "Appearance1");
            this.txtFile.Appearance = appearance1;
            this.txtFile.Name = "txtFile";
            this.txtFile.TextAlign = HorizontalAlignment.Left;
            // 
            // pnlButtons
            // 
            this.pnlButtons.Controls.Add(this.pnlClose);
            this.pnlButtons.Controls.Add(this.pnlDelete);
            this.pnlButtons.Controls.Add(this.pnlOK);
            resources.ApplyResources(this.pnlButtons, "pnlButtons");
            this.pnlButtons.Name = "pnlButtons";
            // 
            // pnlClose
            // 
            this.pnlClose.Controls.Add(this.btnHelp);
            this.pnlClose.Controls.Add(this.btnClose);
            resources.ApplyResources(this.pnlClose, "pnlClose");
            this.pnlClose.Name = "pnlClose";
            // 
            // btnHelp
            // 
            resources.ApplyResources(this.btnHelp, "btnHelp");
            appearance3.Image = resources.GetObject("Appearance3.Image");
            this.btnHelp.Appearance = appearance3;
            this.btnHelp.HelpDirectory = "C:\\Users\\jdoe\\AppData\\Local\\Microsoft\\VisualStudio\\12.0\\ProjectAssemblies\\ythrslvh01\\Help";
            this.btnHelp.HelpFileName = "CynoDor_Modul";
            this.btnHelp.ImageTransparentColor = Color.White;
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Padding = new Size(1, 0);
            this.btnHelp.ShowFocusRect = false;
            this.btnHelp.TopicID = 99002;
            this.btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            this.btnHelp.Version = 0;
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.ShowFocusRect = false;
            this.btnClose.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // pnlDelete
            // 
            this.pnlDelete.Controls.Add(this.btnDelete);
            resources.ApplyResources(this.pnlDelete, "pnlDelete");
            this.pnlDelete.Name = "pnlDelete";
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.ShowFocusRect = false;
            this.btnDelete.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // pnlOK
            // 
            this.pnlOK.Controls.Add(this.btnOK);
            resources.ApplyResources(this.pnlOK, "pnlOK");
            this.pnlOK.Name = "pnlOK";
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Name = "btnOK";
            this.btnOK.ShowFocusRect = false;
            this.btnOK.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // OpenFileDialog1
            // 
            resources.ApplyResources(this.OpenFileDialog1, "OpenFileDialog1");
            // 
            // DocumentDLG
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlScroll);
            this.Controls.Add(this.pnlButtons);
            this.Name = "DocumentDLG";
            this.pnlScroll.ResumeLayout(false);
            this.PnlPreview.ResumeLayout(false);
            ((ISupportInitialize)this.picBox).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((ISupportInitialize)this.picIcon).EndInit();
            ((ISupportInitialize)this.txtFile).EndInit();
            this.pnlButtons.ResumeLayout(false);
            this.pnlClose.ResumeLayout(false);
            this.pnlDelete.ResumeLayout(false);
            this.pnlOK.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        //**********************
        //*** Event Methods  ***
        //**********************
        protected override void OnHandleCreated(EventArgs e)
        {
            // Runs the base first so the handle exists for CreateGraphics. InitializeMainPanel
            // creates the Graphics itself if it is still null.
            base.OnHandleCreated(e);
            if (!DesignMode)
            {
                _graphics = CreateGraphics();
            }
        }

        protected virtual void DocumentDLGLoad(object sender, EventArgs e)
        {
            // Controls are built before centring, because InitializeMainPanel grows MinimumSize
            // and the form height.
            InitializeControls();
            CenterToScreen();
        }

        /// <summary>
        /// Exposes the table behind the edited view.
        /// </summary>
        internal System.Data.DataTable Data2 { get { return _docData.DTTableView.Table; } }

        /// <summary>
        /// DialogResult is also OK after a delete, so callers must check this before treating OK as
        /// a save.
        /// </summary>
        public bool DeleteItem
        {
            get { return _deleteItem; }
        }
        
        /// <summary>
        /// Filled by PnlMainControlAdded: txtFile plus every generated or custom editor. EditRow
        /// searches it by Tag.
        /// </summary>
        public List<Control> EditableControls
        {
            get { return _editableControls; }
        }

        //for the HelpButton
        public string HelpDirectory
        {
            // Pass-through to the help button, letting the host set the help location.
            get { return btnHelp.HelpDirectory; }
            set { btnHelp.HelpDirectory = value; }
        }

        public int HelpVersion
        {
            get { return btnHelp.Version; }
            set { btnHelp.Version = value; }
        }

        //***********************
        //*** Initialization ***
        //***********************
        private void InitializeControls()
        {
            // Both the form and the button panel recompute the scroll panel's height on resize.
            this.Resize += PnlMain2Resize;
            pnlButtons.Resize += PnlMain2Resize;
            // Captured before InitializeMainPanel enlarges MinimumSize.
            _size = Size;
            // Replaced by the caption a few lines below.
            Text = " " + _docData.Title;
            // The non-short-circuit | evaluates both sides, so DTTableView must already be set.
            // Validation is hooked only when the dialog is editable.
            if (!_docData.AllowEdits | !_docData.DTTableView.AllowEdit)
            {
                _readOnly = true;
            }
            else
            {
                txtFile.Validating += TextBoxValidating;
            }
            _defaultIcon = Resources.Resources.CynoDor_ico;

            // For "Files (3)" the "(" is at 6, so the title is "Files " with its trailing space. A
            // caption that starts with "(" is kept whole, because the position must be above 0.
            int bracketPos = _docData.Caption.IndexOf("(");
            if (bracketPos > 0)
            {
                Text = _docData.Caption.Remove(bracketPos);
            }
            else
            {
                Text = _docData.Caption;
            }

            // Checked after the title is set but before any layout, so a narrow table fails before
            // editors are built.
            if (_docData.DTTableView.Table.Columns.Count < 3)
            {
                throw new InvalidOperationException(Resources.Resources.ERR_0072);
            }

            // Adds the labels and editors. Each editor is collected into EditableControls as it is
            // added.
            InitializeMainPanel();
            // The column-1 name in Tag lets EditRow's GetControl find txtFile for the path column.
            txtFile.Tag = _docData.DTTableView.Table.Columns[1].ColumnName;

            if (_readOnly)
            {
                txtFile.ReadOnly = true;
                BtnBrowse.Enabled = false;
                pnlOK.Visible = false;
                pnlDelete.Visible = false;
                RbtFile.Enabled = false;
                RbtFolder.Enabled = false;
                RbtLink.Enabled = false;
            }

            // Setting the text raises TextChanged, which resets the icon and hides the preview
            // parts until InitializeNewFile runs below.
            if (_docData.IsNew)
            {
                pnlDelete.Visible = false;
                txtFile.Text = "";
            }
            else
            {
                txtFile.Text = _docData.DTTableView[_docData.Index][1].ToString();
            }

            if (!_docData.AllowDelete | !_docData.DTTableView.AllowDelete)
            {
                pnlDelete.Visible = false;
            }

            // Typ is reset first. An empty path forces File with the default icon; otherwise
            // GetFileType replaces the whole _doc for the absolute path.
            _doc.Typ = InOut.FileTypeProps.Type.Unknown;
            string fileName = txtFile.Text;
            if (StringExtensions.IsEmpty(fileName))
            {
                RbtFile.Checked = true;
                _doc.Typ = InOut.FileTypeProps.Type.File;
                Icon = _defaultIcon;
            }
            else
            {
                fileName = GetAbsolutePath(fileName);
                _doc = InOut.GetFileType(fileName);
                // Checking a different radio button raises CheckedChanged, which re-derives Typ
                // from the button and sets the label text and path-box width. InitializeNewFile
                // does not run yet because _isInitialized is still false. RbtFile starts checked
                // from the designer, so the Unknown and File cases raise no event and Typ stays as
                // InOut returned it.
                switch (_doc.Typ)
                {
                    case InOut.FileTypeProps.Type.Unknown:
                        RbtFile.Checked = true;
                        break;
                    case InOut.FileTypeProps.Type.File:
                        RbtFile.Checked = true;
                        break;
                    case InOut.FileTypeProps.Type.Directory:
                        RbtFolder.Checked = true;
                        break;
                    case InOut.FileTypeProps.Type.Link:
                        RbtLink.Checked = true;
                        break;
                }
            }

            // Set before InitializeNewFile so that later radio changes refresh the preview
            // themselves.
            _isInitialized = true;
            // fileName is empty or already absolute here. An empty path hides the launch label and
            // icon instead of building them.
            if (!string.IsNullOrEmpty(fileName))
            {
                InitializeNewFile();
                return;
            }
            lblExecute.Visible = false;
            picIcon.Visible = false;
        }

        private void InitializeMainPanel()
        {
            // Finds the widest label text so that lblFile and every generated label share one
            // width.
            int textWidth = 0;
            int maxTextWidth = 0;
            int tabCounter = 0;
            string[] fileLabels = new string[3];

            if (_graphics == null)
            {
                _graphics = CreateGraphics();
            }

            DataTable table = _docData.DTTableView.Table;
            // Editors cover columns up to the second-to-last. With 5 columns, indexes 1 to 3 are
            // measured and 2 to 3 get editors; column 0 and the last column are never shown.
            int lastColumn = table.Columns.Count - 2;
            // The first primary-key column always joins the protected columns, so the key is never
            // offered for editing.
            if (table.PrimaryKey != null && table.PrimaryKey.Length > 0)
            {
                string keyColumn = table.PrimaryKey[0].ColumnName;
                if (!_protectedColumns.Contains(keyColumn))
                {
                    _protectedColumns.Add(keyColumn);
                }
            }

            // The three texts lblFile can show (file, folder, link, as chosen in SetDocumentTyp)
            // are all measured, so switching types never clips the label.
            fileLabels[0] = Resources.Resources.DLG_0279;
            fileLabels[1] = Resources.Resources.DLG_0278;
            fileLabels[2] = Resources.Resources.DLG_0336;

            // Column 1 is measured by the file labels rather than by its own name. The column
            // named by _gisKeyColName is still measured here, though it gets no editor below.
            for (int i = 1; i <= lastColumn; i++)
            {
                if (_protectedColumns.Contains(table.Columns[i].ColumnName))
                    continue;

                if (i == 1)
                {
                    foreach (string label in fileLabels)
                    {
                        // MeasureString returns a float width, which is rounded to whole pixels.
                        int width = (int)Math.Round((double)_graphics.MeasureString(label, lblFile.Font).Width);
                        if (width > textWidth)
                        {
                            textWidth = width;
                        }
                    }
                }
                else
                {
                    textWidth = (int)Math.Round((double)_graphics.MeasureString(table.Columns[i].ColumnName, lblFile.Font).Width);
                }

                if (textWidth > maxTextWidth)
                {
                    maxTextWidth = textWidth;
                }
            }
            // Adds a 6-pixel gap between label and editor.
            maxTextWidth += 6;

            int longestRadiobutton = RbtFile.Width;
            if (RbtFolder.Width > longestRadiobutton)
            {
                longestRadiobutton = RbtFolder.Width;
            }
            if (RbtLink.Width > longestRadiobutton)
            {
                longestRadiobutton = RbtLink.Width;
            }
            _longestRadiobutton = longestRadiobutton;

            // Rows are 24 pixels apart; with fileRow 2 the path box sits at Top 24 * 3 = 72.
            int fileRow = 2;
            int yShift = 24;
            // With 6 columns and 1 protected column, 3 rows are added, so the minimum height and
            // pnlMain each grow by 72.
            int additionalRows = table.Columns.Count - 2 - _protectedColumns.Count;

            Size minSize = MinimumSize;
            minSize.Height += additionalRows * yShift;
            MinimumSize = minSize;
            Size maxSize = minSize;
            // The dialog may grow 2000 pixels taller than its minimum, but never wider.
            maxSize.Height = minSize.Height + 2000;
            MaximumSize = maxSize;
            pnlMain.Height += additionalRows * yShift;

            lblFile.Width = maxTextWidth;
            txtFile.Left = lblFile.Right;
            txtFile.Top = yShift * (fileRow + 1);
            // The editor area runs from the label's right edge to 30 pixels short of the panel's
            // edge. The browse button takes its right end and the path box the rest.
            int editWidth = pnlMain.Width - lblFile.Right - 30;
            txtFile.Width = editWidth - BtnBrowse.Width;
            lblFile.Top = txtFile.Top;
            BtnBrowse.Left = lblFile.Right + editWidth - BtnBrowse.Width;
            BtnBrowse.Top = txtFile.Top - 1;
            RbtFile.Left = lblFile.Right;
            RbtFolder.Left = lblFile.Right;
            RbtLink.Left = lblFile.Right;

            // Editor rows start at pos 2, which is Top 24 * 4 = 96, one row below the path box.
            // Skipped columns do not advance pos, so no gaps appear.
            int pos = 2;
            for (int i = 2; i <= lastColumn; i++)
            {
                DataColumn column = table.Columns[i];
                // The non-short-circuit & tests both conditions; the GIS key name compares without
                // regard to case.
                if (column.ColumnName.ToLower() != _gisKeyColName.ToLower() & !_protectedColumns.Contains(column.ColumnName))
                {
                    // Each shown column gets a caption label at x 8, as wide as lblFile and
                    // aligned with its editor row.
                    Label label = new Label();
                    label.Name = "Label" + i;
                    label.Top = yShift * (pos + 2);
                    label.Left = 8;
                    label.Width = lblFile.Width;
                    label.Text = column.Caption;
                    label.TabStop = false;
                    label.TextAlign = ContentAlignment.MiddleLeft;
                    label.Height = 20;
                    pnlMain.Controls.Add(label);
                    label.BringToFront();

                    Control ctl = null;
                    // Subclasses may supply an editor here. If ctl stays null, an editor is picked
                    // from the column's data type.
                    AddCustomControl(ref ctl, column);
                    if (ctl == null)
                    {
                        // Boolean columns get a check box, DateTime columns get a date picker, and
                        // every other type gets a text box.
                        switch (column.DataType.FullName)
                        {
                            case "System.Boolean":
                                AddCheckBox(i, tabCounter, yShift, pos);
                                break;
                            case "System.DateTime":
                                AddDateTimePicker(i, tabCounter, yShift, pos);
                                break;
                            default:
                                AddTextBox(i, tabCounter, yShift, pos);
                                break;
                        }
                    }
                    else
                    {
                        // The Tag and the "CustomControl" name must be set before Controls.Add,
                        // because PnlMainControlAdded recognises custom controls by that name
                        // prefix.
                        ctl.Tag = column.ColumnName;
                        ctl.Name = "CustomControl" + i;
                        ctl.Top = yShift * (pos + 2);
                        ctl.Left = txtFile.Left;
                        ctl.Width = pnlMain.Width - lblFile.Right - 30;
                        ctl.Anchor = txtFile.Anchor;
                        pnlMain.Controls.Add(ctl);
                        tabCounter++;
                        // Custom editors are tabbed after the browse button in the order they are
                        // added.
                        ctl.TabIndex = BtnBrowse.TabIndex + tabCounter;
                        DataRowView row = _docData.DTTableView[_docData.Index];
                        // DBNull is shown as empty text; EditRow later writes the control's Text
                        // back.
                        if (row[i] == DBNull.Value)
                        {
                            ctl.Text = "";
                        }
                        else
                        {
                            ctl.Text = row[i].ToString();
                        }
                        ctl.BringToFront();
                    }
                    pos++;
                }
            }
        }

        /// <summary>
        /// Hook for subclasses; the base version leaves ctl null. An assigned control is
        /// positioned, named, filled from the row, and written back by EditRow through its Text
        /// unless it is one of the known control types.
        /// </summary>
        protected virtual void AddCustomControl(ref Control ctl, DataColumn col)
        {
        }

        /// <summary>
        /// i is the column index, ii the tab offset, and pos the layout row.
        /// </summary>
        private void AddCheckBox(int i, int ii, int yShift, int pos)
        {
            CheckBox checkBox = new CheckBox();
            checkBox.Tag = _docData.DTTableView.Table.Columns[i].ColumnName;
            checkBox.Name = "CheckBox" + i;
            checkBox.Top = yShift * (pos + 2);
            checkBox.Left = txtFile.Left;
            checkBox.Width = 20;
            checkBox.Height = 20;
            checkBox.TextAlign = ContentAlignment.MiddleCenter;
            checkBox.Text = "";
            // When read-only the box is disabled and no Validating handler is attached.
            checkBox.Enabled = !_readOnly;
            if (!_readOnly)
            {
                checkBox.Validating += CheckBoxValidating;
            }
            pnlMain.Controls.Add(checkBox);
            checkBox.TabStop = true;
            ii++;
            checkBox.TabIndex = BtnBrowse.TabIndex + ii;
            // The short-circuit && skips conversion for DBNull, which shows as unchecked. Other
            // values go through Visual Basic's ToBoolean conversion rather than a plain cast.
            checkBox.Checked = _docData.DTTableView[_docData.Index][i] != DBNull.Value && Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(_docData.DTTableView[_docData.Index][i]);
            checkBox.BringToFront();
        }

        private void AddDateTimePicker(int i, int ii, int yShift, int pos)
        {
            DateTimePicker picker = new DateTimePicker();
            picker.Tag = _docData.DTTableView.Table.Columns[i].ColumnName;
            picker.Name = "DateTimePicker" + i;
            picker.Top = yShift * (pos + 2);
            picker.Left = txtFile.Left;
            picker.Width = pnlMain.Width - lblFile.Right - 30;
            picker.Anchor = txtFile.Anchor;
            // An editable picker shows spin buttons instead of the drop-down calendar.
            picker.ShowUpDown = !_readOnly;
            if (!_readOnly)
            {
                picker.Validating += TextBoxValidating;
            }
            pnlMain.Controls.Add(picker);
            ii++;
            picker.TabIndex = BtnBrowse.TabIndex + ii;
            DataRowView row = _docData.DTTableView[_docData.Index];
            if (row[i] == DBNull.Value)
            {
                picker.Text = "";
                // The picker shows today's date here; the empty box keeps the field empty on OK.
                picker.ShowCheckBox = true;
                picker.Checked = false;
            }
            else
            {
                // The stored value is shown through its string form, which the picker parses.
                picker.Text = row[i].ToString();
            }
            picker.BringToFront();
        }

        private void AddTextBox(int i, int ii, int yShift, int pos)
        {
            TextBox textBox = new TextBox();
            textBox.Tag = _docData.DTTableView.Table.Columns[i].ColumnName;
            textBox.Name = "TextBox" + i;
            textBox.Top = yShift * (pos + 2);
            textBox.Left = txtFile.Left;
            textBox.Width = pnlMain.Width - lblFile.Right - 30;
            textBox.Anchor = txtFile.Anchor;
            // Read-only text boxes still exist and show the value but cannot be edited.
            textBox.ReadOnly = _readOnly;
            // Only string columns carry a length limit from the DataColumn.
            if (_docData.DTTableView.Table.Columns[i].DataType.FullName == "System.String")
            {
                textBox.MaxLength = _docData.DTTableView.Table.Columns[i].MaxLength;
            }
            if (!_readOnly)
            {
                textBox.Validating += TextBoxValidating;
            }
            pnlMain.Controls.Add(textBox);
            ii++;
            textBox.TabIndex = BtnBrowse.TabIndex + ii;
            DataRowView row = _docData.DTTableView[_docData.Index];
            if (row[i] == DBNull.Value)
            {
                textBox.Text = "";
            }
            else
            {
                textBox.Text = row[i].ToString();
            }
            textBox.BringToFront();
        }

        /// <summary>
        /// Rebuilds everything derived from the path: the absolute path in _doc.FullName, the
        /// preview, the launch label and icon, the window icon and the tooltips. _doc.Typ is kept
        /// as set by load or by the radio buttons. It runs at load, after the path box leaves edit
        /// mode, after browsing and after a radio change.
        /// </summary>
        private void InitializeNewFile()
        {
            if (!string.IsNullOrEmpty(txtFile.Text))
            {
                _doc.FullName = GetAbsolutePath(txtFile.Text);
            }
            else
            {
                _doc.FullName = "";
            }

            if (lblExecute != null)
            {
                lblExecute.Visible = false;
            }
            // The preview is cleared before loading so an image from the previous path never stays
            // visible.
            if (picBox != null)
            {
                picBox.Visible = false;
                picBox.Image = null;
            }

            // Only files are tried as pictures; folders and links never get a preview.
            if (_doc.Typ == InOut.FileTypeProps.Type.File)
            {
                TryToLoadPicture(_doc);
            }
            TryToCreateExecuteLabel(_doc);
            SetDialogIcon();
            SetToolTip();

            // Unknown entries hide the link label and icon.
            if (_doc.Typ == InOut.FileTypeProps.Type.Unknown)
            {
                lblExecute.Visible = false;
                picIcon.Visible = false;
            }
        }

        private void SetToolTip()
        {
            // Tooltips change only when Typ agrees with the checked radio button; otherwise the
            // earlier tooltips stay. The format inserts a line break and the full path into the
            // resource text.
            if (_doc.Typ == InOut.FileTypeProps.Type.File & RbtFile.Checked)
            {
                if (lblExecute != null)
                {
                    ToolTips.SetToolTip(lblExecute, Resources.Resources.DLG_0243a);
                }
                ToolTips.SetToolTip(txtFile, string.Format(Resources.Resources.DLG_0241, Environment.NewLine + _doc.FullName));
                if (picBox != null)
                {
                    ToolTips.SetToolTip(picBox, Resources.Resources.DLG_0242a);
                }
                if (picIcon != null)
                {
                    ToolTips.SetToolTip(picIcon, Resources.Resources.DLG_0243a);
                }
            }
            else if (_doc.Typ == InOut.FileTypeProps.Type.Directory & RbtFolder.Checked)
            {
                if (lblExecute != null)
                {
                    ToolTips.SetToolTip(lblExecute, Resources.Resources.DLG_0334a);
                }
                ToolTips.SetToolTip(txtFile, string.Format(Resources.Resources.DLG_0329, Environment.NewLine + _doc.FullName));
                if (picIcon != null)
                {
                    ToolTips.SetToolTip(picIcon, Resources.Resources.DLG_0334a);
                }
            }
            else if (_doc.Typ == InOut.FileTypeProps.Type.Link & RbtLink.Checked)
            {
                if (lblExecute != null)
                {
                    ToolTips.SetToolTip(lblExecute, Resources.Resources.DLG_0335a);
                }
                ToolTips.SetToolTip(txtFile, string.Format(Resources.Resources.DLG_0330, Environment.NewLine + _doc.FullName));
                if (picIcon != null)
                {
                    ToolTips.SetToolTip(picIcon, Resources.Resources.DLG_0335a);
                }
            }
        }

        private void SetDialogIcon()
        {
            // Chooses the window icon by type and by whether the target exists. A missing file or
            // folder gets ImageHelper's icon for the name "icon.notfound".
            Icon icon = null;
            if (StringExtensions.IsNotEmpty(txtFile.Text))
            {
                if (_doc.Typ == InOut.FileTypeProps.Type.File)
                {
                    if (File.Exists(_doc.FullName))
                    {
                        icon = ImageHelper.GetFileIcon(_doc.FullName);
                    }
                    else
                    {
                        icon = ImageHelper.GetFileIcon("icon.notfound");
                    }
                }
                else if (_doc.Typ == InOut.FileTypeProps.Type.Directory)
                {
                    if (Directory.Exists(_doc.FullName))
                    {
                        icon = ImageHelper.GetDirectoryIcon();
                    }
                    else
                    {
                        icon = ImageHelper.GetFileIcon("icon.notfound");
                    }
                }
                else if (_doc.Typ == InOut.FileTypeProps.Type.Link && RegExp.IsHyperLink(_doc.FullName))
                {
                    icon = ImageHelper.GetHyperlinkIcon();
                }
            }
            if (icon == null)
            {
                icon = _defaultIcon;
            }
            Icon = icon;
        }

        private void PnlPreviewResize(object sender, EventArgs e)
        {
            try
            {
                // The launch label is repositioned on every resize. The image is rescaled only
                // when the last size check allowed it.
                CheckLblExecuteWidth();
                if (_resizeImageAllowed)
                {
                    SetBoxSize();
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void PicBoxClick(object sender, EventArgs e)
        {
            try
            {
                // Clicking the preview opens the file the same way as the file launch link.
                ExecuteNewThread();
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void ExecuteNewThread()
        {
            // Runs LaunchFile on a separate single-threaded-apartment thread. Join then blocks the
            // UI thread until the launch handler returns, so the dialog does not respond in the
            // meantime.
            Thread thread = new Thread(LaunchFile);
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Application.DoEvents();
            thread.Join();
        }

        private void LaunchFile()
        {
            // The host handler runs first. If it does not set handled, the path is passed to
            // Process.Start, and errors from that call are ignored; errors from the handler are
            // shown.
            bool handled = false;
            try
            {
                if (_tabFileHandler != null)
                {
                    _tabFileHandler(_doc.FullName, ref handled);
                }
                if (!handled)
                {
                    try
                    {
                        Process.Start(_doc.FullName);
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void TxtFileTextChanged(object sender, EventArgs e)
        {
            try
            {
                // Any edit resets the icon and hides the launch label, icon and preview so none of
                // them describe the old path.
                Icon = _defaultIcon;
                if (lblExecute != null)
                {
                    lblExecute.Visible = false;
                }
                if (picIcon != null)
                {
                    picIcon.Visible = false;
                }
                if (picBox != null)
                {
                    picBox.Visible = false;
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void TxtFileLostFocus(object sender, EventArgs e)
        {
            try
            {
                // Runs when the path box leaves edit mode, rebuilding the preview for the typed
                // path.
                InitializeNewFile();
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void LblExecuteLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            try
            {
                StartThread();
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void PicIconClick(object sender, EventArgs e)
        {
            try
            {
                StartThread();
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void StartThread()
        {
            // Files go through ExecuteNewThread, so the host handler gets its chance. Folders and
            // links are passed to Process.Start directly on the UI thread. Unknown does nothing.
            switch (_doc.Typ)
            {
                case InOut.FileTypeProps.Type.File:
                    ExecuteNewThread();
                    break;
                case InOut.FileTypeProps.Type.Directory:
                case InOut.FileTypeProps.Type.Link:
                    Process.Start(_doc.FullName);
                    break;
            }
        }

        private void TextBoxValidating(object sender, CancelEventArgs e)
        {
            try
            {
                // Date pickers share this handler; for them the cast yields null and no event is
                // raised.
                TextBox textBox = sender as TextBox;
                if (textBox == null)
                {
                    return;
                }
                // The delegate is copied to a local before the null test, so an unsubscribe
                // between test and call cannot cause a null call.
                ValidateTextBoxEventHandler handler = ValidateTextBox;
                if (handler != null)
                {
                    handler(ref textBox, e, ref _docData.DTTableView, textBox.Tag.ToString());
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void CheckBoxValidating(object sender, CancelEventArgs e)
        {
            try
            {
                // A direct cast; only generated check boxes attach this handler.
                CheckBox checkBox = (CheckBox)sender;
                ValidateCheckBoxEventHandler handler = ValidateCheckBox;
                if (handler != null)
                {
                    handler(ref checkBox, e, ref _docData.DTTableView, checkBox.Tag.ToString());
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void PnlMain2Resize(object sender, EventArgs e)
        {
            // The scroll panel fills the form height minus the button panel and 45 pixels. A
            // 400-pixel form with a 40-pixel button panel gives 315.
            pnlScroll.Height = Size.Height - pnlButtons.Height - 45;
        }

        private void RadioButtonFileChanged(object sender, EventArgs e)
        {
            try
            {
                // CheckedChanged fires on both the button losing the check and the one gaining it.
                // Acting only when checked keeps the refresh to one run per switch.
                if (RbtFile.Checked)
                {
                    RadiobuttonSettingsAndInitializations();
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void RadioButtonLinkChanged(object sender, EventArgs e)
        {
            try
            {
                if (RbtLink.Checked)
                {
                    // A link has nothing to browse, so the button is hidden; it returns when
                    // another type is chosen.
                    BtnBrowse.Visible = false;
                    RadiobuttonSettingsAndInitializations();
                }
                else
                {
                    BtnBrowse.Visible = true;
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void RadioButtonFolderChanged(object sender, EventArgs e)
        {
            try
            {
                if (RbtFolder.Checked)
                {
                    RadiobuttonSettingsAndInitializations();
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void BtnBrowseClick(object sender, EventArgs e)
        {
            try
            {
                if (RbtFile.Checked)
                {
                    // The start folder is tried as base plus text, then the base alone, then the
                    // folder part of base plus text. With base "C:\Docs" and text "sub\a.pdf",
                    // "C:\Docs\sub\a.pdf" is not a folder, so "C:\Docs" is used if it exists,
                    // otherwise "C:\Docs\sub".
                    string initialDirectory = Path.Combine(_docData.Path, txtFile.Text);
                    if (!Directory.Exists(initialDirectory))
                    {
                        initialDirectory = _docData.Path;
                    }
                    if (!Directory.Exists(initialDirectory))
                    {
                        initialDirectory = Path.GetDirectoryName(Path.Combine(_docData.Path, txtFile.Text));
                    }
                    OpenFileDialog1.InitialDirectory = initialDirectory;
                    OpenFileDialog1.Title = _docData.Title + " - " + Resources.Resources.DLG_0327;
                    OpenFileDialog1.FileName = Path.GetFileName(txtFile.Text);
                    if (OpenFileDialog1.ShowDialog() != DialogResult.OK)
                    {
                        return;
                    }
                    // The box gets a path relative to the base where possible, while _doc.FullName
                    // keeps the full path. The reset flag makes the new file go through the size
                    // check again.
                    txtFile.Text = GetRelativePath(OpenFileDialog1.FileName);
                    _doc.FullName = OpenFileDialog1.FileName;
                    _isPictureInitialized = false;
                }
                else if (RbtFolder.Checked)
                {
                    // For folders the fallback stops at the base path.
                    string selectedPath = Path.Combine(_docData.Path, txtFile.Text);
                    if (!Directory.Exists(selectedPath))
                    {
                        selectedPath = _docData.Path;
                    }
                    FolderBrowserDlg.SelectedPath = selectedPath;
                    FolderBrowserDlg.Description = _docData.Title + " - " + Resources.Resources.DLG_0328;
                    if (FolderBrowserDlg.ShowDialog() != DialogResult.OK)
                    {
                        return;
                    }
                    txtFile.Text = GetRelativePath(FolderBrowserDlg.SelectedPath);
                    _doc.FullName = FolderBrowserDlg.SelectedPath;
                }
                // The load-time size is restored before the refresh, so the preview sizing in
                // TryToLoadPicture starts from it rather than from a size enlarged for an earlier
                // picture.
                Size = _size;
                InitializeNewFile();
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void BtnDeleteClick(object sender, EventArgs e)
        {
            try
            {
                // The row is not changed here; the dialog closes with OK and DeleteItem set, and
                // the caller acts on it.
                if (MessageBox.ShowYesNo(Resources.Resources.DLG_0339) == DialogResult.Yes)
                {
                    _deleteItem = true;
                    DialogResult = DialogResult.OK;
                    Close();
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void BtnOKClick(object sender, EventArgs e)
        {
            try
            {
                // If saving throws, resetting DialogResult to None keeps the dialog open after the
                // error is shown.
                EditRow();
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
                DialogResult = DialogResult.None;
            }
        }

        private void RadiobuttonSettingsAndInitializations()
        {
            // Typ and the label text change first, then the path-box width. The refresh runs only
            // after load has finished.
            SetDocumentTyp();
            SetTextBoxLength();
            if (_isInitialized)
            {
                InitializeNewFile();
            }
        }

        private void SetTextBoxLength()
        {
            if (RbtLink.Checked)
            {
                // For links the path box also covers the hidden browse button's space.
                txtFile.Width = BtnBrowse.Right - txtFile.Left;
                return;
            }
            txtFile.Width = BtnBrowse.Left - txtFile.Left;
        }

        private void SetLblExAndPicIconLocation()
        {
            // The icon is centred in the space right of the radio buttons. With txtFile.Left 100,
            // widest radio 80 and BtnBrowse.Right 400, the space is 220; a 32-pixel icon gets Left
            // round(100 + 80 + 110 - 16) = 274. The label is centred 6 pixels below it.
            int freeSpace = BtnBrowse.Right - txtFile.Left - _longestRadiobutton;
            picIcon.Left = (int)Math.Round(txtFile.Left + _longestRadiobutton + freeSpace / 2d - picIcon.Width / 2d);
            picIcon.Top = RbtFile.Top;
            lblExecute.Left = (int)Math.Round(picIcon.Left + picIcon.Width / 2d - lblExecute.Width / 2d);
            lblExecute.Top = picIcon.Top + picIcon.Height + 6;
        }

        private void SetLblExecuteAndPicBoxIconVisibility()
        {
            // The launch label and icon show only when there is no preview image; a picture takes
            // their place.
            if (picBox.Image == null)
            {
                lblExecute.Visible = true;
                picIcon.Visible = true;
                return;
            }
            lblExecute.Visible = false;
            picIcon.Visible = false;
        }

        private void CheckLblExecuteWidth()
        {
            // The label starts hidden. With a non-empty path, visibility is then decided by the
            // preview state and both are repositioned.
            lblExecute.Visible = false;
            if (lblExecute.Right + 1 > BtnBrowse.Right | lblExecute.Left + 1 < txtFile.Left + _longestRadiobutton)
            {
                lblExecute.Visible = false;
            }
            if (!string.IsNullOrEmpty(_doc.FullName))
            {
                SetLblExecuteAndPicBoxIconVisibility();
                SetLblExAndPicIconLocation();
            }
        }

        private string GetAbsolutePath(string strIn)
        {
            // & binds tighter than &&, so all three tests must hold. A path is made relative to
            // the base only if it is not a hyperlink, does not start with "\\" and has no ":\";
            // "sub\a.pdf" with base "C:\Docs" becomes "C:\Docs\sub\a.pdf".
            if (!RegExp.IsHyperLink(strIn) && !strIn.StartsWith("\\\\") & !strIn.Contains(":\\"))
            {
                strIn = Path.Combine(_docData.Path, strIn);
            }
            return strIn;
        }

        private string GetRelativePath(string strIn)
        {
            string basePath = _docData.Path;
            // Case-insensitive prefix match. With base "C:\Docs", "c:\docs\sub\a.pdf" becomes
            // "sub\a.pdf". Paths outside the base, such as "C:\Docs2\a.pdf", stay absolute.
            if (strIn.Length >= basePath.Length && strIn.Substring(0, basePath.Length).ToLower() == basePath.ToLower()
                && (strIn.Length == basePath.Length || basePath.EndsWith("\\") || strIn[basePath.Length] == '\\'))
            {
                // Leading separators are trimmed, so the base itself becomes an empty string.
                return strIn.Substring(basePath.Length).TrimStart('\\');
            }
            return strIn;
        }

        private void TryToCreateExecuteLabel(InOut.FileTypeProps fileProps)
        {
            // The label gets its default text and both parts are hidden before the type-specific
            // image and text are chosen.
            Image image = null;
            string labelText = null;
            try
            {
                if (lblExecute != null)
                {
                    lblExecute.Text = Resources.Resources.DLG_0338;
                    lblExecute.Visible = false;
                }
                if (picIcon != null)
                {
                    picIcon.Visible = false;
                }
                if (StringExtensions.IsNotEmpty(fileProps.FullName))
                {
                    switch (fileProps.Typ)
                    {
                        case InOut.FileTypeProps.Type.File:
                            // Existing files get their large shell image; missing ones get
                            // ImageHelper's image for "image.notfound" and a not-found text.
                            if (File.Exists(fileProps.FullName))
                            {
                                image = ImageHelper.GetFileImage(fileProps.FullName, ImageHelper.ImageSize.Large);
                                labelText = Resources.Resources.DLG_0332a;
                            }
                            else
                            {
                                image = ImageHelper.GetFileImage("image.notfound", ImageHelper.ImageSize.Large);
                                labelText = Resources.Resources.DLG_0419;
                            }
                            break;
                        case InOut.FileTypeProps.Type.Directory:
                            if (Directory.Exists(fileProps.FullName))
                            {
                                image = ImageHelper.GetDirectoryImage(ImageHelper.ImageSize.Large);
                                labelText = Resources.Resources.DLG_0418;
                            }
                            else
                            {
                                image = ImageHelper.GetFileImage("image.notfound", ImageHelper.ImageSize.Large);
                                labelText = Resources.Resources.DLG_0420;
                            }
                            break;
                        // Links always get their text, but an image only when RegExp accepts the
                        // path as a hyperlink. Other links therefore leave both parts hidden.
                        case InOut.FileTypeProps.Type.Link:
                            labelText = Resources.Resources.DLG_0333a;
                            if (RegExp.IsHyperLink(fileProps.FullName))
                            {
                                image = ImageHelper.GetHyperlinkImage(ImageHelper.ImageSize.Large);
                            }
                            break;
                    }
                    // Only when an image was found do the icon and label update, and
                    // CheckLblExecuteWidth then decides their visibility.
                    if (image != null)
                    {
                        if (picIcon != null)
                        {
                            picIcon.Image = image;
                        }
                        if (lblExecute != null)
                        {
                            lblExecute.Text = labelText;
                            CheckLblExecuteWidth();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // These are not null-checked here.
                lblExecute.Visible = false;
                picIcon.Visible = false;
                Fehler.Message.Show(ex);
            }
        }

        private bool TryToLoadPicture(InOut.FileTypeProps fileProps)
        {
            Image image = null;
            string fileName = fileProps.FullName;
            // A missing or empty path returns false before any image work.
            if (!(StringExtensions.IsNotEmpty(fileName) && File.Exists(fileName)))
            {
                return false;
            }

            FileInfo fileInfo = new FileInfo(fileName);
            if (!_isPictureInitialized)
            {
                // Files above 8,000,000 bytes get no preview and no rescaling. The check runs only
                // while no picture has been initialized, so it is repeated only after a browse
                // resets the flag.
                if (fileInfo.Length > 8000000L)
                {
                    _resizeImageAllowed = false;
                    return false;
                }
                _resizeImageAllowed = true;
                _isPictureInitialized = true;
            }

            // Files that are not images fail here silently; picBox then stays hidden, but the
            // method still returns true.
            try
            {
                image = Image.FromFile(fileName);
            }
            catch (Exception)
            {
            }

            if (image != null)
            {
                picBox.Visible = true;
                picBox.Left = txtFile.Left;
                picBox.Image = image;
                SetBoxSize();
                // At minimum height, the form grows by preview width times ratio, capped at 550.
                // With minimum 300, width 300 and ratio 0.75 the height is 525; with ratio 1 it
                // would be 600, so 550 is used. Otherwise the form goes back to the load width and
                // the preview panel height follows the ratio.
                if (Size.Height == MinimumSize.Height)
                {
                    double height = MinimumSize.Height + (BtnBrowse.Right - txtFile.Left) * _factor;
                    if (!(height > 550d))
                    {
                        Height = (int)Math.Round(height);
                    }
                    else
                    {
                        Height = 550;
                    }
                }
                else
                {
                    Width = _size.Width;
                    PnlPreview.Width = Width;
                    PnlPreview.Height = (int)Math.Round(PnlPreview.Width * _factor);
                }
            }
            return true;
        }

        private void SetBoxSize()
        {
            if (picBox.Image != null)
            {
                // The image first takes the panel's full height at its own aspect ratio. If it
                // then passes the browse button's right edge, the width is capped instead. For an
                // 800x600 image in a 240-pixel panel: width 320; with Left 100 and button right
                // 380, width becomes 280 and height 210.
                int maxWidth = BtnBrowse.Right - txtFile.Left;
                _factor = (double)picBox.Image.Size.Height / picBox.Image.Size.Width;
                picBox.Height = PnlPreview.Height;
                picBox.Width = (int)Math.Round(picBox.Height / _factor);
                if (picBox.Right > BtnBrowse.Right)
                {
                    picBox.Width = maxWidth;
                    picBox.Height = (int)Math.Round(picBox.Width * _factor);
                }
            }
        }

        private Control GetControl(string ctlTag)
        {
            // Returns the first collected control whose Tag text equals the column name, or null.
            // Every collected control needs a Tag, otherwise ToString throws.
            return EditableControls.Where(ctl => ctl.Tag.ToString() == ctlTag).FirstOrDefault();
        }

        private object GetEmptyValue(DataColumn column)
        {
            // Blank input becomes DBNull for dates, an empty string for strings, and 0 for every
            // other type.
            switch (column.DataType.FullName)
            {
                case "System.DateTime":
                    return DBNull.Value;
                case "System.String":
                    return "";
                default:
                    return 0;
            }
        }

        private void EditRow()
        {
            // The path goes in first. The loop then writes it again through txtFile, whose Tag
            // names column 1, using the blank-to-empty rule.
            _docData.DTTableView[_docData.Index][1] = txtFile.Text;
            int lastColumn = _docData.DTTableView.Table.Columns.Count - 1;
            for (int i = 0; i <= lastColumn; i++)
            {
                DataColumn column = _docData.DTTableView.Table.Columns[i];
                Control ctl = GetControl(column.ColumnName);
                if (ctl == null)
                    continue;

                // A value the column rejects is skipped silently, leaving that column as it was
                // while the other columns are still written.
                try
                {
                    // The control's type decides how its value is read; controls of any other type
                    // write their Text.
                    if (ctl is TextBox)
                    {
                        string text = ((TextBox)ctl).Text;
                        if (text.Trim() == "")
                        {
                            _docData.DTTableView[_docData.Index][i] = GetEmptyValue(column);
                        }
                        else
                        {
                            _docData.DTTableView[_docData.Index][i] = text;
                        }
                    }
                    else if (ctl is DateTimePicker)
                    {
                        DateTime value = ((DateTimePicker)ctl).Value;
                        // DateTime.MinValue or an unticked box stands for "no date" and is stored
                        // as the column's empty value.
                        if (DateTime.Compare(value, DateTime.MinValue) == 0 || !((DateTimePicker)ctl).Checked)
                        {
                            _docData.DTTableView[_docData.Index][i] = GetEmptyValue(column);
                        }
                        else
                        {
                            _docData.DTTableView[_docData.Index][i] = value;
                        }
                    }
                    else if (ctl is MaskedTextBox)
                    {
                        string text = ((MaskedTextBox)ctl).Text;
                        if (text.Trim() == "")
                        {
                            _docData.DTTableView[_docData.Index][i] = GetEmptyValue(column);
                        }
                        else
                        {
                            _docData.DTTableView[_docData.Index][i] = text;
                        }
                    }
                    else if (ctl is CheckBox)
                    {
                        _docData.DTTableView[_docData.Index][i] = ((CheckBox)ctl).Checked;
                    }
                    else
                    {
                        _docData.DTTableView[_docData.Index][i] = ctl.Text;
                    }
                }
                catch (Exception)
                {
                }
            }

            // Assigning through DataRowView starts an edit, so EndEdit here commits every change
            // at once.
            if (_docData.DTTableView[_docData.Index].IsEdit)
            {
                _docData.DTTableView[_docData.Index].EndEdit();
            }
        }

        private void SetDocumentTyp()
        {
            // Sets Typ and the path label from the checked button; with none checked, both stay as
            // they were.
            if (RbtFile.Checked)
            {
                _doc.Typ = InOut.FileTypeProps.Type.File;
                lblFile.Text = Resources.Resources.DLG_0279;
                return;
            }
            if (RbtFolder.Checked)
            {
                _doc.Typ = InOut.FileTypeProps.Type.Directory;
                lblFile.Text = Resources.Resources.DLG_0278;
                return;
            }
            if (RbtLink.Checked)
            {
                _doc.Typ = InOut.FileTypeProps.Type.Link;
                lblFile.Text = Resources.Resources.DLG_0336;
            }
        }

        private void PnlMainControlAdded(object sender, ControlEventArgs e)
        {
            // Collects text boxes, check boxes, date pickers and controls named with the
            // "CustomControl" prefix. Labels and radio buttons are left out. The list is created
            // on first use.
            if (e.Control is TextBox || e.Control is CheckBox || e.Control is DateTimePicker || e.Control.Name.StartsWith("CustomControl"))
            {
                if (_editableControls == null)
                {
                    _editableControls = new List<Control>();
                }
                _editableControls.Add(e.Control);
            }
        }
    }

}
