using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win.UltraWinTree;

namespace CynoDor.Exporter.Views
{
    public partial class RelationExporterForm
    {
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(RelationExporterForm));
            btnClose = new Button();
            cntRelations = new UltraTree();
            btnExport = new Button();
            tlpForm = new TableLayoutPanel();
            tlpButtons = new TableLayoutPanel();
            tlpPath = new TableLayoutPanel();
            LblPfad = new Label();
            btnSaveFileDialog = new Button();
            txtFilename = new TextBox();
            cntSaveFileDialog = new SaveFileDialog();
            ((ISupportInitialize)cntRelations).BeginInit();
            tlpForm.SuspendLayout();
            tlpButtons.SuspendLayout();
            tlpPath.SuspendLayout();
            SuspendLayout();
            // 
            // btnClose
            // 
            resources.ApplyResources(btnClose, "btnClose");
            btnClose.Name = "btnClose";
            btnClose.UseVisualStyleBackColor = true;
            // 
            // cntRelations
            // 
            resources.ApplyResources(cntRelations, "cntRelations");
            cntRelations.HideSelection = false;
            cntRelations.Name = "cntRelations";
            Override override3 = new Override();
            override3.SelectionType = SelectType.Single;
            cntRelations.Override = override3;
            cntRelations.SettingsKey = "RelationExporterForm.cntRelations";
            // 
            // btnExport
            // 
            btnExport.DialogResult = DialogResult.OK;
            resources.ApplyResources(btnExport, "btnExport");
            btnExport.Name = "btnExport";
            btnExport.UseVisualStyleBackColor = true;
            // 
            // tlpForm
            // 
            resources.ApplyResources(tlpForm, "tlpForm");
            tlpForm.Controls.Add(cntRelations, 0, 0);
            tlpForm.Controls.Add(tlpButtons, 0, 2);
            tlpForm.Controls.Add(tlpPath, 0, 1);
            tlpForm.Name = "tlpForm";
            // 
            // tlpButtons
            // 
            resources.ApplyResources(tlpButtons, "tlpButtons");
            tlpButtons.Controls.Add(btnExport, 1, 0);
            tlpButtons.Controls.Add(btnClose, 3, 0);
            tlpButtons.Name = "tlpButtons";
            // 
            // tlpPath
            // 
            resources.ApplyResources(tlpPath, "tlpPath");
            tlpPath.Controls.Add(LblPfad, 0, 0);
            tlpPath.Controls.Add(btnSaveFileDialog, 2, 0);
            tlpPath.Controls.Add(txtFilename, 1, 0);
            tlpPath.Name = "tlpPath";
            // 
            // LblPfad
            // 
            resources.ApplyResources(LblPfad, "LblPfad");
            LblPfad.Name = "LblPfad";
            // 
            // btnSaveFileDialog
            // 
            resources.ApplyResources(btnSaveFileDialog, "btnSaveFileDialog");
            btnSaveFileDialog.Name = "btnSaveFileDialog";
            btnSaveFileDialog.UseVisualStyleBackColor = true;
            // 
            // txtFilename
            // 
            resources.ApplyResources(txtFilename, "txtFilename");
            txtFilename.Name = "txtFilename";
            // 
            // RelationExporterForm
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = System.Drawing.SystemColors.Window;
            Controls.Add(tlpForm);
            HelpButton = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "RelationExporterForm";
            ((ISupportInitialize)cntRelations).EndInit();
            tlpForm.ResumeLayout(false);
            tlpButtons.ResumeLayout(false);
            tlpPath.ResumeLayout(false);
            tlpPath.PerformLayout();
            ResumeLayout(false);
        }
    }
}
