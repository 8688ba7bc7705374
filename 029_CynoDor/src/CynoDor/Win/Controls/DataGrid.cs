using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;

namespace CynoDor.Win.Controls
{
	/// <summary>
	/// UltraGrid preset so that a cell click selects the whole row, with row selectors shown and at
	/// most two rows selected at once.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class DataGrid : UltraGrid
	{
		
		/// <summary>
		/// The container overload lets a designer host dispose this grid together with its other
		/// components.
		/// </summary>
		[DebuggerNonUserCode()]
		public DataGrid(System.ComponentModel.IContainer container) : this()
		{
            //Erforderlich für die Unterstützung des Windows.Forms-Komponenten-Designers
            if (container != null)
            {
                container.Add(this);
            }
        }
		
		
        [DebuggerNonUserCode()]
        public DataGrid() {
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
			((System.ComponentModel.ISupportInitialize)this).BeginInit();
            ((System.Windows.Forms.Control)this).SuspendLayout();
            this.DisplayLayout.Override.CellClickAction = CellClickAction.RowSelect;
            this.DisplayLayout.Override.HeaderStyle = HeaderStyle.WindowsXPCommand;
            this.DisplayLayout.Override.MaxSelectedRows = 2;
            this.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True;
            this.DisplayLayout.Override.RowSelectorStyle = HeaderStyle.WindowsXPCommand;
            ((System.ComponentModel.ISupportInitialize)this).EndInit();
            ((System.Windows.Forms.Control)this).ResumeLayout(false);
        }
	}
}
