using Fehler = CynoDor.Fehler;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Win.Controls
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class TextBox : Infragistics.Win.UltraWinEditors.UltraTextEditor
	{
		
		[DebuggerNonUserCode()]
		public TextBox(System.ComponentModel.IContainer container) : this()
		{
            //Erforderlich für die Unterstützung des Windows.Forms-Komponenten-Designers
            if (container != null)
            {
                container.Add(this);
            }
        }
		
		
        [DebuggerNonUserCode()]
        public TextBox() {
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
		
		/// <summary>
		/// This hides the base TextAlign so that the Windows Forms enum can be used; it maps to and
		/// from Appearance.TextHAlign. A call through an UltraTextEditor reference reaches the base
		/// member, not this one.
		/// </summary>
		public new System.Windows.Forms.HorizontalAlignment TextAlign {
			get {
                Infragistics.Win.HAlign align = this.Appearance.TextHAlign;
                switch (align){
                    case Infragistics.Win.HAlign.Left:
                        return System.Windows.Forms.HorizontalAlignment.Left;
					
                    case Infragistics.Win.HAlign.Center:
                        return System.Windows.Forms.HorizontalAlignment.Center;
					
                    case Infragistics.Win.HAlign.Right:
                        return System.Windows.Forms.HorizontalAlignment.Right;
					
                    // HAlign.Default and any other value read as Left, so Left does not prove an
                    // alignment was set explicitly.
                    default:
                        return System.Windows.Forms.HorizontalAlignment.Left;
					
				}
			}
			// Only Left, Right and Center are mapped. Any other value leaves Appearance.TextHAlign
			// unchanged.
			set {
				System.Windows.Forms.HorizontalAlignment align = value;
                switch (align){
                    case System.Windows.Forms.HorizontalAlignment.Left:
                        Appearance.TextHAlign = Infragistics.Win.HAlign.Left;
                        break;
                    case System.Windows.Forms.HorizontalAlignment.Right:
                        Appearance.TextHAlign = Infragistics.Win.HAlign.Right;
                        break;
                    case System.Windows.Forms.HorizontalAlignment.Center:
                        Appearance.TextHAlign = Infragistics.Win.HAlign.Center;
                        break;
				}
			}
		}
	}
}
