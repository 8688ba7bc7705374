/*
 * Extends an Infragistics drop-down button with a hidden small-icon ListView that sits in a popup
 * container. Items go in through AddItem. The first item sets the button caption, and from the
 * second item on the popup is attached so the drop-down can open. Clicking an item copies its text
 * to the caption and closes the popup.
 */
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;
using System.Runtime.CompilerServices;

namespace CynoDor.Win.Controls
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class DropDownButton : UltraDropDownButton
    {
        private System.ComponentModel.IContainer components;
        private ListView _ListView1;
        private UltraPopupControlContainer _UltraPopupControlContainer1;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.UltraPopupControlContainer1 = new Infragistics.Win.Misc.UltraPopupControlContainer(this.components);
            this.ListView1 = new System.Windows.Forms.ListView();
            this.SuspendLayout();
            // 
            // UltraPopupControlContainer1
            // 
            this.UltraPopupControlContainer1.PopupControl = this.ListView1;
            // 
            // ListView1
            // 
            this.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.ListView1.Location = new System.Drawing.Point(0, 0);
            this.ListView1.Name = "ListView1";
            this.ListView1.Size = new System.Drawing.Size(144, 97);
            this.ListView1.TabIndex = 0;
            this.ListView1.UseCompatibleStateImageBehavior = false;
            this.ListView1.View = System.Windows.Forms.View.SmallIcon;
            this.ListView1.Visible = false;
            // 
            // DropDownButton
            // 
            this.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this.ResumeLayout(false);

        }

        internal virtual ListView ListView1
        {
            get
            {
                return _ListView1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // The handler moves from the old list view to the new one; -= removes it because a
                // delegate for the same method on the same instance compares equal.
                EventHandler eventHandler = ListView1_Click;
                if (_ListView1 != null)
                {
                    _ListView1.Click -= eventHandler;
                }
                _ListView1 = value;
                if (_ListView1 != null)
                {
                    _ListView1.Click += eventHandler;
                }
            }
        }

        internal virtual UltraPopupControlContainer UltraPopupControlContainer1
        {
            get
            {
                return _UltraPopupControlContainer1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _UltraPopupControlContainer1 = value;
            }
        }

        public DropDownButton()
        {

            //Dieser Aufruf ist für den Windows.Forms-Komponenten-Designer erforderlich.
            InitializeComponent();
        }
        /// <summary>
        /// Holds the first added item's text unchanged, underscores included; stays null until
        /// AddItem is first called.
        /// </summary>
        private string mOrgText;

        public string OriginalText
        {
            get { return mOrgText; }
        }

        public void AddItem(string text)
        {
            ListViewItem item = new ListViewItem();
            item.Text = text;
            AddItem(item);
        }

        public void AddItem(ListViewItem item)
        {
            ListView1.Items.Add(item);
            // Example: "_Drucken" as the first item gives OriginalText "_Drucken" and caption
            // "Drucken". Items added straight to ListView1.Items skip this step.
            if (ListView1.Items.Count == 1)
            {
                mOrgText = item.Text;
                Text = mOrgText.Replace(@"_", "");
            }
            else if (ListView1.Items.Count > 1)
            {
                PopupItem = this.UltraPopupControlContainer1;
            }
        }

        private void ListView1_Click(object sender, EventArgs e)
        {
            if (ListView1.SelectedItems.Count == 1)
            {
                // Unlike the first item, the chosen text is copied with any underscores left in.
                Text = ListView1.SelectedItems[0].Text;
            }
            UltraPopupControlContainer popup = UltraPopupControlContainer.FromControl(this.ListView1);
            if (popup != null)
            {
                popup.Close();
            }
        }
    }
}
