/*
 * A user control that keeps an ordered list of strings picked from a larger set. Init stores the
 * full set, shows the current selection and enables the controls. The add button offers only the
 * items not yet listed, and the remove, up and down buttons edit or reorder the list.
 * SelectedItems returns the list in display order, and SelectionChanged tells whether any button
 * action changed it since the last Init or Clear. The button click handlers are attached by the
 * button property setters when InitializeComponent assigns the buttons, and errors in the handlers
 * are shown through Fehler.Message instead of being thrown to the caller.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace CynoDor.Win.Controls
{
    // CynoDor.Win (005) has a namespace Fehler of its own: Fehler here is CynoDor.Fehler.
    using Fehler = CynoDor.Fehler;
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated]
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public class ListItemsSelectorUC : UserControl
    {
        //UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // The try/finally makes base.Dispose run even when disposing the designer components
            // throws.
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
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance Appearance44 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolTip.UltraToolTipInfo UltraToolTipInfo3 = new Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Hinzufügen", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
            Infragistics.Win.Appearance Appearance45 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolTip.UltraToolTipInfo UltraToolTipInfo4 = new Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Löschen", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
            Infragistics.Win.Appearance Appearance46 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolTip.UltraToolTipInfo UltraToolTipInfo2 = new Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Nach oben schieben", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
            Infragistics.Win.Appearance Appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolTip.UltraToolTipInfo UltraToolTipInfo1 = new Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Nach unten schieben", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ListItemsSelectorUC));
            this.UltraToolTipManager1 = new Infragistics.Win.UltraWinToolTip.UltraToolTipManager(this.components);
            this.btnAdd = new PictureButton(this.components);
            this.btnRemove = new PictureButton(this.components);
            this.btnUp = new PictureButton(this.components);
            this.btnDown = new PictureButton(this.components);
            this.Label1 = new System.Windows.Forms.Label();
            this.lstDisplay = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // UltraToolTipManager1
            // 
            this.UltraToolTipManager1.ContainingControl = this;
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            Appearance44.Image = PictureButton.PicIndex.Add;
            this.btnAdd.Appearance = Appearance44;
            this.btnAdd.ImageTransparentColor = System.Drawing.Color.White;
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Padding = new System.Drawing.Size(1, 0);
            this.btnAdd.ShowFocusRect = false;
            this.btnAdd.StandardImage = PictureButton.PicIndex.Add;
            resources.ApplyResources(UltraToolTipInfo3, "UltraToolTipInfo3");
            this.UltraToolTipManager1.SetUltraToolTip(this.btnAdd, UltraToolTipInfo3);
            this.btnAdd.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            Appearance45.Image = PictureButton.PicIndex.Delete;
            this.btnRemove.Appearance = Appearance45;
            this.btnRemove.ImageTransparentColor = System.Drawing.Color.White;
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Padding = new System.Drawing.Size(1, 0);
            this.btnRemove.ShowFocusRect = false;
            this.btnRemove.StandardImage = PictureButton.PicIndex.Delete;
            resources.ApplyResources(UltraToolTipInfo4, "UltraToolTipInfo4");
            this.UltraToolTipManager1.SetUltraToolTip(this.btnRemove, UltraToolTipInfo4);
            this.btnRemove.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // btnUp
            // 
            resources.ApplyResources(this.btnUp, "btnUp");
            Appearance46.Image = PictureButton.PicIndex.Up;
            this.btnUp.Appearance = Appearance46;
            this.btnUp.ImageTransparentColor = System.Drawing.Color.White;
            this.btnUp.Name = "btnUp";
            this.btnUp.Padding = new System.Drawing.Size(1, 0);
            this.btnUp.ShowFocusRect = false;
            this.btnUp.StandardImage = PictureButton.PicIndex.Up;
            resources.ApplyResources(UltraToolTipInfo2, "UltraToolTipInfo2");
            this.UltraToolTipManager1.SetUltraToolTip(this.btnUp, UltraToolTipInfo2);
            this.btnUp.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // btnDown
            // 
            resources.ApplyResources(this.btnDown, "btnDown");
            Appearance1.Image = PictureButton.PicIndex.Down;
            this.btnDown.Appearance = Appearance1;
            this.btnDown.ImageTransparentColor = System.Drawing.Color.White;
            this.btnDown.Name = "btnDown";
            this.btnDown.Padding = new System.Drawing.Size(1, 0);
            this.btnDown.ShowFocusRect = false;
            this.btnDown.StandardImage = PictureButton.PicIndex.Down;
            resources.ApplyResources(UltraToolTipInfo1, "UltraToolTipInfo1");
            this.UltraToolTipManager1.SetUltraToolTip(this.btnDown, UltraToolTipInfo1);
            this.btnDown.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // Label1
            // 
            resources.ApplyResources(this.Label1, "Label1");
            this.Label1.Name = "Label1";
            // 
            // lstDisplay
            // 
            resources.ApplyResources(this.lstDisplay, "lstColumns");
            this.lstDisplay.FormattingEnabled = true;
            this.lstDisplay.Name = "lstColumns";
            // 
            // ColumnsSelectorCNTL
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.btnDown);
            this.Controls.Add(this.btnUp);
            this.Controls.Add(this.lstDisplay);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.Label1);
            this.Name = "ColumnsSelectorCNTL";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        internal virtual Infragistics.Win.UltraWinToolTip.UltraToolTipManager UltraToolTipManager1 { get; set; }

        private PictureButton _btnDown;

        /// <summary>
        /// Assigning a new button first detaches btnDown_Click from the old one and then attaches
        /// it to the new one. The handler therefore follows the field and is never left on a
        /// replaced button or attached twice. The other button properties work the same way.
        /// </summary>
        internal virtual PictureButton btnDown {
            get { return _btnDown; }
            // Synchronized makes each call to this setter take a lock on the control instance.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                EventHandler eventHandler = btnDown_Click;
                PictureButton tempbtnDown = _btnDown;
                if (tempbtnDown != null) {
                    tempbtnDown.Click -= eventHandler;
                }
                _btnDown = value;
                if (_btnDown != null) {
                    _btnDown.Click += eventHandler;
                }
            }
        }

        private PictureButton _btnUp;

        internal virtual PictureButton btnUp {
            get { return _btnUp; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                EventHandler eventHandler = btnUp_Click;
                PictureButton tempbtnUp = _btnUp;
                if (tempbtnUp != null) {
                    tempbtnUp.Click -= eventHandler;
                }
                _btnUp = value;
                if (_btnUp != null) {
                    _btnUp.Click += eventHandler;
                }
            }
        }

        private System.Windows.Forms.ListBox _lstDisplay;

        /// <summary>
        /// No events are wired here: the list box is only read and edited by the methods below.
        /// </summary>
        internal virtual System.Windows.Forms.ListBox lstDisplay {
            get { return _lstDisplay; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                _lstDisplay = value;
            }
        }

        private PictureButton _btnAdd;

        internal virtual PictureButton btnAdd {
            get { return _btnAdd; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                EventHandler eventHandler = btnAdd_Click;
                PictureButton tempbtnAdd = _btnAdd;
                if (tempbtnAdd != null) {
                    tempbtnAdd.Click -= eventHandler;
                }
                _btnAdd = value;
                if (_btnAdd != null) {
                    _btnAdd.Click += eventHandler;
                }
            }
        }

        private PictureButton _btnRemove;

        /// <summary>
        /// The remove button is wired to btnRemoveMapColumn_Click.
        /// </summary>
        internal virtual PictureButton btnRemove {
            get { return _btnRemove; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                EventHandler eventHandler = btnRemoveMapColumn_Click;
                PictureButton tempbtnRemove = _btnRemove;
                if (tempbtnRemove != null) {
                    tempbtnRemove.Click -= eventHandler;
                }
                _btnRemove = value;
                if (_btnRemove != null) {
                    _btnRemove.Click += eventHandler;
                }
            }
        }

        private System.Windows.Forms.Label _Label1;

        internal virtual System.Windows.Forms.Label Label1 {
            get { return _Label1; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                _Label1 = value;
            }
        }

        /// <summary>
        /// Caption reads and writes the label text, so it can only be used after
        /// InitializeComponent has created Label1.
        /// </summary>
        public string Caption {
            get { return Label1.Text; }
            set { Label1.Text = value; }
        }

        /// <summary>
        /// Returns a new list on each call, so changing the result does not change the control.
        /// Each item is cast to string, which holds because Init, btnAdd_Click and MoveListItem
        /// only add strings.
        /// </summary>
        public List<string> SelectedItems {
            get {
                List<string> retval = new List<string>();
                foreach (string sItem in this.lstDisplay.Items) {
                    retval.Add(sItem);
                }

                return retval;
            }
        }

        /// <summary>
        /// Set to false by Init and Clear. Add and remove set it to true, and up and down set it to
        /// true only when an item actually moves.
        /// </summary>
        public bool SelectionChanged {
            get { return mSelectionChanged; }
        }

        #region "private Variables"
        /// <summary>
        /// Holds the full set passed to Init by reference, not as a copy, so later changes to the
        /// caller's list show up in what the add dialog offers.
        /// </summary>
        private List<string> mSelectionList;
        private string mTabName;
        private bool mSelectionChanged;
        #endregion

        #region "Constructor"

        public ListItemsSelectorUC()
        {
            InitializeComponent();
        }
        #endregion

        #region "Public Functions"
        /// <summary>
        /// Items in selectedList are added in order, and duplicates are added as they are. If
        /// selectedList is null, reading Count throws before the controls are enabled.
        /// </summary>
        public void Init(string tabName, List<string> completeList, List<string> selectedList)
        {
            //initialize the control

            lstDisplay.Items.Clear();
            mSelectionList = completeList;
            mTabName = tabName;

            //fill the lists of selected columns and all columns	
            if (selectedList.Count > 0) {
                foreach (string s in selectedList) {
                    lstDisplay.Items.Add(s);
                }
            }

            //enable the controls
            EnableControls(true);

            mSelectionChanged = false;
        }

        /// <summary>
        /// After Clear, mSelectionList is null, so btnAdd_Click would fail at AddRange. The
        /// controls are disabled so that it cannot be reached until Init is called again.
        /// </summary>
        public void Clear()
        {
            lstDisplay.Items.Clear();
            mSelectionList = null;
            mTabName = "";
            EnableControls(false);

            mSelectionChanged = false;
        }

        #endregion

        #region "Private Functions"
        /// <summary>
        /// Label1 is left untouched, so only the list and its four buttons are enabled or disabled.
        /// </summary>
        private void EnableControls(bool enable)
        {
            lstDisplay.Enabled = enable;
            this.btnAdd.Enabled = enable;
            this.btnDown.Enabled = enable;
            this.btnUp.Enabled = enable;
            this.btnRemove.Enabled = enable;
        }
        #endregion

        /// <summary>
        /// Up and down both go through MoveListItem, which does nothing at the list bounds or when
        /// no item is selected.
        /// </summary>
        private void btnUp_Click(object sender, System.EventArgs e)
        {
            try {
                MoveListItem(true);
            } catch (Exception ex) {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        private void btnDown_Click(object sender, System.EventArgs e)
        {
            try {
                MoveListItem(false);
            } catch (Exception ex) {
                CynoDor.Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// The offered items are the full set minus those already shown. For example, a full set
        /// [A,B,C] with [B] shown offers [A,C]. List.Remove takes away only the first match, so a
        /// name that appears twice in the full set is still offered once. mSelectionChanged is set
        /// even when the dialog returns false.
        /// </summary>
        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            try {
                List<string> list = new List<string>();
                string[] selectedItems = null;
                string propName = "";
                int[] colType = null;

                list.AddRange(mSelectionList);

                foreach (string selTable in lstDisplay.Items) {
                    if (list.Contains(selTable)) {
                        list.Remove(selTable);
                    }
                }

                if (Dialogs.ChooseDLG.GetChooseDLG(list.ToArray(), Resource.GetResStr("DLG_0318"), string.Format(Resource.GetResStr("DLG_0319", mTabName)), propName, 0, ref selectedItems, ref colType)) {
                    // The chosen items are appended at the end in the order the dialog returns
                    // them.
                    foreach (string s in selectedItems) {
                        propName = s;
                        lstDisplay.Items.Add(propName);
                    }
                }
                mSelectionChanged = true;
            } catch (Exception ex) {
                Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Removes the selected item and then selects the item now at that position, or the new
        /// last item. Example: with 3 items and index 2 selected, the count drops to 2, so 1 &lt; 2
        /// moves sel to 1. With one item at index 0, sel becomes -1 and nothing is selected. With
        /// no selection, nothing is removed and sel stays -1.
        /// </summary>
        private void btnRemoveMapColumn_Click(object sender, System.EventArgs e)
        {
            try {
                int sel = lstDisplay.SelectedIndex;

                if (sel >= 0) {
                    lstDisplay.Items.RemoveAt(sel);
                }

                if (lstDisplay.Items.Count - 1 < sel) {
                    sel -= 1;
                }

                if (sel > -1) {
                    lstDisplay.SelectedIndex = sel;
                }
                mSelectionChanged = true;
            } catch (Exception ex) {
                Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Example: in [A,B,C] with index 1 selected, moving up removes B to give [A,C], then
        /// inserts it at 0 to give [B,A,C] and selects index 0. Moving down returns early at the
        /// last index, moving up returns early at index 0, and both return early when nothing is
        /// selected (-1).
        /// </summary>
        private void MoveListItem(bool moveUp)
        {
            //load index of the item you want to move	
            var index = lstDisplay.SelectedIndex;

            //if the item is not moveable return
            int newIndex;
            if (moveUp) {
                if (index <= 0)
                    return;
                //set the new location of the item
                newIndex = index - 1;
            } else {
                if (index == -1 | index >= lstDisplay.Items.Count - 1)
                    return;
                //set the new location of the item
                newIndex = index + 1;
            }

            //put your values in an object for later	
            string item = lstDisplay.Items[index].ToString();

            //remove the item so that it does not show up in two places	
            lstDisplay.Items.RemoveAt(index);

            //insert your item into the new location 
            lstDisplay.Items.Insert(newIndex, item);
            lstDisplay.SelectedIndex = newIndex;
            mSelectionChanged = true;
            return;
        }
    }
}
