using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Diagnostics;

using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;


namespace CynoDor.Win.Controls
{
	[DesignerGenerated()]
	[ComVisible(false)]
	public partial class ButtonImageListProvider : UserControl
	{
		
		//UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
                components.Dispose();
            }
			base.Dispose(disposing);
		}
		
		//Wird vom Windows Form-Designer benötigt.
		private System.ComponentModel.IContainer components;
		
		//Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
		//Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
		//Das Bearbeiten mit dem Code-Editor ist nicht möglich.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ButtonImageListProvider));
            this.imlButtonPics = new ImageList(this.components);
            this.SuspendLayout();
            // 
            // imlButtonPics
            // 
            this.imlButtonPics.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlButtonPics.ImageStream")));
            this.imlButtonPics.TransparentColor = System.Drawing.Color.Transparent;
            this.imlButtonPics.Images.SetKeyName(0, "");
            this.imlButtonPics.Images.SetKeyName(1, "");
            this.imlButtonPics.Images.SetKeyName(2, "");
            this.imlButtonPics.Images.SetKeyName(3, "");
            this.imlButtonPics.Images.SetKeyName(4, "");
            this.imlButtonPics.Images.SetKeyName(5, "");
            this.imlButtonPics.Images.SetKeyName(6, "");
            this.imlButtonPics.Images.SetKeyName(7, "");
            this.imlButtonPics.Images.SetKeyName(8, "");
            this.imlButtonPics.Images.SetKeyName(9, "");
            this.imlButtonPics.Images.SetKeyName(10, "");
            this.imlButtonPics.Images.SetKeyName(11, "");
            this.imlButtonPics.Images.SetKeyName(12, "");
            this.imlButtonPics.Images.SetKeyName(13, "");
            this.imlButtonPics.Images.SetKeyName(14, "");
            this.imlButtonPics.Images.SetKeyName(15, "");
            this.imlButtonPics.Images.SetKeyName(16, "");
            this.imlButtonPics.Images.SetKeyName(17, "");
            this.imlButtonPics.Images.SetKeyName(18, "");
            this.imlButtonPics.Images.SetKeyName(19, "");
            this.imlButtonPics.Images.SetKeyName(20, "CynoDor");
            this.imlButtonPics.Images.SetKeyName(21, "Excel");
            this.imlButtonPics.Images.SetKeyName(22, "");
            this.imlButtonPics.Images.SetKeyName(23, "");
            this.imlButtonPics.Images.SetKeyName(24, "");
            this.imlButtonPics.Images.SetKeyName(25, "");
            this.imlButtonPics.Images.SetKeyName(26, "");
            this.imlButtonPics.Images.SetKeyName(27, "");
            this.imlButtonPics.Images.SetKeyName(28, "");
            this.imlButtonPics.Images.SetKeyName(29, "");
            this.imlButtonPics.Images.SetKeyName(30, "");
            this.imlButtonPics.Images.SetKeyName(31, "CynoDor.OpenDirectory.gif");
            this.imlButtonPics.Images.SetKeyName(32, "User");
            this.imlButtonPics.Images.SetKeyName(33, "Usergroup");
            this.imlButtonPics.Images.SetKeyName(34, "Excel alt");
            // 
            // ButtonImageListProvider
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "ButtonImageListProvider";
            this.ResumeLayout(false);

		}
		
		//HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
		//Sie kann mit dem Windows Form-Designer modifiziert werden.  
		//Verwenden Sie nicht den Code-Editor zur Bearbeitung.
		private ImageList _imlButtonPics;
		
		public virtual ImageList imlButtonPics {
			get { return _imlButtonPics; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			set { _imlButtonPics = value; }
		}

        public ButtonImageListProvider()
        {

            //Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent();
        }
    }	
}
