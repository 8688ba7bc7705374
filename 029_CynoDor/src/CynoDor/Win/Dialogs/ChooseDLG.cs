/*
 * Lets the user pick one or several strings from a list in a modal dialog, reached only through
 * the static GetChooseDLG overloads, since the constructors are private. The row-based overloads
 * collect the trimmed non-null values of one column and hand them to the single-choice overload.
 * That overload builds the dialog, preselects an entry, shows it, and writes the chosen value and
 * position back through ref parameters. Filling the list widens the form to fit the longest entry,
 * and a wider caption widens it too.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Design;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.Misc;
using CynoDor.Win.Controls;
using CynoDor.Data;
using CynoDor.Win.Controls.Base;

namespace CynoDor.Win.Dialogs
{
    [ComVisible(false)]
    [DesignerGenerated()]
    public class ChooseDLG : BaseDLG
    {
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("lblCaption")]
        private System.Windows.Forms.Label _lblCaption;

        [AccessedThroughProperty("lsbItems")]
        private System.Windows.Forms.ListBox _lsbItems;

        [AccessedThroughProperty("cmdCancel")]
        private CynoDor.Win.Controls.Button _cmdCancel;

        [AccessedThroughProperty("cmdOK")]
        private CynoDor.Win.Controls.Button _cmdOK;

        /// <summary>
        /// Like the other event-bound controls, the setter moves its handler from the old control
        /// to the new one. A replaced control therefore never keeps the handler.
        /// </summary>
        public virtual System.Windows.Forms.Label lblCaption
        {
            get
            {
                return _lblCaption;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = LblCaptionSizeChanged;
                if (_lblCaption != null)
                {
                    _lblCaption.SizeChanged -= handler;
                }

                _lblCaption = value;
                if (_lblCaption != null)
                {
                    _lblCaption.SizeChanged += handler;
                }
            }
        }

        public virtual System.Windows.Forms.ListBox lsbItems
        {
            get
            {
                return _lsbItems;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = LsbItemsDoubleClick;
                if (_lsbItems != null)
                {
                    _lsbItems.DoubleClick -= handler;
                }

                _lsbItems = value;
                if (_lsbItems != null)
                {
                    _lsbItems.DoubleClick += handler;
                }
            }
        }

        /// <summary>
        /// Cancel needs no handler: its DialogResult, together with the form's CancelButton, closes
        /// the dialog with Cancel.
        /// </summary>
        public virtual CynoDor.Win.Controls.Button cmdCancel
        {
            get
            {
                return _cmdCancel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _cmdCancel = value;
            }
        }

        /// <summary>
        /// OK has no DialogResult of its own, so the form closes only when OK() finds a selection.
        /// </summary>
        public virtual CynoDor.Win.Controls.Button cmdOK
        {
            get
            {
                return _cmdOK;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = CmdOKClick;
                if (_cmdOK != null)
                {
                    _cmdOK.Click -= handler;
                }

                _cmdOK = value;
                if (_cmdOK != null)
                {
                    _cmdOK.Click += handler;
                }
            }
        }

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChooseDLG));
            this.lsbItems = new System.Windows.Forms.ListBox();
            this.lblCaption = new System.Windows.Forms.Label();
            this.cmdCancel = new CynoDor.Win.Controls.Button();
            this.cmdOK = new CynoDor.Win.Controls.Button();
            this.SuspendLayout();
            // 
            // lsbItems
            // 
            resources.ApplyResources(this.lsbItems, "lsbItems");
            this.lsbItems.Name = "lsbItems";
            // 
            // lblCaption
            // 
            resources.ApplyResources(this.lblCaption, "lblCaption");
            this.lblCaption.Name = "lblCaption";
            // 
            // cmdCancel
            // 
            resources.ApplyResources(this.cmdCancel, "cmdCancel");
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.ShowFocusRect = false;
            this.cmdCancel.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // cmdOK
            // 
            resources.ApplyResources(this.cmdOK, "cmdOK");
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.ShowFocusRect = false;
            this.cmdOK.UseOsThemes = Infragistics.Win.DefaultableBoolean.True;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.AcceptButton = this.cmdOK;
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdOK);
            this.Controls.Add(this.lblCaption);
            this.Controls.Add(this.lsbItems);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ChooseDLG";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private ChooseDLG() : base()
        {
            Load += ChooseDLG_Load;

            //Diese Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent();
        }

        private ChooseDLG(string[] values) : this()
        {
            AddItems(values);
        }

        #region "Internal"
        private void CmdOKClick(object sender, EventArgs e)
        {
            OK();
        }

        private void LsbItemsDoubleClick(object sender, EventArgs e)
        {
            OK();
        }
        #endregion

        #region "Privat"
        /// <summary>
        /// Shared by the OK button, Enter (through AcceptButton) and double-click. With nothing
        /// selected, the dialog stays open and shows one of two resource messages, chosen by
        /// whether multi-selection is on.
        /// </summary>
        private void OK()
        {
            if (lsbItems.SelectedIndex < 0)
            {
                if (lsbItems.SelectionMode == SelectionMode.MultiExtended)
                {
                    MessageBox.ShowInfo(Resource.GetResStr("DLG_0001"));
                }
                else
                {
                    MessageBox.ShowInfo(Resource.GetResStr("DLG_0002"));
                }
                return;
            }

            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Measures each value in the list font, adds 35, and keeps the largest result, starting
        /// from the current list width. With a list 200 wide, a form 250 wide and a longest value
        /// measuring 260.4, the result is 295. That exceeds 250 - 10, so the form grows to 305.
        /// values must not be null, and existing items are replaced.
        /// </summary>
        private void AddItems(string[] values)
        {
            Graphics graphics = null;
            int width = lsbItems.Width;

            if (Information.IsNothing(graphics))
            {
                graphics = CreateGraphics();
            }

            foreach (string value in values)
            {
                SizeF size = graphics.MeasureString(value, lsbItems.Font);
                int iWidth = (int)Math.Round(size.Width) + 35;
                if (iWidth > width)
                {
                    width = iWidth;
                }
            }

            lsbItems.BeginUpdate();
            lsbItems.Items.Clear();
            lsbItems.Items.AddRange(values);
            lsbItems.EndUpdate();

            if (width > Width - 10)
            {
                Width = width + 10;
            }
        }

        /// <summary>
        /// Keeps the form wider than the caption, adding 20 pixels once the label outgrows it.
        /// </summary>
        private void LblCaptionSizeChanged(object sender, EventArgs e)
        {
            if (lblCaption.Width > Width)
            {
                Width = lblCaption.Width + 20;
            }
        }
        #endregion

        #region "Statisch"
        /// <summary>
        /// Only rows with a non-null value in the column are listed, so list positions can differ
        /// from row positions. The last matching preselected value decides the starting entry, else
        /// the first. The chosen value and its list position are written back to selectedValue and
        /// selectedIndex.
        /// </summary>
        public static bool GetChooseDLG(DataRowCollection recs, string columnName, string dialogTitel, string title, ref string selectedValue, ref int selectedIndex, string preselectedValue = "")
        {
            int i = -1;
            int j = 0;
            string[] values = null;

            foreach (DataRow rec in recs)
            {
                if (!rec.IsNull(columnName))
                {
                    i += 1;
                    // The array grows by one slot per listed row, and CopyArray keeps the earlier
                    // entries.
                    values = (string[])Utils.CopyArray(values, new string[i + 1]);
                    values[i] = DataTools.GetTrimmedRecValueS(rec, columnName);
                    // Comparison is exact, case-sensitive and made against the trimmed value. Rows
                    // A, null, B, A with preselected A give values A, B, A and start index 2.
                    if (Operators.CompareString(values[i], preselectedValue, false) == 0)
                    {
                        j = i;
                    }
                }
            }

            // With no listed rows, this returns false without showing a dialog and leaves
            // selectedValue and selectedIndex untouched.
            if (values == null)
            {
                return false;
            }
            selectedIndex = j;
            // A non-empty selectedValue that is found in the list overrides this start index in
            // the called overload.
            return ChooseDLG.GetChooseDLG(values, dialogTitel, title, ref selectedValue, ref selectedIndex);
        }

        /// <summary>
        /// Builds the list and start index exactly like the DataRowCollection overload, but for an
        /// array of rows.
        /// </summary>
        public static bool GetChooseDLG(DataRow[] recs, string columnName, string dialogTitel, string title, ref string selectedValue, ref int selectedIndex, string preselectedValue = "")
        {
            int i = -1;
            int j = 0;
            string[] values = null;

            foreach (DataRow rec in recs)
            {
                if (!rec.IsNull(columnName))
                {
                    i += 1;
                    values = (string[])Utils.CopyArray(values, new string[i + 1]);
                    values[i] = DataTools.GetTrimmedRecValueS(rec, columnName);
                    if (Operators.CompareString(values[i], preselectedValue, false) == 0)
                    {
                        j = i;
                    }
                }
            }
            if (values == null)
            {
                return false;
            }
            selectedIndex = j;
            return ChooseDLG.GetChooseDLG(values, dialogTitel, title, ref selectedValue, ref selectedIndex);
        }

        public static bool GetChooseDLG(string[] values, string dialogTitel, string title, ref string selectedValue, ref int selectedIndex)
        {
            ChooseDLG dlg = new ChooseDLG(values);
            dlg.Text = dialogTitel;
            dlg.lblCaption.Text = title;
            dlg.lsbItems.SelectionMode = SelectionMode.One;

            int i = -1;
            // A non-empty selectedValue wins over selectedIndex: its first exact match becomes the
            // start index, and without a match selectedIndex is kept. selectedValue is then
            // cleared, so on cancel or error the caller gets null rather than the old value.
            if (selectedValue != null && Operators.CompareString(selectedValue, "", false) != 0)
            {
                foreach (string value in values)
                {
                    i += 1;
                    if (Operators.CompareString(values[i], selectedValue, false) == 0)
                    {
                        selectedIndex = i;
                        break;
                    }
                }
                selectedValue = null;
            }
            if (dlg.lsbItems.Items.Count > 0)
            {
                // selectedIndex must be -1, which selects nothing, or a valid position. ListBox
                // rejects other values, and because this is outside the try, that exception
                // reaches the caller.
                dlg.lsbItems.SelectedIndex = selectedIndex;
            }

            // Errors while the dialog is shown are reported via Fehler.Message.Show and end in
            // false; the dialog is disposed either way.
            try
            {
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    if (dlg.lsbItems.SelectedItems.Count < 1)
                    {
                        return false;
                    }
                    // The chosen text and its list position are written back only on OK with a
                    // selection.
                    selectedValue = dlg.lsbItems.SelectedItems[0].ToString();
                    selectedIndex = dlg.lsbItems.SelectedIndices[0];
                    return true;
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
            finally
            {
                if (dlg != null)
                {
                    dlg.Dispose();
                    dlg = null;
                }
            }

            return false;
        }

        /// <summary>
        /// In the multi-choice variant, Shift and Ctrl extend the selection, and selectedIndex
        /// preselects one entry. The results go into two parallel arrays, replaced only on OK with
        /// at least one selection. Picking B and D from A, B, C, D gives values B, D and indices 1,
        /// 3.
        /// </summary>
        public static bool GetChooseDLG(string[] values, string dialogTitel, string title, string selectedValue, int selectedIndex, ref string[] selectedValues, ref int[] selectedIndices)
        {
            ChooseDLG dlg = new ChooseDLG(values);
            dlg.Text = dialogTitel;
            dlg.lblCaption.Text = title;
            dlg.lsbItems.SelectionMode = SelectionMode.MultiExtended;
            if (dlg.lsbItems.Items.Count > 0)
            {
                dlg.lsbItems.SelectedIndex = selectedIndex;
            }

            if (dlg.ShowDialog() == DialogResult.OK)
            {
                if (dlg.lsbItems.SelectedItems.Count < 1)
                {
                    return false;
                }

                // i is the last index, so both arrays get Count entries, and j fixes the loop
                // bound before i is reused as the counter.
                int i = dlg.lsbItems.SelectedItems.Count - 1;
                selectedValues = new string[i + 1];
                selectedIndices = new int[i + 1];
                int j = i;
                for (i = 0; i <= j; i += 1)
                {
                    selectedValues[i] = dlg.lsbItems.SelectedItems[i].ToString();
                    selectedIndices[i] = dlg.lsbItems.SelectedIndices[i];
                }
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion
        private void ChooseDLG_Load(object sender, EventArgs e)
        {

        }
    }
}
