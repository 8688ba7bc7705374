/*
 * Runs a caller-supplied parameterless task on a background thread while a fixed dialog lists its
 * progress, one row per step. The form starts the thread from its Load event. The task reports
 * through SetProcessStart, SetProcessInfo and SetProcessResult, which append text to a buffer and
 * hand list changes to the UI thread with BeginInvoke. When the task returns or throws, the nested
 * runner raises Done, and ThreadDoneHandler marks failures, hides the auto-close option and then
 * either closes the form or leaves it open for review. The close button (while running) and Escape
 * only set a cancel flag the task can read through IsCanceled, and the Closed event turns the
 * error and cancel flags into the DialogResult.
 */
using CynoDor.Fehler;
using CynoDor.Win;
using CynoDor.Win.Controls;

using Infragistics.Win;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Win.Dialogs
{
    [DesignerGenerated()]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class StatusDLG : BaseDLG
    {

        #region Fenster Vorlagencode
        /// <summary>
        /// Owns the image list and the two buttons, which are constructed with it, so Dispose
        /// releases them together.
        /// </summary>
        private System.ComponentModel.IContainer components;

        //Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // Only managed disposal releases the container; the finalizer path (disposing false)
            // goes straight to the base.
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Für den Windows Form-Designer ist die folgende Prozedur erforderlich.
        // Das Bearbeiten der Prozedur ist mit dem Windows Form-Designer möglich.
        // Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(StatusDLG));
            btnClose = new Controls.Button(components);
            chkAutoClose = new System.Windows.Forms.CheckBox();
            GroupBox1 = new System.Windows.Forms.GroupBox();
            lsvStatus = new System.Windows.Forms.ListView();
            ColumnHeader1 = new System.Windows.Forms.ColumnHeader();
            ColumnHeader2 = new System.Windows.Forms.ColumnHeader();
            imlSmall = new System.Windows.Forms.ImageList(components);
            lblTitle = new System.Windows.Forms.Label();
            PictureBox1 = new System.Windows.Forms.PictureBox();
            Label1 = new System.Windows.Forms.Label();
            btnProtokoll = new Controls.Button(components);
            GroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)PictureBox1).BeginInit();
            SuspendLayout();
            // 
            // btnClose
            // 
            resources.ApplyResources(btnClose, "btnClose");
            btnClose.Name = "btnClose";
            btnClose.ShowFocusRect = false;
            btnClose.UseOsThemes = DefaultableBoolean.True;
            // 
            // chkAutoClose
            // 
            resources.ApplyResources(chkAutoClose, "chkAutoClose");
            chkAutoClose.Name = "chkAutoClose";
            // 
            // GroupBox1
            // 
            GroupBox1.Controls.Add(lsvStatus);
            GroupBox1.Controls.Add(lblTitle);
            GroupBox1.Controls.Add(PictureBox1);
            GroupBox1.Controls.Add(Label1);
            GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(GroupBox1, "GroupBox1");
            GroupBox1.Name = "GroupBox1";
            GroupBox1.TabStop = false;
            // 
            // lsvStatus
            // 
            resources.ApplyResources(lsvStatus, "lsvStatus");
            lsvStatus.Columns.AddRange(new[] { ColumnHeader1, ColumnHeader2 });
            lsvStatus.FullRowSelect = true;
            lsvStatus.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            lsvStatus.MultiSelect = false;
            lsvStatus.Name = "lsvStatus";
            lsvStatus.SmallImageList = imlSmall;
            lsvStatus.UseCompatibleStateImageBehavior = false;
            lsvStatus.View = System.Windows.Forms.View.Details;
            // 
            // ColumnHeader1
            // 
            resources.ApplyResources(ColumnHeader1, "ColumnHeader1");
            // 
            // ColumnHeader2
            // 
            resources.ApplyResources(ColumnHeader2, "ColumnHeader2");
            // 
            // imlSmall
            // 
            imlSmall.ImageStream = (System.Windows.Forms.ImageListStreamer)resources.GetObject("imlSmall.ImageStream");
            imlSmall.TransparentColor = System.Drawing.Color.Transparent;
            imlSmall.Images.SetKeyName(0, "Checked");
            imlSmall.Images.SetKeyName(1, "Green");
            imlSmall.Images.SetKeyName(2, "Warning");
            imlSmall.Images.SetKeyName(3, "Error");
            // 
            // lblTitle
            // 
            resources.ApplyResources(lblTitle, "lblTitle");
            lblTitle.Name = "lblTitle";
            // 
            // PictureBox1
            // 
            resources.ApplyResources(PictureBox1, "PictureBox1");
            PictureBox1.Name = "PictureBox1";
            PictureBox1.TabStop = false;
            // 
            // Label1
            // 
            resources.ApplyResources(Label1, "Label1");
            Label1.Name = "Label1";
            // 
            // btnProtokoll
            // 
            resources.ApplyResources(btnProtokoll, "btnProtokoll");
            btnProtokoll.Name = "btnProtokoll";
            btnProtokoll.ShowFocusRect = false;
            btnProtokoll.UseOsThemes = DefaultableBoolean.True;
            // 
            // StatusDLG
            // 
            resources.ApplyResources(this, "$this");
            ControlBox = false;
            Controls.Add(chkAutoClose);
            Controls.Add(btnProtokoll);
            Controls.Add(GroupBox1);
            Controls.Add(btnClose);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Name = "StatusDLG";
            GroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)PictureBox1).EndInit();
            ResumeLayout(false);

        }

        private Controls.Button _btnClose;

        /// <summary>
        /// Assigning the button moves the Click subscription from the old control to the new one,
        /// so the assignment in InitializeComponent is what connects btnClose_Click.
        /// </summary>
        private Controls.Button btnClose
        {
            get
            {
                return _btnClose;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // A fresh delegate still removes the earlier subscription, because delegate
                // equality compares target and method.
                System.EventHandler obj = new System.EventHandler(btnClose_Click);
                Controls.Button temp = _btnClose;
                if (temp is object)
                {
                    temp.Click -= obj;
                }

                _btnClose = value;
                temp = _btnClose;
                if (temp is object)
                {
                    temp.Click += obj;
                }
            }
        }

        private System.Windows.Forms.CheckBox _chkAutoClose;

        public virtual System.Windows.Forms.CheckBox chkAutoClose
        {
            get
            {
                return _chkAutoClose;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _chkAutoClose = value;
            }
        }

        private System.Windows.Forms.GroupBox _GroupBox1;

        private System.Windows.Forms.GroupBox GroupBox1
        {
            get
            {
                return _GroupBox1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _GroupBox1 = value;
            }
        }

        private System.Windows.Forms.ListView _lsvStatus;

        /// <summary>
        /// Same detach-then-attach pattern as btnClose, for both the selection and double-click
        /// handlers.
        /// </summary>
        private System.Windows.Forms.ListView lsvStatus
        {
            get
            {
                return _lsvStatus;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                var eventHandler = new System.EventHandler(lsvStatus_SelectedIndexChanged);
                var eventHandler1 = new System.EventHandler(lsvStatus_DoubleClick);
                var temp = _lsvStatus;
                if (temp is object)
                {
                    temp.SelectedIndexChanged -= eventHandler;
                    temp.DoubleClick -= eventHandler1;
                }

                _lsvStatus = value;
                temp = _lsvStatus;
                if (temp is object)
                {
                    temp.SelectedIndexChanged += eventHandler;
                    temp.DoubleClick += eventHandler1;
                }
            }
        }

        private System.Windows.Forms.ColumnHeader _ColumnHeader1;

        public virtual System.Windows.Forms.ColumnHeader ColumnHeader1
        {
            get
            {
                return _ColumnHeader1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _ColumnHeader1 = value;
            }
        }

        private System.Windows.Forms.ColumnHeader _ColumnHeader2;

        public virtual System.Windows.Forms.ColumnHeader ColumnHeader2
        {
            get
            {
                return _ColumnHeader2;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _ColumnHeader2 = value;
            }
        }

        private System.Windows.Forms.Label _lblTitle;

        private System.Windows.Forms.Label lblTitle
        {
            get
            {
                return _lblTitle;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _lblTitle = value;
            }
        }

        private System.Windows.Forms.PictureBox _PictureBox1;

        private System.Windows.Forms.PictureBox PictureBox1
        {
            get
            {
                return _PictureBox1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _PictureBox1 = value;
            }
        }

        private System.Windows.Forms.Label _Label1;

        private System.Windows.Forms.Label Label1
        {
            get
            {
                return _Label1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _Label1 = value;
            }
        }

        private System.Windows.Forms.ImageList _imlSmall;

        /// <summary>
        /// StatusIcons values are used directly as indexes into this list, so the order of its four
        /// images must match that enum.
        /// </summary>
        internal virtual System.Windows.Forms.ImageList imlSmall
        {
            get
            {
                return _imlSmall;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _imlSmall = value;
            }
        }

        private Controls.Button _btnProtokoll;

        private Controls.Button btnProtokoll
        {
            get
            {
                return _btnProtokoll;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _btnProtokoll = value;
            }
        }
        #endregion
        /// <summary>
        /// Statusbericht DLG
        /// </summary>
        public StatusDLG()
        {
            // Wires the form events and the four marshalling delegates but creates no runner; the
            // runner is built only by the other constructor.
            Load += new System.EventHandler(StatusDLG_Load);
            Closing += new System.ComponentModel.CancelEventHandler(StatusDLG_Closing);
            Closed += new System.EventHandler(StatusDLG_Closed);
            KeyDown += new System.Windows.Forms.KeyEventHandler(StatusDLG_KeyDown);
            // Built once so the background thread can pass them to Invoke and BeginInvoke without
            // allocating per call.
            RefreshDLG = new DelegateSub(RefreshDLGDel);
            CloseDLG = new DelegateSub(CloseDLGDel);
            SetBtnCloseText = new DelegateSubString(SetBtnCloseTextDel);
            SetChkAutoCloseVisible = new DelegateSubBoolean(SetChkAutoCloseDel);

            //This call is required by the Windows Form Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Statusbericht DLG
        /// </summary>
        /// <param name="exFunc">ausführende Funktion</param>
        public StatusDLG(ref ExecFunction exFunc) : this(ref exFunc, false, null, null, false)
        {
        }

        /// <summary>
        /// Statusbericht DLG
        /// </summary>
        /// <param name="exFunc">ausführende Funktion</param>
        /// <param name="showSaveStatusMessages">Statusberiche automatisch speichern</param>
        /// <param name="folder">Ordner in dem Statusbericht abgelegt werden soll</param>
        public StatusDLG(ref ExecFunction exFunc, bool showSaveStatusMessages, string folder, string title, bool autoClose)
        {
            // Repeats the parameterless constructor's wiring because this constructor does not
            // chain to it; a change to one list belongs in both.
            Load += new System.EventHandler(StatusDLG_Load);
            Closing += new System.ComponentModel.CancelEventHandler(StatusDLG_Closing);
            Closed += new System.EventHandler(StatusDLG_Closed);
            KeyDown += new System.Windows.Forms.KeyEventHandler(StatusDLG_KeyDown);
            RefreshDLG = new DelegateSub(RefreshDLGDel);
            CloseDLG = new DelegateSub(CloseDLGDel);
            SetBtnCloseText = new DelegateSubString(SetBtnCloseTextDel);
            SetChkAutoCloseVisible = new DelegateSubBoolean(SetChkAutoCloseDel);

            // Aufruf ist für Windows Form-Designer erforderlich.
            InitializeComponent();
            // Must follow InitializeComponent, which creates the check box and label set below.
            // Assigning through the mExecThread property also subscribes ThreadDoneHandler to
            // Done. The runner keeps the delegate the caller's variable holds at this moment.
            mExecThread = new ExecThread(ref exFunc);
            mShowSave = showSaveStatusMessages;
            chkAutoClose.Checked = autoClose;
            // A null folder leaves mLogDirectory null, and a null title keeps the label text
            // loaded from resources.
            if (folder is not null)
            {
                mLogDirectory = folder;
            }
            if (title is not null)
            {
                lblTitle.Text = title;
            }
        }

        /// <summary>
        /// True from thread start until ThreadDoneHandler runs; while set, the close button cancels
        /// instead of closing and error rows cannot be opened.
        /// </summary>
        private bool mExecuting;
        private bool mShowSave;
        /// <summary>
        /// Kept so Closing can wait briefly for the task thread.
        /// </summary>
        private System.Threading.Thread mBackgroundThread;
        private string mLogDirectory;
        /// <summary>
        /// Set by the close button or Escape and never cleared; with mErrorOccured it decides
        /// auto-close and the DialogResult.
        /// </summary>
        private bool mCancel;
        private System.Text.StringBuilder mStatusString;
        private bool mErrorOccured;
        private string LogDirectory
        {
            get
            {
                return mLogDirectory;
            }
        }

        /// <summary>
        /// Nothing here stops the thread, so a cancel request only takes effect if the running task
        /// reads this flag.
        /// </summary>
        public bool IsCanceled
        {
            get
            {
                return mCancel;
            }
        }

        /// <summary>
        /// Created on first access; each SetProcessStart and SetProcessInfo call appends one line.
        /// </summary>
        private System.Text.StringBuilder StatusString
        {
            get
            {
                if (mStatusString is null)
                {
                    mStatusString = new System.Text.StringBuilder();
                }

                return mStatusString;
            }
        }

        private bool ErrorOccured
        {
            get
            {
                return mErrorOccured;
            }
        }

        /// <summary>
        /// Shapes that match the zero- and one-argument calls marshalled to the UI thread.
        /// </summary>
        private delegate void DelegateSub();
        private delegate void DelegateSubBoolean(bool @bool);
        private delegate void DelegateSubString(string str);
        private DelegateSub RefreshDLG;
        private void RefreshDLGDel()
        {
            Refresh();
        }

        private DelegateSub CloseDLG;
        private void CloseDLGDel()
        {
            Close();
        }

        private DelegateSubBoolean SetChkAutoCloseVisible;
        private void SetChkAutoCloseDel(bool visible)
        {
            chkAutoClose.Visible = visible;
        }

        private DelegateSubString SetBtnCloseText;
        private void SetBtnCloseTextDel(string text)
        {
            btnClose.Text = text;
        }

        /// <summary>
        /// Called from the task thread. Adds a row with image index 1 (Green) and a "..."
        /// placeholder in the second column, which SetProcessInfo or SetProcessResult later
        /// overwrites on the same row.
        /// </summary>
        public void SetProcessStart(string msg)
        {
            StatusString.AppendLine(msg);
            var item = new System.Windows.Forms.ListViewItem(msg, 1);
            item.SubItems.Add("...");
            FillListView(item);
        }

        /// <summary>
        /// Lets FillListView re-enter itself on the UI thread through BeginInvoke.
        /// </summary>
        public delegate void DelFillListView(System.Windows.Forms.ListViewItem lvItem);

        /// <devdoc>
        /// Fügt neuen Eintrag in Ergebnisanzeige
        /// </devdoc>
        private void FillListView(ListViewItem lsvItem)
        {
            // A null item is ignored.
            if (lsvItem is not null)
            {
                if (InvokeRequired)
                {
                    // Falls die Eigenschaft InvokeRequired den Wert True zurückgibt, wird das Steuerelement von einem anderen
                    // Thread aus aufgerufen und nicht vom UI-Thread. In diesem Fall übergibt Code im Aufruf
                    // das Delegat an die Invoke-Methode, die wiederum das Delegat an den UI-Thread zur Ausführung weiterleitet.
                    BeginInvoke(new DelFillListView(FillListView), new object[] { lsvItem });
                }
                else
                {
                    lsvStatus.Items.Add(lsvItem);
                    // Scrolls the newest row into view, and Refresh repaints immediately rather
                    // than at the next idle paint.
                    lsvStatus.Items[lsvStatus.Items.Count - 1].EnsureVisible();
                    lsvStatus.Refresh();
                }
            }
        }

        /// <summary>
        /// Replaces the second column of the latest row and keeps its icon; if no row exists yet,
        /// the text only reaches StatusString.
        /// </summary>
        public void SetProcessInfo(string msg)
        {
            StatusString.AppendLine(msg);
            SetCurrentItemMsg(msg);
        }

        /// <summary>
        /// Example: Start("Prüfen"), Info("Datei fehlt"), Result(false) leaves the row with image 3
        /// and text "Datei fehlt", which selecting the row later shows. Result(true) instead writes
        /// "OK" with image 0.
        /// </summary>
        public void SetProcessResult(bool success)
        {
            if (success)
            {
                SetCurrentItem("OK", StatusIcons.Checked);
            }
            else
            {
                mErrorOccured = true;
                SetCurrentItemImage(StatusIcons.Red);
            }
        }

        /// <devdoc>
        /// Setzt Eintrag in zuletzt in Ergebnisanzeige eingatragene Zeile
        /// </devdoc>
        private void SetCurrentItemMsg(string msg)
        {
            // NoIcon makes SetCurrentItem change only the text.
            SetCurrentItem(msg, StatusIcons.NoIcon);
        }

        /// <devdoc>
        /// Setzt Icon In in Ergebnistabelle
        /// </devdoc>
        private void SetCurrentItemImage(StatusIcons ico)
        {
            // A null message makes SetCurrentItem change only the icon.
            SetCurrentItem(null, ico);
        }
        /// <devdoc>
        /// Besetzt letzten Eintrag in der Ergebnistabelle.
        /// </devdoc>
        /// <param name="msg">Meldungstext</param>
        /// <param name="ico">Icon</param>
        public delegate void DelSetCurrentItem(string msg, StatusIcons ico);
        /// <summary>
        /// Always targets the last row. Because it is queued on the UI thread behind any pending
        /// FillListView, a call right after SetProcessStart acts on the newly added row.
        /// </summary>
        private void SetCurrentItem(string msg, StatusIcons ico)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new DelSetCurrentItem(SetCurrentItem), new object[] { msg, ico });
            }
            else
            {
                // With no rows, both the message and the icon are dropped silently.
                if (lsvStatus.Items.Count > 0)
                {
                    if (msg is not null)
                    {
                        // Rows added by SetProcessStart already have a second column; other rows
                        // get one added.
                        if (lsvStatus.Items[lsvStatus.Items.Count - 1].SubItems.Count > 1)
                        {
                            lsvStatus.Items[lsvStatus.Items.Count - 1].SubItems[1].Text = msg;
                        }
                        else
                        {
                            lsvStatus.Items[lsvStatus.Items.Count - 1].SubItems.Add(msg);
                        }
                    }

                    // NoIcon (-1) keeps the current image.
                    if (ico != StatusIcons.NoIcon)
                    {
                        lsvStatus.Items[lsvStatus.Items.Count - 1].ImageIndex = (int)ico;
                    }

                    lsvStatus.Refresh();
                }
            }
        }

        /*
    Zu übergebende Routine muss der folgenden prototypischen Deklaration entsprechen.

    public void Arbeit()
    {
      Status.SetProcessStart("Parameter prüfen: " & MyParameter)
      'hier Code für Parameterprüfung
      Status.SetProcessResult(True)
    End Sub
    */
        public delegate void ExecFunction();
        private ExecThread _mExecThread;

        /// <summary>
        /// Wraps the task so no exception escapes the thread, and raises Done once per Start
        /// whether the task returns or throws.
        /// </summary>
        private class ExecThread
        {
            private ExecFunction mExecFunction;
            /// <summary>
            /// Set on the task thread before Done is raised on that same thread, so
            /// ThreadDoneHandler reads the final value.
            /// </summary>
            public bool Failed;
            public void Start()
            {
                try
                {
                    // Exceptions from the supplied task are caught here and recorded in Failed,
                    // which the dialog reads when Done is raised.
                    mExecFunction();
                }
                catch (System.Exception ex)
                {
                    Failed = true;
                }
                finally
                {
                    try
                    {
                        // Copied to a local so an unsubscribe between the null test and the call
                        // cannot leave a null delegate.
                        var handler = Done;
                        if ((handler is not null))
                        {
                            handler();
                        }
                    }
                    catch (System.Exception ex)
                    {
                    }

                    try
                    {
                        // After this the delegate cannot run again; a second Start would throw on
                        // the null delegate, and that would be recorded as Failed.
                        mExecFunction = null;
                    }
                    catch (System.Exception ex)
                    {
                    }
                }
            }

            public delegate void DoneEventHandler();
            public event DoneEventHandler Done;
            /// <summary>
            /// The ref parameter is only read; later changes to the caller's variable do not reach
            /// the runner.
            /// </summary>
            public ExecThread(ref ExecFunction exFunc)
            {
                mExecFunction = exFunc;
            }
        }

        /// <summary>
        /// Assignment moves the Done subscription to ThreadDoneHandler from the old runner to the
        /// new one.
        /// </summary>
        private ExecThread mExecThread
        {
            get
            {
                return _mExecThread;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                ExecThread.DoneEventHandler obj = new ExecThread.DoneEventHandler(ThreadDoneHandler);
                var temp = _mExecThread;
                if (temp is object)
                {
                    temp.Done -= obj;
                }

                _mExecThread = value;
                temp = _mExecThread;
                if (temp is object)
                {
                    temp.Done += obj;
                }
            }
        }

        /// <summary>
        /// Values double as image indexes into imlSmall, and -1 marks "leave the image unchanged".
        /// </summary>
        public enum StatusIcons : int
        {
            NoIcon = -1,
            Checked = 0,
            Green = 1,
            Yellow = 2,
            Red = 3
        }

        /// <summary>
        /// Starting from Load means the window handle exists before the task thread calls
        /// BeginInvoke.
        /// </summary>
        private void StatusDLG_Load(object sender, System.EventArgs e)
        {
            try
            {
                ExecuteThread();
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Usually runs on the task thread, since Done is raised there, so each UI change checks
        /// InvokeRequired. It runs on the UI thread when ExecuteThread's catch calls it.
        /// </summary>
        private void ThreadDoneHandler()
        {
            try
            {
                // Cleared first so the close button closes from now on and error rows can be
                // opened.
                mExecuting = false;
                // A thrown exception turns the last row red even if the task had reported success
                // for it.
                if (mExecThread is not null && mExecThread.Failed)
                {
                    mErrorOccured = true;
                    SetCurrentItemImage(StatusIcons.Red);
                }
                // Overwrites the last row's text with the cancel notice and the yellow icon, even
                // if the task finished its work.
                if (mCancel)
                {
                    SetCurrentItem("Abbruch durch Benutzer", StatusIcons.Yellow);
                }

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                if (InvokeRequired)
                {
                    BeginInvoke(SetChkAutoCloseVisible, new object[] { false });
                }
                else
                {
                    chkAutoClose.Visible = false;
                }

                // Auto-close happens only after a clean, uncanceled run; otherwise the dialog
                // stays open for the user to inspect.
                if (chkAutoClose.Checked && !mErrorOccured && !mCancel)
                {
                    if (InvokeRequired)
                    {
                        // Invoke blocks this thread until the UI thread has run Close.
                        Invoke(CloseDLG);
                    }
                    else
                    {
                        Close();
                    }
                }
                else
                {
                    // The close button's text switches to the string stored under resource key
                    // DLG_0211.
                    string str = Resource.GetResStr("DLG_0211");
                    if (InvokeRequired)
                    {
                        BeginInvoke(SetBtnCloseText, new object[] { str });
                    }
                    else
                    {
                        btnClose.Text = Resource.GetResStr("DLG_0211");
                    }

                    if (InvokeRequired)
                    {
                        // Falls die Eigenschaft InvokeRequired den Wert True zurückgibt, wird das Steuerelement von einem anderen
                        // Thread aus aufgerufen und nicht vom UI-Thread. In diesem Fall übergibt Code im Aufruf
                        // das Delegat an die Invoke-Methode, die wiederum das Delegat an den UI-Thread zur Ausführung weiterleitet.
                        Invoke(RefreshDLG);
                    }
                    else
                    {
                        Refresh();
                    }
                }
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Waits at most 500 ms for the task thread, never cancels the closing, and drops the
        /// thread reference either way.
        /// </summary>
        private void StatusDLG_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                if ((mBackgroundThread is not null))
                {
                    if (mBackgroundThread.IsAlive)
                    {
                        mBackgroundThread.Join(500);
                    }

                    mBackgroundThread = null;
                }
            }
            catch (System.Exception ex)
            {
                mBackgroundThread = null;
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Example: no error and no cancel gives OK; a red row, a thrown exception or a cancel
        /// request gives Cancel.
        /// </summary>
        private void StatusDLG_Closed(object sender, System.EventArgs e)
        {
            try
            {
                if (!mErrorOccured && !mCancel)
                {
                    this.DialogResult = System.Windows.Forms.DialogResult.OK;
                }
                else
                {
                    this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
                }
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        private void StatusDLG_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                // Escape sets the flag at any time, so pressing it after a clean run still makes
                // the dialog report Cancel.
                if (e.KeyCode == System.Windows.Forms.Keys.Escape)
                {
                    mCancel = true;
                    e.Handled = true;
                }
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        private void btnClose_Click(object sender, System.EventArgs e)
        {
            try
            {
                // While the task runs, the first click only requests cancellation and the form
                // stays open until ThreadDoneHandler runs; later clicks change nothing.
                if (mExecuting)
                {
                    if (!mCancel)
                    {
                        mCancel = true;
                    }
                }
                else
                {
                    Close();
                }
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Selection and double-click share ShowSubItemErrorText.
        /// </summary>
        private void lsvStatus_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                ShowSubItemErrorText();
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        private void lsvStatus_DoubleClick(object sender, System.EventArgs e)
        {
            try
            {
                ShowSubItemErrorText();
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        private void ExecuteThread()
        {
            try
            {
                // The wait cursor is reset in ThreadDoneHandler.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                mExecuting = true;
                // A new thread each time the form loads, running the runner's Start.
                mBackgroundThread = new System.Threading.Thread(new ThreadStart(mExecThread.Start));
                // The task inherits the UI thread's culture and UI culture, so its formatting and
                // resource lookups match the dialog's.
                mBackgroundThread.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
                mBackgroundThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture;
                mBackgroundThread.Start();
            }
            catch (System.Exception ex)
            {
                CynoDor.Fehler.Message.Show(ex);
                // If the thread cannot start, the done logic runs directly so the dialog leaves
                // the executing state and the button can close it.
                ThreadDoneHandler();
            }
        }

        private void ShowSubItemErrorText()
        {
            // Ignored while the task runs; afterwards only the first selected row is considered.
            if ((!mExecuting) && (lsvStatus.SelectedItems.Count != 0))
            {
                var item = lsvStatus.SelectedItems[0];
                // Only red rows open a message, showing the text in their second column.
                if (item.ImageIndex == (int)StatusIcons.Red) // Fehler
                {
                    string fehltext = item.SubItems[1].Text;
                    if (fehltext is not null)
                    {
                        MessageBox.ShowError(fehltext);
                    }
                }
            }
        }
    }
}
