/*
 * Adds behaviour to the designer layout of the error control. Info holds the error, and
 * ShowMessage and ShowDetails copy its short and full-stack text into the two text boxes. The
 * Details button toggles between a collapsed and an expanded layout by resizing the parent,
 * showing or hiding the detail rows and moving the Close button between rows.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Diagnostics;

namespace CynoDor.Fehler
{
	public partial class ErrorControl
	{
        private bool _detailsVisible;

		/// <summary>
		///  Ist die Detailanzeige eingebendet. Die Größe der Dialog-Box Grö0e wird dementsprechend gesetzt
		/// </summary>
		[DefaultValue(false)]
		private bool DetailsVisible
		{
			get { return _detailsVisible;}
            set
            {
                if (value)
                {
                    // Setting maximum and minimum to the same 398 fixes the parent's height, so
                    // the expanded dialog can't be resized vertically; collapsing does the same
                    // with 168.
                    Parent.MaximumSize = new System.Drawing.Size(Parent.MaximumSize.Width, 398);
                    Parent.MinimumSize = new System.Drawing.Size(Parent.MinimumSize.Width, 398);

                    TableLayoutPanel1.RowStyles[2].Height = 200;
                    TableLayoutPanel1.RowStyles[3].Height = 30;

                    // The check keeps repeated expansions from adding the box twice; collapsing
                    // removes it, so each expansion re-adds it at column 0, row 2 across all four
                    // columns.
                    if (!TableLayoutPanel1.Controls.Contains(txtDetail))
                    {
                        // Textbox muss auf jeden Fall vor BtnClose hinzu gefügt werden
                        // weil der Close-Button in Zeile 3 gesetzt wird
                        TableLayoutPanel1.Controls.Add(txtDetail, 0, 2);
                        TableLayoutPanel1.SetColumnSpan(txtDetail, 4);
                    }

                    // Removing the button first means it is placed fresh at column 3, row 3, below
                    // the details box.
                    if (TableLayoutPanel1.Controls.Contains(btnClose))
                    {
                        TableLayoutPanel1.Controls.Remove(btnClose);
                    }
                    TableLayoutPanel1.Controls.Add(btnClose, 3, 3);

                    btnDetails.Text = "Details ausblenden";
                }
                else
                {
                    Parent.MinimumSize = new System.Drawing.Size(Parent.MinimumSize.Width, 168);
                    Parent.MaximumSize = new System.Drawing.Size(Parent.MaximumSize.Width, 168);

                    if (TableLayoutPanel1.Controls.Contains(btnClose))
                    {
                        TableLayoutPanel1.Controls.Remove(btnClose);
                    }
                    TableLayoutPanel1.Controls.Add(btnClose, 3, 1);

                    // Zero heights make the detail rows take no space once the box is gone.
                    TableLayoutPanel1.RowStyles[2].Height = 0;
                    TableLayoutPanel1.RowStyles[3].Height = 0;

                    TableLayoutPanel1.Controls.Remove(txtDetail);

                    btnDetails.Text = "Details einblenden";
                }
                // The field is written last, so the getter reports the new state only after the
                // layout has changed.
                _detailsVisible = value;
            }
		}

		/// <summary>
		/// Liefert den AcceptButton des Dialogs.
		/// </summary>
		public System.Windows.Forms.Button AcceptButton
		{
            // Lets the owning form use Close as its accept button; the designer gives it
            // DialogResult.OK.
            get { return btnClose; }
		}

		private Info _info;
		public Info Info
		{
            get { return _info; }
            // Setting Info doesn't refresh the text boxes; ShowMessage and ShowDetails must be
            // called afterwards.
            set { _info = value; }
		}

        private string _protocolFile;
        [DefaultValue("")]
        public string ProtocolFile
        {
            get { return _protocolFile; }
            set { _protocolFile = value; }
        }

		public ErrorControl()
		{
            KeyDown += ErrorDialog_KeyUp;

            // -------------------------------------------------------
            // Neu für Details
            this._detailsVisible = false;
            this._info = null;
            _protocolFile = string.Empty;

            InitializeComponent();

            // Runs after InitializeComponent so PictureBox1 exists; the system error icon replaces
            // any image from the resources.
            PictureBox1.Image = SystemIcons.Error.ToBitmap();
		}

		public void ShowMessage()
		{
			// With no Info the text box keeps whatever it showed.
			if (_info != null) {
				txtMessage.Text = _info.GetMessage(Info.StackDetail.None);
			}
		}

		public void ShowDetails()
		{
			if (_info != null) {
				txtDetail.Text = _info.GetMessage(Info.StackDetail.Full);
			}
		}

		private void BtnDetailsClick(object sender, System.EventArgs e)
		{			
			DetailsVisible = !DetailsVisible;
		}

		private void ErrorDialog_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.F1) {
				// The path is wrapped in quotes so a path with spaces reaches Notepad as one
				// argument, e.g. C:\My Logs\p.txt becomes "C:\My Logs\p.txt".
				Process.Start("Notepad.exe", string.Format("\"{0}\"", ProtocolFile));
				e.Handled = true;
			}
		}

		private void PictureBox1_Click(object sender, EventArgs e)
		{
			// Opens the file with the program associated with its type.
			Process.Start(ProtocolFile);
		}
	}
}
