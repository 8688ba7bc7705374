namespace CynoDor.Win {
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public partial class InfragisticsExcelExporter : global::System.ComponentModel.Component {
        [global::System.Diagnostics.DebuggerNonUserCode()]
        public InfragisticsExcelExporter(global::System.ComponentModel.IContainer container)
            : this() {
            if (container != null) {
                container.Add(this);
            }
        }

        [global::System.Diagnostics.DebuggerNonUserCode()]
        public InfragisticsExcelExporter() : base() {
            InitializeComponent();
        }

        //Component overrides dispose to clean up the component list.
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing) {
            try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            } finally {
                base.Dispose(disposing);
            }
        }

        [global::System.Runtime.CompilerServices.AccessedThroughProperty("UltraGridExcelExporter")]
        private global::Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter _UltraGridExcelExporter;

        [global::System.Runtime.CompilerServices.AccessedThroughProperty("SaveFileDialog")]
        private global::System.Windows.Forms.SaveFileDialog _SaveFileDialog;

        internal virtual global::Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter UltraGridExcelExporter {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get {
                return this._UltraGridExcelExporter;
            }
            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._UltraGridExcelExporter = value;
            }
        }
        internal virtual global::System.Windows.Forms.SaveFileDialog SaveFileDialog {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get {
                return this._SaveFileDialog;
            }
            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._SaveFileDialog = value;
            }
        }

        //Required by the Component Designer
        private global::System.ComponentModel.IContainer components;

        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            this.components = new global::System.ComponentModel.Container();
            global::System.ComponentModel.ComponentResourceManager resources = new global::System.ComponentModel.ComponentResourceManager(typeof(InfragisticsExcelExporter));
            this.UltraGridExcelExporter = new global::Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(this.components);
            this.SaveFileDialog = new global::System.Windows.Forms.SaveFileDialog();
            //
            //SaveFileDialog
            //
            this.SaveFileDialog.DefaultExt = "xls";
            this.SaveFileDialog.FileName = "Mappe1";
            resources.ApplyResources(this.SaveFileDialog, "SaveFileDialog1");
        }
    }
}
