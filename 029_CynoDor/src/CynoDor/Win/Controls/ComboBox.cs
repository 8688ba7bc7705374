using Microsoft.VisualBasic;
using System.Diagnostics;
using System.Windows.Forms;


namespace CynoDor.Win.Controls
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class ComboBox : System.Windows.Forms.ComboBox
	{
		
		[DebuggerNonUserCode()]
		public ComboBox(System.ComponentModel.IContainer container) : this()
		{
            //Erforderlich für die Unterstützung des Windows.Forms-Komponenten-Designers
            if (container != null)
            {
                container.Add(this);
            }
        }


        [DebuggerNonUserCode()]
        public ComboBox() 
		{
			this.KeyUp += new KeyEventHandler(ComboBox_KeyUp);
            //Dieser Aufruf ist für den Windows.Forms-Komponenten-Designer erforderlich.
            InitializeComponent();
        }
		
		//Die Komponente überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            } finally {
				base.Dispose(disposing);
            }
		}
		
		//Für Windows.Forms Class Composition Designer erforderlich
		private System.ComponentModel.IContainer components;
		
		//Hinweis: Die folgende Prozedur ist für den Windows.Forms Class Designer erforderlich.
		//Das Ändern ist mit dem Windows.Forms Class Designer möglich.  
		//Das Ändern mit dem Code-Editor ist nicht möglich.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
        }

		private int mSelLength;
		private int mSelStart;
		private bool mAutoComplete;
		
		public bool AutoComplete {
			get { return mAutoComplete; }
			set { mAutoComplete = value; }
		}
		
		/// <summary>
		/// Autocompletes on key release by selecting the first item that starts with the typed text
		/// and marking the completed tail.
		/// </summary>
		private void ComboBox_KeyUp(object sender, KeyEventArgs e)
		{
			if (AutoComplete) {
				// Navigation, deletion, Shift and Tab keys are skipped, so the user can move or
				// delete without the text being completed again.
				if (! (e.KeyCode == Keys.Back | e.KeyCode == Keys.Left | e.KeyCode == Keys.Right | e.KeyCode == Keys.Up | e.KeyCode == Keys.Delete | e.KeyCode == Keys.Down | e.KeyCode == Keys.Prior | e.KeyCode == Keys.Next | e.KeyCode == Keys.Home | e.KeyCode == Keys.ShiftKey | e.KeyCode == Keys.Tab | e.KeyCode == Keys.End)) {
                    // The typed text is captured first, because setting SelectedIndex replaces
                    // Text with the full item text.
                    string s = Text;
                    int i = FindString(s);

                    if (i > -1) {
                        int stringLength = Items[i].ToString().Length;
                        this.SelectedIndex = i;
                        int currentTextLength = s.Length;
                        // The selection is recomputed only when the match is longer than the typed
                        // text or nothing is selected; otherwise the stored bounds are reapplied.
                        // For example, "Ber" matching "Berlin" starts at 3, so "lin" is marked.
                        if (!(stringLength == s.Length) | SelectedText.Length == 0) {
							mSelLength = stringLength;
							mSelStart = currentTextLength;
						}
                        SelectionLength = mSelLength;
                        SelectionStart = mSelStart;
                    }
                }
            }
		}
	}
}
