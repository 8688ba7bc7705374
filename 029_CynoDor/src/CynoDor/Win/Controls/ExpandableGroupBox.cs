using Infragistics.Win.Misc;
using System.Runtime.InteropServices;

namespace CynoDor.Win.Controls
{
    /// <summary>
    /// Group box drawn with a rectangular border, which InitializeComponent sets when the control
    /// is constructed.
    /// </summary>
    [ComVisibleAttribute(false)]
    public class ExpandableGroupBox : UltraExpandableGroupBox
    {

        [System.Diagnostics.DebuggerNonUserCode()]
        public ExpandableGroupBox(System.ComponentModel.IContainer container)
            : this()
        {

            ///Required For Windows.Forms Class Composition Designer Support
            if (container != null) {
                // Adding the box to the designer's container lets the container dispose it along
                // with the form's other components.
                container.Add(this);
            }

        }

        [System.Diagnostics.DebuggerNonUserCode()]
        public ExpandableGroupBox()
        {

            //This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        //Component overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {

            try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            } finally {
                // Kept in finally so the base dispose runs even if disposing the component list
                // throws.
                base.Dispose(disposing);
            }

        }

        //Required by the Windows.Forms Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows.Forms Designer
        //It can be modified using the Windows.Forms Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            ((System.ComponentModel.ISupportInitialize)this).BeginInit();
            this.SuspendLayout();

            this.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.RectangularBorder;

            ((System.ComponentModel.ISupportInitialize)this).EndInit();
            this.ResumeLayout(false);

        }
    }
}
